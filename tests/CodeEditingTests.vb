Imports System.Reflection
Imports Xunit
Imports ActiproSoftware.SyntaxEditor
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

''' <summary>The code editors (F11) and the script component with its buttons (F12), on a company's script.</summary>
Public Class CodeEditingTests
    Implements IDisposable

    ''' <summary>
    ''' Built after TestDatabase.Fresh, so each test's application reads the state Fresh leaves;
    ''' xUnit makes a new instance of this class for every test.
    ''' </summary>
    Private ReadOnly m_App As ZalleviaApplication
    Private ReadOnly m_Form As New Form With {.ClientSize = New Size(640, 400)}

    Public Sub New()
        TestDatabase.Fresh()
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

    ''' <summary>A company's script component on a form, configured as the record form does.</summary>
    Private Function ScriptComponent(ByVal Company As ZalleviaGenericEntityBase) As CodeScriptComponent
        Dim component As New CodeScriptComponent With {.Dock = DockStyle.Fill}
        m_Form.Controls.Add(component)
        ' The form is shown before FormComponentConfig, so the component already has a window
        ' handle when it configures itself.
        m_Form.Show()
        Dim context As New ZalleviaFormTemplateContext(Company)
        ' These are the template properties a record form passes; the test that creates a script
        ' expects its type and language ids of 1 to come from here.
        context.Properties.AddProperty("DataField", "ScriptID")
        context.Properties.AddProperty("ScriptTypeID", "1")
        context.Properties.AddProperty("ScriptLanguageID", "1")
        DirectCast(component, IFormComponent).FormComponentConfig(context)
        Return component
    End Function

    ''' <summary>Calls a protected member of the control, as Windows Forms does for a user's input.</summary>
    Private Shared Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal Args As EventArgs)
        ' GetMethod looks on the runtime type for a non-public instance method whose one parameter
        ' is exactly the runtime type of Args, so a KeyEventArgs reaches OnKeyDown(KeyEventArgs);
        ' with no match it returns Nothing and the call fails.
        Target.GetType().GetMethod(Method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {Args.GetType()}, Nothing).Invoke(Target, {Args})
    End Sub

    Private Shared Sub Type(ByVal Editor As Control, ByVal Text As String)
        ' A line feed becomes only an Enter key-down; any other character becomes a key-down with
        ' no key followed by its key press, so vbLf & "Record." gives one Enter and seven pairs.
        For Each c As Char In Text
            If c = ControlChars.Lf Then
                Raise(Editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Else
                Raise(Editor, "OnKeyDown", New KeyEventArgs(Keys.None))
                Raise(Editor, "OnKeyPress", New KeyPressEventArgs(c))
            End If
        Next
    End Sub

    ''' <summary>The tooltip of the first token with that text, as the mouse resting on it shows it.</summary>
    Private Shared Function Hover(ByVal Editor As SyntaxEditor, ByVal Text As String) As String
        ' First throws when no token's text equals Text exactly.
        Dim token As Token = Editor.Document.Tokens.First(Function(t) Editor.Document.GetTokenText(t) = Text)
        ' The arguments are built through the non-public constructor that takes the token; the
        ' hover handler writes ToolTipText into this same object, which is then read back.
        Dim e As TokenMouseEventArgs = CType(Activator.CreateInstance(GetType(TokenMouseEventArgs), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {token}, Nothing), TokenMouseEventArgs)
        Raise(Editor, "OnTokenMouseHover", e)
        Return e.ToolTipText
    End Function

    Private Shared Function Items(ByVal Editor As SyntaxEditor) As String()
        Return Editor.IntelliPrompt.MemberList.Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub EditorLoadsItsLanguageAndOffersMembersTooltipsAndIndent()
        ' The later checks rely on this script's text: a leading comment, a variable sSite, a
        ' ToString call and a Then.
        Dim editor As ZalleviaUnboundCodeEditor = ScriptComponent(m_App.GetEntityObject("Companies", 1)).ZalleviaCodeEditor.CodeEditorControl
        Assert.Equal("VB.NET", editor.Document.Language.Key)
        Assert.StartsWith("'Keep the web site", editor.Text)

        ' A dot after a script-type object lists its type's members; F2 lists the objects themselves.
        editor.Select(editor.TextLength, 0)
        ' The caret is at the end, so the Enter from vbLf starts a new line before Record. is
        ' typed.
        Type(editor, vbLf & "Record.")
        Assert.Contains("SetValue", Items(editor))
        Raise(editor, "OnKeyDown", New KeyEventArgs(Keys.F2))
        ' The comparison is in exact order, so the list must hold just these three.
        Assert.Equal({"App", "Data", "Record"}, Items(editor))
        ' After As, the namespaces of the type's references: Zallevia from its repository reference, and the types of
        ' its GAC reference System.Configuration.
        Raise(editor, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Type(editor, vbLf & "Dim c As ")
        Assert.Contains("Zallevia", Items(editor))
        ' This is typed on the same line right after As, so the prompt sees a dotted namespace
        ' path and lists that namespace's types.
        Type(editor, "System.Configuration.")
        Assert.Contains("ConfigurationManager", Items(editor))

        ' Hovering a declared variable, or a call on an object, shows its type.
        Assert.Equal("System.String", Hover(editor, "sSite"))
        Assert.Equal("System.String", Hover(editor, "ToString"))

        ' Enter after Then indents the new line one more level.
        Raise(editor, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        ' IndexOf finds the first Then; adding 4 puts the caret just after its last letter.
        editor.Select(editor.Text.IndexOf("Then") + 4, 0)
        Type(editor, vbLf)
        ' The line feed and one tab go in before the line's own line break, leaving an indented
        ' empty line.
        Assert.Contains("Then" & vbLf & vbTab & vbLf, editor.Text)
    End Sub

    <Fact>
    Public Sub ScriptComponentInsertsAnAvailableObjectAndSavesTheScript()
        Dim company As ZalleviaGenericEntityBase = m_App.GetEntityObject("Companies", 1)
        Dim component As CodeScriptComponent = ScriptComponent(company)
        Assert.True(component.ScriptButtons.examples.Visible)

        ' The user types, then double-clicks Record in the Available Objects dialog: it goes in at the caret.
        Dim editor As ZalleviaUnboundCodeEditor = component.ZalleviaCodeEditor.CodeEditorControl
        ' The caret goes to the start, so the typed text and the picked object come before the
        ' existing script.
        editor.Select(0, 0)
        Type(editor, "Dim o = ")
        Dim pick As Action(Of Form) = Sub(f)
                                          Dim grid = CType(f, InformationForm).grdInformation
                                          ' Rows 1 to the last are searched for the one whose Data
                                          ' cell is Record; First throws if there is none, and
                                          ' setting Row selects that row before the double-click.
                                          grid.Row = Enumerable.Range(1, grid.Rows.Count - 1).First(Function(r) CStr(grid(r, "Data")) = "Record")
                                          Raise(grid, "OnDoubleClick", EventArgs.Empty)
                                      End Sub
        ' The handler is handed to Answer before the toolbar click that brings up the dialog.
        Answer(pick)
        Raise(component.ScriptButtons.tbMain, "OnButtonClick", New ToolBarButtonClickEventArgs(component.ScriptButtons.tbObjects))
        Type(editor, vbLf)
        ' Record lands at the caret after the typed text, and the Enter then splits it from the
        ' script's original first line.
        Assert.StartsWith("Dim o = Record" & vbLf & "'Keep", component.Text)

        Dim cancel As Boolean
        DirectCast(component, IFormComponent).TransferDataToObject(cancel)
        Assert.True(company.Save(True))
        Dim script As ZalleviaGenericEntityBase = m_App.GetEntityObject("Scripts", 1)
        Assert.Equal(component.Text, script.GetValue("ScriptText"))
        ' The record name is expected as entity, field and the owning company's name in
        ' parentheses.
        Assert.Equal("Companies.ScriptID(Northwind Traders)", script.RecordName)

        ' One dialog set up for references and then for objects still hands back the object picked.
        Dim info As New InformationForm
        info.ConfigForReferences(m_App.GetEntityObject("Script Types", 1))
        ' The second setup on the same instance has to take over from the first for the pick to
        ' return Record.
        info.ConfigForObjects(m_App.GetEntityObject("Script Types", 1))
        Answer(pick)
        Assert.Equal("Record", info.GetData(m_Form))

        ' A type set by name is the one whose examples the buttons show.
        Dim languages As String() = Nothing
        component.ScriptButtons.ScriptType = "SQL Query"
        Answer(Sub(f)
                   ' The choices are copied out before btnExit closes the dialog; languages stays
                   ' Nothing until the examples click shows it.
                   languages = CType(f, InformationForm).cmbLanguage.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray()
                   CType(f, InformationForm).btnExit.PerformClick()
               End Sub)
        Raise(component.ScriptButtons.tbMain, "OnButtonClick", New ToolBarButtonClickEventArgs(component.ScriptButtons.examples))
        Assert.Equal({"SQL"}, languages)
    End Sub

    <Fact>
    Public Sub ScriptTypedForACompanyWithoutOneIsCreatedAndLinked()
        Dim company As ZalleviaGenericEntityBase = m_App.GetEntityObject("Companies", 2)
        Dim component As CodeScriptComponent = ScriptComponent(company)
        Assert.Equal("", component.Text)
        component.Text = "App.GetEntityList()"
        Dim cancel As Boolean
        ' The company had no script, so the transfer creates one for the typed text; the save then
        ' stores both it and the link.
        DirectCast(component, IFormComponent).TransferDataToObject(cancel)
        Assert.True(company.Save(True))

        ' The company is loaded again to read the ScriptID the save stored; GetValue returns
        ' Object, hence CLng.
        Dim script As ZalleviaGenericEntityBase = m_App.GetEntityObject("Scripts", CLng(m_App.GetEntityObject("Companies", 2).GetValue("ScriptID")))
        Assert.Equal("App.GetEntityList()", script.GetValue("ScriptText"))
        Assert.Equal(1, script.GetValue("ScriptTypeID"))
        Assert.Equal(1, script.GetValue("ScriptLanguageID"))
    End Sub

    <Fact>
    Public Sub EachLanguageOutlinesItsBlocks()
        Dim editor As New ZalleviaUnboundCodeEditor
        m_Form.Controls.Add(editor)
        editor.Application = m_App
        Dim sqlEditor As New ZalleviaUnboundSQLEditor With {.Application = m_App}
        m_Form.Controls.Add(sqlEditor)

        ' Children is not public, so it is read by reflection; only the root's direct children are
        ' listed.
        Dim children As FieldInfo = GetType(OutliningNode).GetField("Children", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim outline As Func(Of SyntaxEditor, String, String) =
            Function(e, text)
                e.Text = text
                Dim nodes As IEnumerable(Of OutliningNode) = CType(children.GetValue(e.Document.Outlining.RootNode), IEnumerable(Of OutliningNode))
                ' Each top-level node reads as its collapsed text, plus - when it is collapsed,
                ' and the nodes are joined by commas.
                Return String.Join(",", nodes.Select(Function(n) n.CollapsedText & If(n.Expanded, "", "-")))
            End Function

        Assert.Equal("SQL", sqlEditor.Document.Language.Key)
        Assert.Equal("/**/,Totals-", outline(sqlEditor, "/* all */" & vbLf & "--region Totals" & vbLf & "SELECT 1" & vbLf & "--endregion"))
        editor.Language = ZalleviaScriptLanguage.CSharp
        Assert.Equal("...,Helpers-", outline(editor, "class A { }" & vbLf & "#region Helpers" & vbLf & "#endregion"))
        editor.Language = ZalleviaScriptLanguage.VBDotNET
        ' The region name is quoted in the code, but its collapsed text drops the quotes.
        Assert.Equal("...,Helpers-", outline(editor, "Sub A()" & vbLf & "End Sub" & vbLf & "#Region ""Helpers""" & vbLf & "#End Region"))
        editor.Language = ZalleviaScriptLanguage.HTML
        ' The p sits inside the div, so only the div (...) and the comment (<!---->) are
        ' top-level.
        Assert.Equal("...,<!---->", outline(editor, "<div><br><p>x</p></div><!-- note -->"))
        editor.LoadLanguageFromFile(New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(m_App.UserCredentials).RetrieveObjectByName("CSS.xml"))
        Assert.Equal("...,/**/", outline(editor, "p { color: red; }" & vbLf & "/* end */"))
    End Sub

End Class
