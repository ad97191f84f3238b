Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Public Class GenericEntityTests

    ''' <summary>
    ''' A new instance per test, so each test gets its own application after the database call in
    ''' the constructor.
    ''' </summary>
    Private ReadOnly m_App As ZalleviaApplication

    Public Sub New()
        TestDatabase.Fresh()
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "ZalleviaEntities"})
    End Sub

    ''' <summary>
    ''' For -1 this gives a new unsaved contact and for an unknown ID Nothing, as the tests below
    ''' rely on.
    ''' </summary>
    Private Function Contact(ByVal ID As Long) As ZalleviaGenericEntityBase
        Return m_App.GetEntityObject("Contacts", ID)
    End Function

    ''' <summary>
    ''' Renders phones as 'Sequence=Number' joined by commas, e.g. '1=425-555-0100,2=425-555-0199',
    ''' so order and numbering are checked in one string.
    ''' </summary>
    Private Function PhoneList(ByVal GE As ZalleviaGenericEntityBase) As String
        Return String.Join(",", GE.SubTypes("Contact Phones").Select(Function(p) CStr(p.GetValue("Sequence")) & "=" & CStr(p.GetValue("Number"))))
    End Function

    <Fact>
    Public Sub ChangedRecordIsSavedAndReadBackOnTheNextStart()
        Dim ge As ZalleviaGenericEntityBase = Contact(1)
        ' CompanyID_Name is the linked company's name, derived from CompanyID; after CompanyID
        ' becomes 2 and the record is saved it reads Contoso Ltd without a reload.
        Assert.Equal("Northwind Traders", ge.GetValue("CompanyID_Name"))
        ge.SetValue("Name", "Ann Jones")
        ' Text with a currency sign and group separator is accepted; after reopening it reads back
        ' as the Decimal 7500.25, and Assert.Equal(Of Object) makes the type count as well as the
        ' value.
        ge.SetValue("CreditLimit", "$7,500.25")
        ge.SetValue("CompanyID", 2)
        Assert.True(ge.IsDirty)
        Assert.True(ge.Save(True))
        Assert.False(ge.IsDirty)
        Assert.Equal("Contoso Ltd", ge.GetValue("CompanyID_Name"))

        ' Reopening makes the next load come from stored data, not from the object in memory.
        TestDatabase.Reopen()
        ge = Contact(1)
        Assert.Equal("Ann Jones", ge.RecordName)
        Assert.Equal(Of Object)(7500.25D, ge.GetValue("CreditLimit"))
        Assert.Equal("Contoso Ltd", ge.GetValue("CompanyID_Name"))
        Assert.Null(Contact(99))
    End Sub

    <Fact>
    Public Sub NewRecordGetsItsIdWithItsSubTypeRecordsAndIsRecordedAndAnnounced()
        Dim got As New List(Of String)
        Dim listener As New ZalleviaMessage
        listener.AddFilter("ENTITY|CONTACTS")
        AddHandler listener.MessageReceived, Sub(f, m) got.Add(m)
        m_App.GlobalMessageCoordinator.RegisterListener(listener)
        Try
            ' ID -1 gives a new record carrying field defaults, such as ContactType Customer.
            Dim ge As ZalleviaGenericEntityBase = Contact(-1)
            Assert.Equal(-1L, ge.RecordID)
            Assert.Equal("Customer", ge.GetValue("ContactType"))
            ge.SetValue("Name", "Dora Diaz")
            Dim phones As ZalleviaSubTypeBase = ge.SubTypes("Contact Phones")
            ' NewSubTypeRecord only creates the phone; it joins the list through Add.
            Dim phone As ZalleviaGenericEntityBase = phones.NewSubTypeRecord()
            phone.SetValue("Number", "555-0101")
            phones.Add(phone)
            Assert.True(ge.Save(True))

            ' The contact receives ID 4 only at save; the message reads Action|RecordID|Name with
            ' that ID, the phone gets Sequence 1, and history is written under entity ID 4 and the
            ' same record ID.
            Assert.Equal(4L, ge.RecordID)
            Assert.Equal({"ADD|4|Dora Diaz"}, got)
            Assert.Equal("1=555-0101", PhoneList(Contact(4)))
            Dim history As DataTable = New DataAction(m_App.UserCredentials).GetDataTable("SELECT Action, UserID FROM ZalleviaEntities..RecordHistory WHERE EntityID = 4 AND RecordID = 4")
            Assert.Equal("ADD", history.Rows(0)("Action"))
        Finally
            ' Unregistered in Finally so a failing assert cannot leave the listener on the
            ' application's coordinator.
            m_App.GlobalMessageCoordinator.UnRegisterListener(listener)
        End Try
    End Sub

    <Fact>
    Public Sub MissingRequiredFieldStopsTheSaveWithAWarning()
        Dim ge As ZalleviaGenericEntityBase = Contact(1)
        Dim warning As String = Nothing
        AddHandler ge.Warning, Sub(s, e) warning = e.Message
        ' A Name of only spaces counts as missing, as does the empty Number of the first phone.
        ge.SetValue("Name", " ")
        ge.SubTypes("Contact Phones")(0).SetValue("Number", "")

        Assert.False(ge.Save(True))
        ' The message lists the main field first, then the sub-type field after its singular
        ' caption; a fresh load afterwards shows nothing was written.
        Assert.Equal("Please fill in: Name, Contact Phone: Number.", ge.LastUserError)
        Assert.Equal(ge.LastUserError, warning)
        Assert.Equal("Ann Smith", Contact(1).RecordName)
    End Sub

    <Fact>
    Public Sub RollbackUndoesOnlyTheChangesOfTheInnerTransaction()
        Dim ge As ZalleviaGenericEntityBase = Contact(1)
        ' Two nested transactions; each rollback undoes only what followed the matching
        ' BeginTransaction.
        ge.BeginTransaction()
        ge.SetValue("City", "Seattle")
        ge.BeginTransaction()
        ge.SetValue("City", "Tacoma")
        ge.SubTypes("Contact Phones").RemoveAt(0)
        ge.SetAddValue("Extra", 1)
        Assert.Equal(2, ge.CurrentTransactionCount)

        ' Undoes Tacoma, the removed phone and the field added by SetAddValue, leaving the outer
        ' Seattle.
        ge.RollbackTransaction()
        Assert.Equal("Seattle", ge.GetValue("City"))
        Assert.Equal("1=425-555-0100,2=425-555-0199", PhoneList(ge))
        Assert.Equal(-1, ge.Fields.IndexOf("Extra"))
        ' The outer rollback returns to the loaded Redmond and clears the dirty state.
        ge.RollbackTransaction()
        Assert.Equal("Redmond", ge.GetValue("City"))
        Assert.False(ge.IsDirty)
    End Sub

    <Fact>
    Public Sub ChangeStringListsFieldAndSubTypeChanges()
        Dim ge As ZalleviaGenericEntityBase = Contact(1)
        ' Nothing rather than an empty string while unchanged; each change is one line, fields as
        ' 'old' -> 'new' and removed sub-type records by their number.
        Assert.Null(ge.RecordChangeString())
        ge.SetValue("City", "Seattle")
        ge.SubTypes("Contact Phones").RemoveAt(1)
        Assert.Equal("City: 'Redmond' -> 'Seattle'" & vbCrLf & "Contact Phone removed: 425-555-0199", ge.RecordChangeString())
        ' ClearDirtyFlags drops the tracked changes without saving, so the string is Nothing
        ' again.
        ge.ClearDirtyFlags()
        Assert.Null(ge.RecordChangeString())
    End Sub

    <Fact>
    Public Sub CloneCopiesValuesAndSubTypeRecordsIntoANewRecord()
        Dim ge As ZalleviaGenericEntityBase = Contact(-1)
        ' Clone copies values and phones but keeps the target's ID -1, so the save inserts a new
        ' contact and leaves contact 1's phones where they were.
        ge.Clone(Contact(1))
        Assert.Equal(-1L, ge.RecordID)
        Assert.Equal("ann.smith@example.com", ge.GetValue("Email"))
        Assert.True(ge.Save(True))
        Assert.Equal("1=425-555-0100,2=425-555-0199", PhoneList(Contact(ge.RecordID)))
        Assert.Equal("1=425-555-0100,2=425-555-0199", PhoneList(Contact(1)))
    End Sub

    <Fact>
    Public Sub SubTypeRecordsMovedAddedAndRemovedAreSavedWithTheParentInTheirOrder()
        Dim ge As ZalleviaGenericEntityBase = Contact(1)
        Dim phones As ZalleviaSubTypeBase = ge.SubTypes("Contact Phones")
        Dim phone As ZalleviaGenericEntityBase = phones.NewSubTypeRecord()
        phone.SetValue("Number", "425-555-0142")
        phones.Add(phone)
        ' After Add the order is 0100, 0199, 0142; moving index 2 to 0 gives 0142, 0100, 0199;
        ' removing index 1 drops 0100, leaving 0199 at index 1 for FindPosition's substring match.
        phones.MoveObject(2, 0, ZalleviaMoveObjectOptions.None)
        phones.RemoveAt(1)
        Dim found As Integer
        Assert.True(phones.FindPosition("Number", "0199", ZalleviaCompare.Contains, found, True, 0))
        Assert.Equal(1, found)
        Assert.True(ge.Save(True))

        ' Save renumbers Sequence from 1 in list order, and each phone carries its parent's
        ' ContactID.
        Assert.Equal("1=425-555-0142,2=425-555-0199", PhoneList(Contact(1)))
        Assert.Equal(Of Object)(1, Contact(1).SubTypes("Contact Phones")(0).GetValue("ContactID"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRecordWithItsSubTypeRecords()
        Dim message As String = Nothing
        ' Deleting the contact also removes its phone rows, counted here straight from the table.
        Assert.True(m_App.DeleteEntityRecord("Contacts", 1, message))
        Assert.Null(Contact(1))
        Dim left As Object = New DataAction(m_App.UserCredentials).ExecuteScalar("SELECT COUNT(*) FROM ZalleviaEntities..ContactPhones WHERE ContactID = 1")
        Assert.Equal(0, CInt(left))
    End Sub

    <Fact>
    Public Sub UnknownFieldCannotBeReadButCanBeAdded()
        Dim ge As ZalleviaGenericEntityBase = Contact(1)
        ' Reading an unknown field throws, while SetAddValue adds it as an extra field without
        ' marking the record dirty.
        Assert.Throws(Of ZalleviaGenericEntityException)(Function() ge.GetValue("NoSuchField"))
        ge.SetAddValue("NoSuchField", "x")
        Assert.Equal("x", ge.GetValue("NoSuchField"))
        Assert.False(ge.IsDirty)
    End Sub

End Class
