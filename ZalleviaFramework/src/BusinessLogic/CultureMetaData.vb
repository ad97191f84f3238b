Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>
    ''' A text in the default culture (a row of CultureStrings) with its translations (CultureStringValues), by culture ID
    ''' (a Windows LCID such as 3082 for Spanish).
    ''' </summary>
    Public Class CultureStringMetaData

#Region " Private Variables "
        Private ReadOnly m_ID As Long
        Private ReadOnly m_Name As String
        Private ReadOnly m_Values As New Dictionary(Of Long, String)
#End Region

#Region " Properties "
        Public ReadOnly Property ID() As Long
            Get
                Return m_ID
            End Get
        End Property

        ''' <summary>The text in the default culture; it is also the key that CultureUtility looks texts up by.</summary>
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal ID As Long, ByVal Name As String)
            m_ID = ID
            m_Name = Name
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>This string (CultureStringID is its ID) in the culture, falling back to the default text.</summary>
        Public Function GetCultureLocalString(ByVal CultureStringID As Long, ByVal CultureID As Long) As String
            Return If(Translation(CultureID), Name)
        End Function
#End Region

#Region " Friend Methods "
        Friend Sub AddValue(ByVal CultureID As Long, ByVal Value As String)
            m_Values(CultureID) = Value
        End Sub

        ''' <summary>
        ''' The translation for the culture; else one for another culture of the same language (e.g. Spanish (Spain) for
        ''' Spanish (Mexico)); else Nothing.
        ''' </summary>
        Friend Function Translation(ByVal CultureID As Long) As String
            Dim s As String = Nothing
            If m_Values.TryGetValue(CultureID, s) Then Return s
            For Each pair As KeyValuePair(Of Long, String) In m_Values
                If (pair.Key And &H3FF) = (CultureID And &H3FF) Then Return pair.Value
            Next
            Return Nothing
        End Function
#End Region

    End Class

    ''' <summary>The culture strings of each database, read once and shared by the whole process.</summary>
    Public NotInheritable Class CultureStringMetadataSingleton

#Region " Private Variables "
        Private Shared ReadOnly m_Instance As New CultureStringMetadataSingleton
        Private ReadOnly m_Strings As New MetadataStore(Of List(Of BusinessLogic.CultureStringMetaData))(AddressOf Load)
#End Region

#Region " Properties "
        Public Shared ReadOnly Property Instance() As CultureStringMetadataSingleton
            Get
                Return m_Instance
            End Get
        End Property
#End Region

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The culture string with that ID, or Nothing.</summary>
        Public Function CultureStringMetaData(ByVal CultureStringID As Long, ByVal Credentials As UserCredentials) As BusinessLogic.CultureStringMetaData
            Return FindByID(m_Strings.Get(Credentials), CultureStringID)
        End Function
#End Region

#Region " Friend Methods "
        ''' <summary>The culture string whose default text is Text (any case), or Nothing.</summary>
        Friend Function FindByText(ByVal Text As String, ByVal Credentials As UserCredentials) As BusinessLogic.CultureStringMetaData
            For Each cultureString As BusinessLogic.CultureStringMetaData In m_Strings.Get(Credentials)
                If String.Equals(cultureString.Name, Text, StringComparison.OrdinalIgnoreCase) Then Return cultureString
            Next
            Return Nothing
        End Function
#End Region

#Region " Private Methods "
        Private Shared Function Load(ByVal Credentials As UserCredentials) As List(Of BusinessLogic.CultureStringMetaData)
            Dim da As New DataAction(Credentials)
            Dim db As String = Credentials.EntitiesDatabase
            Dim list As New List(Of BusinessLogic.CultureStringMetaData)
            For Each row As DataRow In da.GetDataTable("SELECT ID, Name FROM " & db & "..CultureStrings").Rows
                list.Add(New BusinessLogic.CultureStringMetaData(Number(row("ID")), Text(row("Name"))))
            Next
            For Each row As DataRow In da.GetDataTable("SELECT CultureStringID, CultureID, Value FROM " & db & "..CultureStringValues").Rows
                Dim cultureString As BusinessLogic.CultureStringMetaData = FindByID(list, Number(row("CultureStringID")))
                If cultureString IsNot Nothing Then cultureString.AddValue(Number(row("CultureID")), Text(row("Value")))
            Next
            Return list
        End Function

        ''' <summary>The first culture string of the list with that ID, or Nothing.</summary>
        Private Shared Function FindByID(ByVal Items As List(Of BusinessLogic.CultureStringMetaData), ByVal CultureStringID As Long) As BusinessLogic.CultureStringMetaData
            For Each cultureString As BusinessLogic.CultureStringMetaData In Items
                If cultureString.ID = CultureStringID Then Return cultureString
            Next
            Return Nothing
        End Function
#End Region

    End Class

    ''' <summary>Translates texts shown to users.</summary>
    Public NotInheritable Class CultureUtility

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The translation of Text for the culture (or another of its language), or Nothing when there is none.</summary>
        Public Shared Function GetCultureLocal(ByVal Text As String, ByVal CultureID As Long, ByVal Credentials As UserCredentials) As String
            If String.IsNullOrEmpty(Text) OrElse Credentials Is Nothing Then Return Nothing
            Dim cultureString As CultureStringMetaData = CultureStringMetadataSingleton.Instance.FindByText(Text, Credentials)
            If cultureString Is Nothing Then Return Nothing
            Return cultureString.Translation(CultureID)
        End Function

        ''' <summary>The translation of Text for the user's culture, else DefaultText.</summary>
        Public Shared Function GetCultureLocal(ByVal Text As String, ByVal DefaultText As String, ByVal Credentials As UserCredentials) As String
            Return If(GetCultureLocal(Text, Credentials.CultureID, Credentials), DefaultText)
        End Function
#End Region

    End Class

End Namespace
