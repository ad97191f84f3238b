Imports System.IO
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository

Public Class FrameworkCoreTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this application, user 1 with culture 3082,
    ''' is new each time; other tests compare against it.
    ''' </summary>
    Private ReadOnly m_App As ZalleviaApplication

    Public Sub New()
        TestDatabase.Fresh()
        m_App = NewApp(1, 3082)
    End Sub

    ''' <summary>
    ''' Lets a test build a second application for another user or culture, as the permission test
    ''' does for user 2, without touching m_App.
    ''' </summary>
    Private Shared Function NewApp(ByVal UserID As Long, ByVal CultureID As Long) As ZalleviaApplication
        Return New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = UserID, .CultureID = CultureID, .EntitiesDatabase = "ZalleviaEntities"})
    End Function

    <Fact>
    Public Sub CommandLineGivesEntityCommandAndRecord()
        ' A command line is the entity name, a bar, then the command type with an optional record
        ' ID after a colon.
        m_App.CommandString = "Contacts|OPEN:12"
        Assert.Equal("Contacts", m_App.GetEntityName())
        Assert.Equal("OPEN", m_App.Command.CommandType)
        Assert.Equal(12L, m_App.Command.RecordID)
        ' A lower-case command type comes back upper-cased, and a record part that is not a number
        ' gives -1 rather than failing.
        m_App.CommandString = "Contacts|print:x"
        Assert.Equal("PRINT", m_App.Command.CommandType)
        Assert.Equal(-1L, m_App.Command.RecordID)
        m_App.CommandString = "Contacts|TEMPLATE"
        Assert.Equal("TEMPLATE", m_App.Command.CommandType)
    End Sub

    <Fact>
    Public Sub ParamsCommandKeepsItsPartAndParsesThePairs()
        ' The bar inside PARAMS(...) does not split entity from command, so the whole PARAMS part
        ' is kept as the parameter string.
        m_App.CommandString = "Notes|PARAMS(SourceEntityID=4|Subject=RE: a=b)"
        Assert.Equal("Notes", m_App.GetEntityName())
        Assert.Equal("PARAMS(SourceEntityID=4|Subject=RE: a=b)", m_App.Command.ParameterString)
        ' The data control parses the PARAMS part on its own again.
        m_App.CommandString = m_App.Command.ParameterString
        ' Parsed alone, the string has no entity part, so the entity name is empty; the value
        ' keeps 'a=b' whole, so a pair splits only at its first equals sign, and Parameters(1) is
        ' the second pair.
        Assert.Equal("", m_App.GetEntityName())
        Assert.Equal(2, m_App.Command.Parameters.Count)
        Assert.Equal("Subject", m_App.Command.Parameters(1).Name)
        Assert.Equal("RE: a=b", CStr(m_App.Command.Parameters(1).Value))
    End Sub

    <Fact>
    Public Sub MessageReachesOtherListenersWhoseFilterMatches()
        Dim coordinator As New ZalleviaMessageCoordinator
        Dim contacts As New ZalleviaMessage, unload As New ZalleviaMessage, all As New ZalleviaMessage
        contacts.AddFilter("ENTITY|CONTACTS")
        unload.AddFilter("UNLOAD")
        Dim got As New List(Of String)
        AddHandler contacts.MessageReceived, Sub(f, m) got.Add("contacts:" & f & ":" & m)
        AddHandler unload.MessageReceived, Sub(f, m) got.Add("unload")
        AddHandler all.MessageReceived, Sub(f, m) got.Add("all")
        coordinator.RegisterListener(contacts)
        coordinator.RegisterListener(unload)
        coordinator.RegisterListener(all)
        ' Sent from all with a lower-case target, the contacts filter still matches while unload
        ' does not, and all, as the sender, gets nothing.
        coordinator.SendMessage(all, "entity|contacts", "UPDATE|1|Ann")
        Assert.Equal({"contacts:entity|contacts:UPDATE|1|Ann"}, got.ToArray())
        coordinator.UnRegisterListener(contacts)
        got.Clear()
        ' With contacts gone and no sender, only the filterless listener all hears it: no filter
        ' takes this message, a differing filter does not.
        coordinator.SendMessage(Nothing, "ENTITY|CONTACTS", "DELETE|1|Ann")
        Assert.Equal({"all"}, got.ToArray())
    End Sub

    <Fact>
    Public Sub EntityMetadataComesFromTheTables()
        ' Lookups ignore case ('contacts' finds Contacts, ID 4), and an unknown name gives -1
        ' instead of throwing.
        Assert.Equal(4L, m_App.GetEntityID("contacts"))
        Assert.Equal("Contacts", m_App.GetEntityName(4))
        Assert.Equal(-1L, m_App.GetEntityID("Nothing Such"))
        Assert.True(m_App.Entity("Contact Phones").IsSubType)
        Dim fields As EntityFieldMetaDataList = m_App.Entity("Contacts").EntityMetaData.Fields
        Assert.Equal("money", fields("CreditLimit").SQLDataType)
        Assert.Equal({"Customer", "Supplier", "Partner"}, fields("ContactType").FieldValues.Select(Function(v) CStr(v.Value)).ToArray())
        Assert.Equal(FieldLinkType.NoLink, fields("CompanyID").LinkType)
        ' An unknown field name gives Nothing from the list rather than an exception.
        Assert.Null(fields("NoSuchField"))
        Assert.Equal("ZalleviaEntities", m_App.GetEntityBaseDatabase("Notes"))
        Assert.Equal("vwNotes", m_App.GetEntityBaseView("Notes"))
    End Sub

    <Fact>
    Public Sub RecordNamesAndIDsAreLookedUpBothWays()
        Assert.Equal("Bruno Weber", m_App.GetEntityRecordName("Contacts", 2))
        Assert.Equal("", m_App.GetEntityRecordName("Contacts", 99))
        Assert.Equal(2L, m_App.GetEntityRecordIDFromRecordName("Companies", "Contoso Ltd"))
        Assert.Equal(-1L, m_App.GetEntityRecordIDFromRecordName("Companies", "Nobody"))
    End Sub

    <Fact>
    Public Sub UserRowOverridesEveryoneRowAndUnlistedFieldsAreAllowed()
        Assert.Equal(EntityPermissionType.Allow, m_App.GetEntityPermissions("Contacts").Delete)
        ' The same entity yields Allow for user 1 and Deny for user 2, so the answer depends on
        ' the user row.
        Assert.Equal(EntityPermissionType.Deny, NewApp(2, 1033).GetEntityPermissions("Contacts").Delete)
        Assert.Equal(EntityPermissionType.Deny, m_App.GetEntityPermissions("Currency Types").Edit)
        Dim fields As EntityFieldPermissions = m_App.Entity("Contact Phones").GetFieldPermissions()
        Assert.Equal(EntityPermissionType.Deny, fields("Number").InPlaceEdit)
        Assert.Equal(EntityPermissionType.Allow, fields("PhoneType").InPlaceEdit)
    End Sub

    <Fact>
    Public Sub TextsTranslateWithLanguageAndDefaultFallback()
        Dim cred As UserCredentials = m_App.UserCredentials
        ' Culture 2058 has no text of its own and takes the 3082 text, 1033 gets Nothing, and an
        ' unknown text gives Nothing rather than its key.
        Assert.Equal("Nombre", CultureUtility.GetCultureLocal("Name", 3082, cred))
        Assert.Equal("Nombre", CultureUtility.GetCultureLocal("Name", 2058, cred))
        Assert.Null(CultureUtility.GetCultureLocal("Name", 1033, cred))
        Assert.Null(CultureUtility.GetCultureLocal("No such text", 3082, cred))
        ' One culture string ID yields a different caption per culture ID, each keeping its
        ' ampersand mnemonic marker.
        Dim save As CommandMetaData = CommandMetadataCache.Instance(m_App).Commands("DATACONTROL_SAVE", False)
        Dim caption As CultureStringMetaData = CultureStringMetadataSingleton.Instance.CultureStringMetaData(save.CultureStringID, cred)
        Assert.Equal("&Guardar", caption.GetCultureLocalString(save.CultureStringID, 3082))
        Assert.Equal("Sa&ve", caption.GetCultureLocalString(save.CultureStringID, 1033))
    End Sub

    <Fact>
    Public Sub CurrencyTypesGiveTheirFormat()
        ' An unknown currency type ID gives Nothing, so FormatString may only be read after a
        ' check.
        Dim cache As New CurrencyTypeCache(m_App)
        Assert.Equal("#,##0.00 €", cache.CurrencyType(2, False).FormatString)
        Assert.Null(cache.CurrencyType(9, False))
    End Sub

    <Fact>
    Public Sub RepositoryObjectIsCopiedToACacheFile()
        Dim repository As New ZalleviaObjectRepository(m_App.UserCredentials)
        ' The name resolves to a path on disk, read here as a file; an unknown name gives Nothing
        ' instead of a path.
        Dim file As String = repository.RetrieveObjectByName("ContactsHelp.htm")
        Assert.Contains("<h1><a name=""contacts"">", IO.File.ReadAllText(file))
        Assert.Null(repository.RetrieveObjectByName("NoSuchObject"))
    End Sub

    <Fact>
    Public Sub EqualityComparesLoosely()
        ' A string and a Boolean compare by meaning, 'true' matching True, while Nothing does not
        ' match True.
        Assert.True(Equality.Equals("true", True))
        Assert.False(Equality.Equals(Nothing, True))
        ' With both flags set, surrounding spaces and letter case are ignored; the fifth argument
        ' decides whether Nothing counts as equal to an empty string.
        Assert.True(Equality.Equals(" Email ", "email", True, True))
        Assert.False(Equality.Equals(Nothing, "", True, True, False))
        Assert.True(Equality.Equals(Nothing, "", True, True, True))
    End Sub

End Class
