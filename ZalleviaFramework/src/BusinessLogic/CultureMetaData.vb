Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>
    ''' A text in the default culture (a row of CultureStrings) with its translations (CultureStringValues), by culture ID
    ''' (a Windows LCID such as 3082 for Spanish).
    ''' </summary>
    Public Class CultureStringMetaData
        Public ReadOnly Property ID As Long
        ''' <summary>The text in the default culture; it is also the key that CultureUtility looks texts up by.</summary>
        Public ReadOnly Property Name As String
        Private ReadOnly m_Values As New Dictionary(Of Long, String)

        Friend Sub New(ByVal ID As Long, ByVal Name As String)
            Me.ID = ID
            Me.Name = Name
        End Sub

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

        ''' <summary>This string (CultureStringID is its ID) in the culture, falling back to the default text.</summary>
        Public Function GetCultureLocalString(ByVal CultureStringID As Long, ByVal CultureID As Long) As String
            Return If(Translation(CultureID), Name)
        End Function
    End Class

    ''' <summary>The culture strings of each database, read once and shared by the whole process.</summary>
    Public NotInheritable Class CultureStringMetadataSingleton
        Public Shared ReadOnly Property Instance As New CultureStringMetadataSingleton
        Private ReadOnly m_Strings As New MetadataStore(Of List(Of BusinessLogic.CultureStringMetaData))(AddressOf Load)

        Private Sub New()
        End Sub

        ''' <summary>The culture string with that ID, or Nothing.</summary>
        Public Function CultureStringMetaData(ByVal CultureStringID As Long, ByVal Credentials As UserCredentials) As BusinessLogic.CultureStringMetaData
            Return m_Strings.Get(Credentials).Find(Function(s) s.ID = CultureStringID)
        End Function

        ''' <summary>The culture string whose default text is Text (any case), or Nothing.</summary>
        Friend Function FindByText(ByVal Text As String, ByVal Credentials As UserCredentials) As BusinessLogic.CultureStringMetaData
            Return m_Strings.Get(Credentials).Find(Function(s) String.Equals(s.Name, Text, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function Load(ByVal Credentials As UserCredentials) As List(Of BusinessLogic.CultureStringMetaData)
            Dim da As New DataAction(Credentials)
            Dim db As String = Credentials.EntitiesDatabase
            Dim list As New List(Of BusinessLogic.CultureStringMetaData)
            For Each row As DataRow In da.GetDataTable("SELECT ID, Name FROM " & db & "..CultureStrings").Rows
                list.Add(New BusinessLogic.CultureStringMetaData(Number(row("ID")), Text(row("Name"))))
            Next
            For Each row As DataRow In da.GetDataTable("SELECT CultureStringID, CultureID, Value FROM " & db & "..CultureStringValues").Rows
                list.Find(Function(s) s.ID = Number(row("CultureStringID")))?.AddValue(Number(row("CultureID")), Text(row("Value")))
            Next
            Return list
        End Function
    End Class

    ''' <summary>Translates texts shown to users.</summary>
    Public NotInheritable Class CultureUtility
        Private Sub New()
        End Sub

        ''' <summary>The translation of Text for the culture (or another of its language), or Nothing when there is none.</summary>
        Public Shared Function GetCultureLocal(ByVal Text As String, ByVal CultureID As Long, ByVal Credentials As UserCredentials) As String
            If String.IsNullOrEmpty(Text) OrElse Credentials Is Nothing Then Return Nothing
            Return CultureStringMetadataSingleton.Instance.FindByText(Text, Credentials)?.Translation(CultureID)
        End Function

        ''' <summary>The translation of Text for the user's culture, else DefaultText.</summary>
        Public Shared Function GetCultureLocal(ByVal Text As String, ByVal DefaultText As String, ByVal Credentials As UserCredentials) As String
            Return If(GetCultureLocal(Text, Credentials.CultureID, Credentials), DefaultText)
        End Function
    End Class

End Namespace
