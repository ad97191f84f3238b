Imports System.Collections.Specialized

Namespace DataServices

    ''' <summary>
    ''' The signed-in user's session: who the user is, the culture, and the database that holds the entities.
    ''' </summary>
    <Serializable()>
    Public Class UserCredentials

#Region " Private Variables "
        ''' <summary>
        ''' The user's id, used for example to match the UserID column of record templates.
        ''' </summary>
        Private m_ZalleviaUserID As Long
        Private m_SQLLogin As String
        Private m_CultureID As Long
        ''' <summary>
        ''' Used as the database prefix in statements of the form db..Table, so every query of the
        ''' session goes to this database. It is also part of the metadata store's cache key.
        ''' </summary>
        Private m_EntitiesDatabase As String
        ''' <summary>
        ''' Created with case-insensitive keys, so "Mode" and "MODE" name the same entry. The
        ''' collection itself cannot be replaced, only its contents.
        ''' </summary>
        Private ReadOnly m_Parameters As New HybridDictionary(True)
#End Region

#Region " Properties "
        Public Property ZalleviaUserID() As Long
            Get
                Return m_ZalleviaUserID
            End Get
            Set(ByVal Value As Long)
                m_ZalleviaUserID = Value
            End Set
        End Property

        Public Property SQLLogin() As String
            Get
                Return m_SQLLogin
            End Get
            Set(ByVal Value As String)
                m_SQLLogin = Value
            End Set
        End Property

        Public Property CultureID() As Long
            Get
                Return m_CultureID
            End Get
            Set(ByVal Value As Long)
                m_CultureID = Value
            End Set
        End Property

        Public Property EntitiesDatabase() As String
            Get
                Return m_EntitiesDatabase
            End Get
            Set(ByVal Value As String)
                m_EntitiesDatabase = Value
            End Set
        End Property

        ''' <summary>Further named values of the session (read with Contains and Item).</summary>
        Public ReadOnly Property Parameters() As HybridDictionary
            Get
                ' Returns the live collection, so callers add and remove entries directly on the
                ' session.
                Return m_Parameters
            End Get
        End Property
#End Region

    End Class

End Namespace
