' Extends the SyntaxEditor control into a script editor whose language definition, script-level
' objects and reference assemblies come from database views, stored procedures and the object
' repository. Setting Application builds the data access objects and reapplies Language and
' ScriptTypeID, whose setters skip their loading work until an application is present.
' ScriptTypeID fills the available-objects list and the m_oAssemblies table, which member lists,
' tooltips and description requests then search. Member lists resolve the dotted text before the
' caret through GetItemFullName, a name's listed or declared type, and reflection. The matched
' type is kept in m_sCurrentType for later item descriptions.
Imports ActiproSoftware.SyntaxEditor
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.Math
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.ExceptionManagement

Public Class ZalleviaUnboundCodeEditor
    Inherits SyntaxEditor

#Region "ScriptTypeAvailableObject Class"
    ''' <summary>
    ''' One script-level object: the name typed in scripts, the type name it resolves to, text
    ''' appended to member list descriptions, and an optional repository object whose assembly
    ''' LoadAvailableObjectAssemblies loads.
    ''' </summary>
    Public Class ScriptTypeAvailableObject
        Public Name As String
        Public Type As String
        Public Description As String
        ''' <summary>
        ''' Name of a repository object holding an assembly; an empty value means no extra assembly,
        ''' which LoadAvailableObjectAssemblies checks by length.
        ''' </summary>
        Public RepositoryObject As String
        Public Sub New(ByVal Name As String, ByVal Type As String, Optional ByVal Description As String = "", Optional ByVal RepositoryObject As String = "")
            Me.Name = Name
            Me.Type = Type
            Me.Description = Description
            Me.RepositoryObject = RepositoryObject
        End Sub
        Public Sub New()

        End Sub
    End Class

#End Region

#Region "ScriptTypeAvailableObjectList Class"
    ''' <summary>
    ''' Hashtable keyed by the upper-cased name, so every lookup through these overloads ignores
    ''' case: Add("oRow", x) and Contains("OROW") reach the same entry. Inherited members not
    ''' overloaded here still see the raw upper-cased keys.
    ''' </summary>
    Public Class ScriptTypeAvailableObjectList
        Inherits Hashtable
        Public Overloads Sub Add(ByVal key As String, ByVal value As ScriptTypeAvailableObject)
            ' Hashtable.Add throws ArgumentException when the upper-cased key already exists, so
            ' two names differing only in case cannot both be added; a Nothing key throws on
            ' ToUpper.
            MyBase.Add(key.ToUpper, value)
        End Sub
        Public Overloads Sub Add(ByVal value As ScriptTypeAvailableObject)
            ' Keys by the object's own Name, so Name must be set before the object is added.
            MyBase.Add(value.Name.ToUpper, value)
        End Sub
        Default Overloads Property Item(ByVal key As String) As ScriptTypeAvailableObject
            Get
                ' A missing key gives Nothing from the Hashtable indexer, and the cast passes
                ' Nothing through.
                Return CType(MyBase.Item(key.ToUpper), ScriptTypeAvailableObject)
            End Get
            Set(ByVal Value As ScriptTypeAvailableObject)
                ' Setting through the indexer adds or replaces without throwing, unlike Add.
                MyBase.Item(key.ToUpper) = Value
            End Set
        End Property
        Public Overloads Sub Remove(ByVal obj As ScriptTypeAvailableObject)
            ' Removes by the object's name, not by reference, so whatever entry is stored under
            ' that name goes.
            MyBase.Remove(obj.Name.ToUpper)
        End Sub
        Public Overloads Function Contains(ByVal key As String) As Boolean
            Return MyBase.Contains(key.ToUpper)
        End Function
    End Class
#End Region

    ' EVENTS
    Public Event ValueChanged(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object)

    'class variables
    Private m_oScriptTypeAvailableObjects As New ScriptTypeAvailableObjectList
    Private m_sCurrentType As String ' the current item type added to the member list
    Private m_iLanguage As ZalleviaScriptLanguage
    Private m_iScriptTypeID As Integer
    ''' <summary>
    ''' Until this is set, the Language and ScriptTypeID setters only store their values.
    ''' </summary>
    Private m_oApp As ZalleviaApplication
    Private m_oDA As DataAction
    Private m_sDB As String
    Private m_oObjRep As ZalleviaObjectRepository
    ''' <summary>
    ''' Text as of the previous TextChanged; it starts as Nothing, so the first ValueChanged reports
    ''' Nothing as the old value.
    ''' </summary>
    Private m_sOldValue As String

    Public Sub New()
        MyBase.New()

        ' Document can be Nothing during construction, so its settings are guarded; any failure is
        ' published rather than stopping the control from being created.
        Try
            LineNumberMarginVisible = True
            VerticalScrollBarHintEnabled = True
            If Not Document Is Nothing Then
                Document.LineModificationMarkingEnabled = True
                Document.Outlining.Mode = OutliningMode.Automatic
            End If
        Catch oExcept As Exception
            ExceptionManager.Publish(oExcept)
        End Try
    End Sub


#Region "Properties"

    ''' <summary>
    ''' The live list used for every lookup; it is cleared and reloaded whenever ScriptTypeID is set
    ''' to a positive value while an application is present.
    ''' </summary>
    Public Overridable ReadOnly Property ScriptTypeAvailableObjects() As ScriptTypeAvailableObjectList
        Get
            Return m_oScriptTypeAvailableObjects
        End Get
    End Property

    Private ReadOnly Property ObjectRepository() As ZalleviaObjectRepository
        Get
            Try
                ' Built lazily on first use from the application's credentials and then reused; it
                ' stays Nothing while no application is set, and the property also returns Nothing
                ' when construction throws, since the exception is only published.
                If m_oObjRep Is Nothing AndAlso Not m_oApp Is Nothing Then
                    m_oObjRep = New ZalleviaObjectRepository(m_oApp.UserCredentials)
                End If
                Return m_oObjRep
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End Get
    End Property

    Public Overridable Property Application() As ZalleviaApplication
        Get
            Return m_oApp
        End Get
        Set(ByVal Value As ZalleviaApplication)
            Try
                ' Recreates DataAction and reads the database name that every query prefixes as
                ' db..view. Reassigning Language and ScriptTypeID replays their setters, which
                ' skipped their loading work while m_oApp was Nothing, so those properties may be
                ' set before or after Application.
                m_oApp = Value
                If Not m_oApp Is Nothing Then
                    m_oDA = New DataAction(m_oApp.UserCredentials)
                    m_sDB = m_oApp.GetEntityBaseDatabase("Script Languages")
                    Me.Language = m_iLanguage
                    Me.ScriptTypeID = m_iScriptTypeID
                End If
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End Set
    End Property

    Protected Function GetSQLScalar(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As Object
        Try
            ' Returns Nothing both when the query yields no value and when it throws, including
            ' when Application was never set and m_oDA is still Nothing, since the catch only
            ' publishes the exception.
            Dim oVal As Object = m_oDA.ExecuteScalar(SQL, CacheSetting)
            If Not (oVal Is Nothing) Then
                Return oVal
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Function
    Protected Function GetSQLIntScalar(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As Integer
        Dim Val As Object = GetSQLScalar(SQL, CacheSetting)
        If (Not Val Is Nothing) Then
            ' No value or a failed query gives 0, which the ScriptTypeID setter treats as no
            ' script type because it loads only for values above 0.
            Return CType(Val, Integer)
        Else
            Return 0
        End If
    End Function
    Protected Function GetSQLStringScalar(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As String
        Dim Val As Object = GetSQLScalar(SQL, CacheSetting)
        If (Not Val Is Nothing) Then
            Return CStr(Val)
        Else
            Return Nothing
        End If
    End Function
    Public Overridable Function GetScriptTypeID(ByVal ScriptType As String) As Integer
        ' The name is trimmed and each single quote doubled for the SQL literal: " Ship's Log "
        ' becomes 'Ship''s Log'. An unknown name returns 0 through GetSQLIntScalar.
        Dim SQL As String = "SELECT ID FROM " & m_sDB & "..vwScriptTypes WHERE Name='" & ScriptType.Trim.Replace("'", "''") & "'"
        Return GetSQLIntScalar(SQL, IZalleviaDataAction.DSLCacheSetting.BaseTables)
    End Function
    Public Overridable Function GetScriptType(ByVal ScriptTypeID As Integer) As String
        ' Returns Nothing for an unknown ID, through GetSQLStringScalar.
        Dim SQL As String = "SELECT Name FROM " & m_sDB & "..vwScriptTypes WHERE ID=" & ScriptTypeID
        Return GetSQLStringScalar(SQL, IZalleviaDataAction.DSLCacheSetting.BaseTables)
    End Function

    Public Overridable Function GetScriptLanguageID(ByVal ScriptLanguage As String) As Integer
        Dim SQL As String = "SELECT ID FROM " & m_sDB & "..vwScriptLanguages WHERE Name='" & ScriptLanguage.Trim.Replace("'", "''") & "'"
        Return GetSQLIntScalar(SQL, IZalleviaDataAction.DSLCacheSetting.BaseTables)
    End Function

    Public Overridable Property ScriptTypeID() As Integer
        Get
            Return m_iScriptTypeID
        End Get
        Set(ByVal Value As Integer)
            ' Assemblies are cleared and refilled for each positive ID. Available objects load
            ' before LoadScriptTypeReferences because LoadAvailableObjectAssemblies walks that
            ' list; the standard framework assemblies go in between. A value of 0 or less, or no
            ' application, only stores the ID and leaves the previous lists in place.
            m_iScriptTypeID = Value
            If m_iScriptTypeID > 0 AndAlso Not m_oApp Is Nothing Then
                Me.m_oAssemblies.Clear()
                LoadScriptTypeAvailableObjects()
                LoadStandardAssemblies()
                LoadScriptTypeReferences()
            End If
        End Set
    End Property

    Public Overridable Property Language() As ZalleviaScriptLanguage
        Get
            Return m_iLanguage
        End Get
        Set(ByVal Value As ZalleviaScriptLanguage)
            ' Stored even without an application; SetLanguage runs now only if one is set,
            ' otherwise when Application is assigned.
            m_iLanguage = Value
            If Not m_oApp Is Nothing Then
                SetLanguage()
            End If
        End Set
    End Property

    Private Function GetLanguageXMLFile(ByVal sLanguageName As String) As String
        Try
            Dim sXMLFile As String
            ' Looks up the repository object name for the language's schema, then asks the
            ' repository for that object; the result goes to LoadLanguageFromXml. When the view
            ' has no value the function falls through and returns Nothing, as it does after a
            ' published exception.
            Dim SQL As String = "SELECT XMLSchemaObject FROM " & m_sDB & "..vwScriptLanguages WHERE Name='" & sLanguageName.Trim.Replace("'", "''") & "'"
            sXMLFile = CType(m_oDA.ExecuteScalar(SQL, IZalleviaDataAction.DSLCacheSetting.BaseTables), String)

            If Not sXMLFile Is Nothing Then
                Return ObjectRepository.RetrieveObjectByName(sXMLFile)
            End If

        Catch oExcept As Exception
            ExceptionManager.Publish(oExcept)
            Return Nothing
        End Try
    End Function
    Private Sub SetLanguage()
        Dim strXML As String
        ' The names passed here must match the Name column of vwScriptLanguages. Other and any
        ' unlisted value fall back to the VB.NET definition.
        Select Case (m_iLanguage)
            Case ZalleviaScriptLanguage.VBDotNet
                strXML = GetLanguageXMLFile("VB.NET")
            Case ZalleviaScriptLanguage.HTML
                strXML = GetLanguageXMLFile("HTML")
            Case ZalleviaScriptLanguage.SQL
                strXML = GetLanguageXMLFile("SQL")
            Case ZalleviaScriptLanguage.CSharp
                strXML = GetLanguageXMLFile("CSharp")
            Case ZalleviaScriptLanguage.XML
                strXML = GetLanguageXMLFile("XML")
            Case Else
                strXML = GetLanguageXMLFile("VB.NET")
        End Select
        ' With no definition found the current language stays loaded, but auto case correction is
        ' switched on either way.
        If Not strXML Is Nothing Then
            Document.LoadLanguageFromXml(strXML, 0)
        End If
        Document.AutoCaseCorrectEnabled = True
    End Sub
    Public Overridable Sub LoadLanguageFromFile(ByVal LanguageFile As String)
        ' Setting Language to Other runs SetLanguage when an application is present, which loads
        ' the VB.NET definition first; the given file is then loaded over it, so the file's
        ' definition is the one that remains.
        Language = ZalleviaScriptLanguage.Other
        Document.LoadLanguageFromXml(LanguageFile, 0)
        Document.AutoCaseCorrectEnabled = True
    End Sub

#End Region

#Region "Intellisense Region"

    Private Function IsScriptTypeAvailableObject(ByVal sObject As String) As Boolean
        ' The match ignores case because the list upper-cases its keys.
        Return m_oScriptTypeAvailableObjects.Contains(sObject)
    End Function

    Private Function GetIdentifierType(ByVal sIdentifier As String) As String
        ' Script-level objects take precedence over declarations in the text. Otherwise the first
        ' declaration found is used, with short names such as Integer turned into System.Int32;
        ' when no token matches, Nothing passes through ConvertCommonTypes unchanged.
        If m_oScriptTypeAvailableObjects.Contains(sIdentifier) Then
            Return m_oScriptTypeAvailableObjects(sIdentifier).Type
        Else
            Return Me.ConvertCommonTypes(GetDeclaredObjectIdentiferType(sIdentifier))
        End If
    End Function

    ''' <summary>
    ''' Finds the type written after As in the first occurrence of sIdentifier in the document,
    ''' skipping token 0. For "Dim oRow As System.Data.DataRow" it reads oRow, a space, As, a space,
    ''' then System, dots, Data and DataRow, joining them into "System.Data.DataRow". Reading stops
    ''' at a third whitespace token, an operator, a comment start or , ; : ' punctuation. It returns
    ''' an empty string unless As was seen and whitespace followed the identifier, and Nothing when
    ''' the identifier never appears.
    ''' </summary>
    Private Function GetDeclaredObjectIdentiferType(ByVal sIdentifier As String) As String
        With Document
            Dim i As Int32 = 1
            Do While i < .Tokens.Count
                If Not .Tokens(i).IsWhitespace Then
                    Select Case .Tokens(i).Key
                        Case "IdentifierToken"
                            ' Comparison ignores case and surrounding spaces; only the first
                            ' matching identifier is examined, because both outcomes below return.
                            If (String.Compare(.GetTokenText(.Tokens(i)).Trim(), sIdentifier.Trim(), True) = 0) Then
                                Dim iCount As Integer = 0
                                Dim bFoundAsToken As Boolean = False
                                Dim sPunctuation As String
                                Dim sTypeName As String
                                i += 1
                                ' iCount counts whitespace tokens after the identifier; the loop
                                ' stops once a third one is read, which ends the type name at the
                                ' space that follows it.
                                Do While i < .Tokens.Count AndAlso iCount <= 2
                                    If .Tokens(i).IsWhitespace Then
                                        iCount += 1
                                    Else
                                        If (String.Compare(.GetTokenText(.Tokens(i)).Trim(), "AS", True) <> 0) Then
                                            Select Case .Tokens(i).Key
                                                Case "OperatorToken", "CommentStartToken"
                                                    GoTo ExitLoops ' break out of loop
                                                Case "PunctuationToken"
                                                    sPunctuation = .GetTokenText(.Tokens(i)).Trim
                                                    If (sPunctuation = "," OrElse sPunctuation = ";" OrElse sPunctuation = ":" OrElse sPunctuation = "'") Then
                                                        GoTo ExitLoops ' break out of loop
                                                    ElseIf sPunctuation = "." Then
                                                        ' A dot joins the segments of a qualified name;
                                                        ' punctuation other than the dot and the stop
                                                        ' characters is left out.
                                                        sTypeName = sTypeName & .GetTokenText(.Tokens(i))
                                                    End If
                                                Case Else
                                                    sTypeName = sTypeName & .GetTokenText(.Tokens(i))
                                            End Select
                                        Else
                                            bFoundAsToken = True
                                        End If
                                    End If
                                    i += 1
                                Loop
ExitLoops:
                                ' Both conditions are needed: for "x = 5" the operator stops
                                ' reading before any As, so an empty string comes back.
                                If bFoundAsToken AndAlso iCount >= 1 Then
                                    Return sTypeName
                                End If
                                Return ""
                            End If
                    End Select
                End If
                i += 1
            Loop
        End With
    End Function

    ''' <summary>
    ''' Rebuilds the dotted expression ending at the caret, or at oToken when one is given, by
    ''' reading tokens backwards and prepending identifiers, keywords, native types and dots. An
    ''' open parenthesis, operator or other punctuation ends the walk. A closing parenthesis skips
    ''' back over its balanced argument list, so "oTable.Rows(0).Item" gives "oTable.Rows.Item".
    ''' FirstTokenWasParen reports whether that closing parenthesis was the first token read.
    ''' </summary>
    Private Function GetItemFullName(Optional ByVal oToken As Token = Nothing, Optional ByVal iOffset As Integer = 0, Optional ByRef FirstTokenWasParen As Boolean = False) As String
        Dim iParenCount As Integer
        Dim iTokenCount As Integer
        Dim iCurrentOffset As Integer
        With Document
            Dim tokStream As TokenStream
            If oToken Is Nothing Then
                ' The start index comes from the offset one before the selection end, moved back
                ' further by iOffset.
                tokStream = .GetTokenStream(.Tokens.IndexOf(SelectedView.Selection.EndOffset - 1 - iOffset))
            Else
                ' Starting one past oToken makes it the first token read backwards, so a hovered
                ' identifier is part of the result.
                tokStream = .GetTokenStream(.Tokens.IndexOf(oToken.StartOffset) + 1)
            End If

            Dim tok As Token
            GetItemFullName = String.Empty
            iParenCount = 0
            iTokenCount = 0
            FirstTokenWasParen = False
            Do While tokStream.Position > 0
                tok = tokStream.ReadReverse
                iTokenCount += 1
                Select Case tok.Key
                    Case "IdentifierToken", "NativeTypeToken", "ReservedWordToken"
                        GetItemFullName = .GetTokenText(tok) & GetItemFullName
                    Case "PunctuationToken"
                        If tok.Length = 1 And .GetTokenText(tok) = "." Then
                            GetItemFullName = .GetTokenText(tok) & GetItemFullName
                            iParenCount += 1
                        Else
                            ' Setting Position to 0 is how each branch ends the walk, since the
                            ' loop runs only while Position is above 0.
                            tokStream.Position = 0
                        End If
                    Case "OpenParenthesisToken", "OperatorToken"
                        tokStream.Position = 0
                    Case "CloseParenthesisToken"
                        Dim iCloseParenCount As Integer = 1
                        ' Counts nested parentheses so "f(g(1))" is skipped as one group; the
                        ' argument text is discarded.
                        Do While tokStream.Position > 0 AndAlso iCloseParenCount > 0
                            tok = tokStream.ReadReverse
                            Select Case tok.Key
                                Case "CloseParenthesisToken"
                                    iCloseParenCount += 1
                                Case "OpenParenthesisToken"
                                    iCloseParenCount -= 1
                                Case Else
                            End Select
                        Loop
                        FirstTokenWasParen = iTokenCount = 1
                    Case Else
                        ' A whitespace or other token is kept and stops the walk; the final Trim
                        ' removes a leading space, so reading back from after "Dim oRow" gives
                        ' "oRow".
                        GetItemFullName = .GetTokenText(tok) & GetItemFullName
                        tokStream.Position = 0
                End Select
            Loop
        End With

        Return GetItemFullName.Trim()
    End Function
    ''' <summary>
    ''' Maps VB and C# primitive keywords, in any case, to their System type names so reflection can
    ''' find them: "Integer" and "int" both give "System.Int32". Unknown names come back untouched;
    ''' a Nothing argument makes Trim throw, and the catch returns it as Nothing.
    ''' </summary>
    Private Function ConvertCommonTypes(ByVal sShortTypeName As String) As String
        Try
            Select Case sShortTypeName.Trim().ToLower()
                Case "boolean"
                    Return "System.Boolean"
                Case "byte"
                    Return "System.Byte"
                Case "char"
                    Return "System.Char"
                Case "decimal"
                    Return "System.Decimal"
                Case "double"
                    Return "System.Double"
                Case "short"
                    Return "System.Int16"
                Case "int", "integer"
                    Return "System.Int32"
                Case "long"
                    Return "System.Int64"
                Case "object"
                    Return "System.Object"
                Case "sbyte"
                    Return "System.SByte"
                Case "float", "single"
                    Return "System.Single"
                Case "string"
                    Return "System.String"
                Case "ushort"
                    Return "System.UInt16"
                Case "uint"
                    Return "System.UInt32"
                Case "ulong"
                    Return "System.UInt64"
                Case Else
                    Return sShortTypeName
            End Select
        Catch

            Return sShortTypeName
        End Try
    End Function

#Region "Assemblies support"
    ''' <summary>
    ''' Adds assemblies named by the available objects' repository entries, then by the script
    ''' type's repository references, then by its assembly references; each loader skips names
    ''' already in m_oAssemblies.
    ''' </summary>
    Private Sub LoadScriptTypeReferences()
        LoadAvailableObjectAssemblies()
        LoadRepositoryReferenceAssemblies()
        LoadGACReferenceAssemblies()
    End Sub
    Private Sub LoadAvailableObjectAssemblies()
        Try
            Dim oScriptTypeAvailableObject As ScriptTypeAvailableObject
            For Each oScriptTypeAvailableObject In m_oScriptTypeAvailableObjects.Values
                ' Objects with an empty RepositoryObject need no extra assembly; a failure on one
                ' entry is published and ends the loop, skipping the remaining entries.
                If Not oScriptTypeAvailableObject.RepositoryObject Is Nothing AndAlso oScriptTypeAvailableObject.RepositoryObject.Length > 0 Then
                    LoadRepositoryObjectAssembly(oScriptTypeAvailableObject.RepositoryObject)
                End If
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub LoadRepositoryObjectAssembly(ByVal RepositoryObjectName As String)
        Try
            ' The repository returns a file name whose base name without extension becomes the
            ' assembly name, so "...\Scripting.Tools.xml" gives "Scripting.Tools"; it is loaded
            ' into the current AppDomain and keyed by that short name.
            Dim sFileName As String = ObjectRepository.RetrieveObjectByName(RepositoryObjectName)
            If Not sFileName Is Nothing AndAlso sFileName.Length > 0 Then
                Dim sAssemblyName As String = GetAssemblyNameFromFileName(sFileName)
                If Not sAssemblyName Is Nothing AndAlso sAssemblyName.Length > 0 AndAlso Not (m_oAssemblies.Contains(sAssemblyName)) Then
                    m_oAssemblies.Add(sAssemblyName, System.AppDomain.CurrentDomain.Load(sAssemblyName))
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
    Private Sub LoadRepositoryReferenceAssemblies()
        Try
            ' The stored procedure lists repository objects referenced by the script type; each
            ' row's ObjectName goes through the same load-and-skip path as the available objects.
            Dim sSQL As String = m_sDB & "..spGetScriptTypeRepositoryReferences " & "@ScriptTypeID=" & m_iScriptTypeID
            Dim oDT As DataTable = m_oDA.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BaseTables)
            Dim oDR As DataRow
            For Each oDR In oDT.Rows
                LoadRepositoryObjectAssembly(oDR("ObjectName").ToString)
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
    Private Sub LoadGACReferenceAssemblies()
        Try
            ' Each row names an assembly loaded with Assembly.LoadWithPartialName and keyed by the
            ' name exactly as stored, so a name already present under that key is not loaded
            ' again.
            Dim sSQL As String = m_sDB & "..spGetScriptTypeReferences " & "@ScriptTypeID=" & m_iScriptTypeID
            Dim oDT As DataTable = m_oDA.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BaseTables)
            Dim oDR As DataRow
            Dim sAssemblyName As String
            For Each oDR In oDT.Rows
                sAssemblyName = oDR("AssemblyName").ToString
                If Not m_oAssemblies.Contains(sAssemblyName) Then
                    m_oAssemblies.Add(sAssemblyName, System.Reflection.Assembly.LoadWithPartialName(sAssemblyName))
                End If
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
    Private Sub LoadStandardAssemblies()
        Dim sAssemblyName As String

        ' Only assemblies already loaded in this AppDomain are considered, so a core assembly not
        ' yet loaded is left out. The short name is the text before the first comma: for
        ' "System.Data, Version=..., Culture=..." InStr gives 12 and Substring(0, 11) is
        ' "System.Data".
        For Each ass As System.Reflection.Assembly In System.AppDomain.CurrentDomain.GetAssemblies()
            If InStr(ass.FullName, ",") Then
                sAssemblyName = ass.FullName.Substring(0, InStr(ass.FullName, ",") - 1).Trim()
            Else
                sAssemblyName = ass.FullName.Trim()
            End If
            Select Case sAssemblyName.ToLower()
                Case "mscorlib", "system.windows.forms", "system", "system.drawing", "system.data", "system.xml"
                    ' Keyed by the full display name, unlike the short names the other loaders
                    ' use.
                    m_oAssemblies.Add(ass.FullName, ass)
                Case Else
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reduces a path (\ or / separated) to its file name without its extension, the name of the
    ''' assembly it documents. Example: "C:\Repo\Foo.Bar.xml" gives "Foo.Bar". A blank input returns "".
    ''' </summary>
    Public Function GetAssemblyNameFromFileName(ByVal FileName As String) As String
        Dim iChar As Integer
        FileName = FileName.Trim
        If FileName.Length > 0 Then
            ' FileName is the XML file for the object in the repository
            For iChar = FileName.Length - 1 To 0 Step -1
                ' Scans from the end for the last \ or /, leaving iChar at the separator, or at -1
                ' when the loop finds none.
                If FileName.Substring(iChar, 1) = "\" OrElse FileName.Substring(iChar, 1) = "/" Then
                    Exit For
                End If
            Next
            If iChar > 0 Then
                FileName = FileName.Substring(iChar + 1)
            End If
            iChar = FileName.LastIndexOf(".")
            If iChar >= 0 Then
                FileName = FileName.Substring(0, iChar)
            End If
        End If
        Return FileName
    End Function
#End Region

    Private Sub LoadScriptTypeAvailableObjects()
        Try
            ' Cleared first so objects of a previous script type do not linger. Each row becomes
            ' an object with trimmed fields; a repeated name, in any case, makes Add throw, the
            ' exception is published and the rows after it are not loaded.
            m_oScriptTypeAvailableObjects.Clear()
            Dim sSQL As String = m_sDB & "..spGetScriptTypeAvailableObjects " & "@ScriptTypeID=" & m_iScriptTypeID
            Dim oDT As DataTable = m_oDA.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BaseTables)
            Dim oDR As DataRow
            For Each oDR In oDT.Rows
                m_oScriptTypeAvailableObjects.Add(New ScriptTypeAvailableObject(oDR("Name").ToString.Trim, oDR("ObjectType").ToString.Trim, oDR("Description").ToString.Trim, oDR("RepositoryObject").ToString.Trim))
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

#Region "Member List Region"
    Protected Overrides Sub OnTrigger(ByVal e As TriggerEventArgs)
        MyBase.OnTrigger(e)
        Dim sItemFullName As String

        Select Case Document.Language.Key
            ' Show the member list for an item as soon as a . (dot) is typed
            Case "VB.NET"
                Select Case e.Trigger.Key
                    Case "MemberListTrigger"
                        ' The list is cleared first so a failed lookup leaves nothing showing. A
                        ' primitive keyword such as "String" becomes "System.String" so its
                        ' members can be found; an empty path shows no list.
                        sItemFullName = GetItemFullName()
                        IntelliPrompt.MemberList.Clear()
                        If sItemFullName.Length > 0 Then
                            sItemFullName = ConvertCommonTypes(sItemFullName)
                        End If

                        If sItemFullName.Length > 0 Then
                            Me.DoMemberList(sItemFullName, False)
                        End If

                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Assemblies searched for namespace lists, keyed by name; filled by the ScriptTypeID setter
    ''' and cleared each time it runs with a positive ID.
    ''' </summary>
    Private m_oAssemblies As New Hashtable

    Private Function GetLoadedAssemblies() As Hashtable
        Return m_oAssemblies
    End Function

    ''' <summary>
    ''' Resolves sItemFullName in order: as a type name or an identifier's type; then, for a dotted
    ''' path, through the first segment's type and its members; finally, if the list is still empty,
    ''' as a namespace across m_oAssemblies. Example: with "Dim oRow As System.Data.DataRow",
    ''' "oRow.Table" fails as a type, oRow gives System.Data.DataRow, Table gives
    ''' System.Data.DataTable, and that type's members are listed. NamespacesOnly jumps to the
    ''' namespace step, so "" lists root namespaces. Exceptions are swallowed.
    ''' </summary>
    Private Sub DoMemberList(ByVal sItemFullName As String, ByVal NamespacesOnly As Boolean)
        Try
            Dim MemberList As IntelliPromptMemberList = IntelliPrompt.MemberList
            Dim assemblies As Hashtable = GetLoadedAssemblies()
            Dim bIsFromNamespace As Boolean

            MemberList.ImageList = SyntaxEditor.ReflectionImageList
            MemberList.Clear()

            If Not NamespacesOnly Then
                bIsFromNamespace = MatchTypeName(sItemFullName, MemberList)
                If Not bIsFromNamespace Then
                    Dim sType As String
                    bIsFromNamespace = False
                    If InStr(sItemFullName, ".") Then
                        bIsFromNamespace = True
                        ' Only the first segment is looked up as a variable or script object; the
                        ' rest of the path is walked through members by MatchSubItemTypeName.
                        sType = GetIdentifierType(sItemFullName.Substring(0, sItemFullName.IndexOf(".")))
                    Else
                        sType = GetIdentifierType(sItemFullName)
                    End If
                    If Not sType Is Nothing AndAlso sType.Length > 0 Then
                        If Not bIsFromNamespace Then
                            MatchTypeName(sType, MemberList)
                        Else
                            MatchSubItemTypeName(sType, sItemFullName, MemberList)
                        End If
                    End If
                End If
            End If

            ' The namespace lookup runs only when nothing else matched, so a resolved type always
            ' wins over a namespace of the same text.
            If MemberList.Count = 0 Then
                Me.HandleNamespaceMemberList(sItemFullName, assemblies, MemberList)
            End If
            If MemberList.Count > 0 Then
                MemberList.Show()
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Lists every script-level object, for the F2 key, with icon and description taken from its
    ''' type when reflection finds it, and as a plain class otherwise. The object's own description
    ''' follows after a blank line, and each item's Tag holds the type name.
    ''' </summary>
    Private Sub ShowAvailableObjectsMemberList()
        Dim MemberList As IntelliPromptMemberList = IntelliPrompt.MemberList
        Dim iImageIndex As Integer
        Dim sDescription As String
        Dim tpType As Type
        MemberList.ImageList = SyntaxEditor.ReflectionImageList
        MemberList.Clear()

        For Each obj As ScriptTypeAvailableObject In m_oScriptTypeAvailableObjects.Values
            tpType = GetTypeByName(obj.Type)
            If Not (tpType Is Nothing) Then
                If tpType.IsInterface Then
                    iImageIndex = 34 ' interface
                ElseIf tpType.IsEnum Then
                    iImageIndex = 38 ' enumeration
                Else
                    iImageIndex = 26 ' class
                End If
                sDescription = Me.GetTypeDescriptionString(tpType)
            Else
                sDescription = String.Format(Me.GetKeywordXMLMarkup() & "class" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", obj.Type)
                iImageIndex = 26 ' class
            End If
            If obj.Description.Length > 0 Then
                sDescription += "<br/><br/>" & obj.Description
            End If
            Dim oMemberListItem As New IntelliPromptMemberListItem(obj.Name, iImageIndex, sDescription)
            oMemberListItem.Tag = obj.Type
            MemberList.Add(oMemberListItem)
        Next
        MemberList.Show()
    End Sub

    'Locates the type in the currently loaded assemblies using reflection
    Private Function GetTypeByName(ByVal TypeName As String) As Type
        Try
            ' Searches every assembly loaded in the AppDomain, not only m_oAssemblies, ignoring
            ' case and stopping at the first assembly that has the type, so the name must be
            ' namespace-qualified. An empty name, a type found nowhere and a Nothing name, whose
            ' Length throws, all end with Nothing.
            If TypeName.Length > 0 Then
                Dim tpType As Type
                For Each ass As [Assembly] In System.AppDomain.CurrentDomain.GetAssemblies()
                    tpType = ass.GetType(TypeName, False, True)
                    If Not tpType Is Nothing Then
                        Return tpType
                    End If
                Next
            Else
                Return Nothing
            End If
        Catch
        End Try
    End Function

    'Populates the assembly namespaces list
    Private Sub HandleNamespaceMemberList(ByVal sItemFullName As String, ByVal assemblies As Hashtable, ByVal memberList As IntelliPromptMemberList)
        Try
            Dim namespaceString As New System.Collections.Specialized.StringCollection
            ' The path typed so far is the namespace whose children are listed; an empty string
            ' gives the root namespaces.
            namespaceString.Add(sItemFullName)

            ' One flags entry per assembly, matching the array from GetAssemblyArray; all entries
            ' are the same, so the two need not line up in order. With no assemblies both arrays
            ' are empty.
            Dim namespaceAndTypeFlags(assemblies.Count - 1) As IntelliPromptNamespaceAndTypeFlags
            Dim i As Integer
            For i = 0 To namespaceAndTypeFlags.Length - 1
                namespaceAndTypeFlags(i) = IntelliPromptNamespaceAndTypeFlags.VisibleMask Or IntelliPromptNamespaceAndTypeFlags.ShowTypesAsImmediateChildren
            Next

            memberList.AddReflectionForAssemblyNamespacesAndTypes(Me.GetAssemblyArray(assemblies), namespaceAndTypeFlags, namespaceString, Nothing, True)

            ' Descriptions are filled afterwards: namespace items from their Tag text, type items
            ' from the Type stored in their Tag.
            For Each item As IntelliPromptMemberListItem In memberList
                If item.ImageIndex = 22 Then ' Is namespace
                    item.Description = String.Format(Me.GetKeywordXMLMarkup() & "namespace" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", item.Tag.ToString)
                ElseIf TypeOf item.Tag Is Type Then
                    item.Description = Me.GetTypeDescriptionString(CType(item.Tag, Type))
                End If
            Next
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Copies the table's values in enumeration order into an array sized by Count.
    ''' </summary>
    Private Function GetAssemblyArray(ByVal assemblies As Hashtable) As [Assembly]()
        Dim ass As Assembly
        Dim index As Integer = 0
        Dim assArray(assemblies.Count - 1) As [Assembly]
        For Each ass In assemblies.Values
            assArray(index) = ass
            index += 1
        Next
        Return assArray
    End Function

    ''' <summary>
    ''' Enum is tested before IsValueType because enums are value types too; in the other order
    ''' every enum would read as a struct. Delegates are found by subclassing System.Delegate, and
    ''' everything else is labelled a class.
    ''' </summary>
    Private Function GetTypeDescriptionString(ByVal type As Type) As String
        If type.IsEnum Then
            Return String.Format(Me.GetKeywordXMLMarkup() & "enum" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", type.FullName)
        ElseIf type.IsInterface Then
            Return String.Format(Me.GetKeywordXMLMarkup() & "interface" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", type.FullName)
        ElseIf type.IsValueType Then
            Return String.Format(Me.GetKeywordXMLMarkup() & "struct" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", type.FullName)
        ElseIf type.IsSubclassOf(System.Type.GetType("System.Delegate")) Then
            Return String.Format(Me.GetKeywordXMLMarkup() & "delegate" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", type.FullName)
        Else
            Return String.Format(Me.GetKeywordXMLMarkup() & "class" & Me.GetKeywordXMLMarkup(False) & " <b>{0}</b>", type.FullName)
        End If
    End Function

    Protected Overrides Sub OnKeyTyped(ByVal e As KeyTypedEventArgs)
        ' A space typed after the keyword As, in any case, offers namespaces and types: the
        ' backward walk from the space yields "As", because the whitespace before it ends the
        ' path. F2 lists the script-level objects. The base handler runs afterwards in both cases.
        If CStr(e.KeyChar) = " " Then
            Dim sItem As String = GetItemFullName().Trim().ToUpper()

            If sItem = "AS" Then
                Me.DoMemberList("", True)
            End If
        ElseIf e.KeyData = Keys.F2 Then
            Me.ShowAvailableObjectsMemberList()
        End If
        MyBase.OnKeyTyped(e)
    End Sub

    Private Function GetTypeMemberFlags() As IntelliPromptTypeMemberFlags
        ' Flags for listing a type's own methods, fields, properties and enum values, with
        ' inherited, special-name and non-browsable members hidden.
        Return IntelliPromptTypeMemberFlags.VisibleMask Or IntelliPromptTypeMemberFlags.HideSpecialMembers _
                    Or IntelliPromptTypeMemberFlags.HideNonBrowsable Or IntelliPromptTypeMemberFlags.HideInheritedMembers _
                    Or IntelliPromptTypeMemberFlags.ShowMethods Or IntelliPromptTypeMemberFlags.ShowFields _
                    Or IntelliPromptTypeMemberFlags.ShowProperties Or IntelliPromptTypeMemberFlags.ShowEnumMembers
    End Function

    Private Function MatchTypeName(ByVal sItemFullName As String, ByVal MemberList As IntelliPromptMemberList) As Boolean
        Dim tpType As Type
        ' Tries the text as a type name, then as a script object or declared variable whose type
        ' is looked up. On success the list gets the type's members and m_sCurrentType keeps the
        ' text, which description requests resolve the same way later.
        tpType = GetTypeByName(sItemFullName)
        If tpType Is Nothing Then
            tpType = GetTypeByName(GetIdentifierType(sItemFullName))
        End If
        If Not tpType Is Nothing Then
            MemberList.AddReflectionForTypeMembers(tpType, GetTypeMemberFlags())
            m_sCurrentType = sItemFullName
            Return True
        Else
            Return False
        End If
    End Function

    Private Function GetTypeBindingFlags() As BindingFlags
        ' Case-insensitive search over public instance and static members, with FlattenHierarchy
        ' adding public static members of base types; used both for walking paths and for
        ' description lookups.
        Return BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.FlattenHierarchy
    End Function

    ''' <summary>
    ''' Resolves a dotted path to a type name one member at a time. The first segment of
    ''' sSubItemString is dropped because sItemFullName already holds its type. Example: for
    ''' "System.Data.DataRow" and "oRow.Table.Columns", Table gives "System.Data.DataTable". The
    ''' recursion with "Table.Columns" then gives "System.Data.DataColumnCollection". A method gives
    ''' its return type, a field its type. Names match ignoring case, the first matching member wins,
    ''' and a segment matching no member yields Nothing.
    ''' </summary>
    Private Function GetSubItemTypeName(ByVal sItemFullName As String, ByVal sSubItemString As String) As String
        If sSubItemString.IndexOf(".") >= 0 Then
            sSubItemString = sSubItemString.Substring(sSubItemString.IndexOf(".") + 1)
            Dim bLast As Boolean
            Dim sMember As String
            If sSubItemString.IndexOf(".") >= 0 Then
                bLast = False
                sMember = sSubItemString.Substring(0, sSubItemString.IndexOf("."))
            Else
                bLast = True
                sMember = sSubItemString
            End If
            Dim tpType As Type = GetTypeByName(sItemFullName)
            If Not tpType Is Nothing Then
                Dim members As MemberInfo() = tpType.FindMembers(MemberTypes.All, Me.GetTypeBindingFlags(), Nothing, Nothing)

                For Each member As MemberInfo In members
                    If String.Compare(member.Name, sMember, True) = 0 Then
                        Dim sType As String
                        ' Events, nested types and other member kinds leave sType Nothing, so the
                        ' walk ends with Nothing.
                        Select Case member.MemberType
                            Case MemberTypes.Property
                                sType = CType(member, PropertyInfo).PropertyType.FullName
                            Case MemberTypes.Method
                                sType = CType(member, MethodInfo).ReturnType.FullName
                            Case MemberTypes.Field
                                sType = CType(member, FieldInfo).FieldType.FullName
                        End Select

                        If bLast Then
                            Return sType
                        Else
                            Return GetSubItemTypeName(sType, sSubItemString)
                        End If
                    End If
                Next
            End If
        Else
            Return sSubItemString
        End If
    End Function

    Private Function MatchSubItemTypeName(ByVal sItemFullName As String, ByVal sSubItemString As String, ByVal MemberList As IntelliPromptMemberList) As Boolean
        ' True whenever a type name is resolved, even if MatchTypeName then cannot find that type;
        ' otherwise the function falls through and returns False.
        Dim sSubItemType As String = Me.GetSubItemTypeName(sItemFullName, sSubItemString)
        If Not sSubItemType Is Nothing AndAlso sSubItemType.Length > 0 Then
            MatchTypeName(sSubItemType, MemberList)
            Return True
        End If
    End Function
#End Region
#End Region

#Region "OVERRIDES"
    '// This event fires while a language is being loaded
    '// Here we assign a semantic parser to the language when it's loading

    Protected Overrides Sub OnDocumentSyntaxLanguageLoading(ByVal e As SyntaxLanguageEventArgs)
        ' Languages with keys not listed get no parser here, so the description helpers below
        ' return Nothing for their members.
        Select Case e.Language.Key
            Case "C#"
                e.Language.SemanticParser = New SemanticCSharpParser

            Case "CSS"
                e.Language.SemanticParser = New SemanticCssParser

            Case "HTML"
                e.Language.SemanticParser = New SemanticHtmlParser

            Case "SQL"
                e.Language.SemanticParser = New SemanticSqlParser

            Case "VB.NET"
                e.Language.SemanticParser = New SemanticVBDotNetParser
                ' Add auto-replace entry
                e.Language.AutoReplace.Add(New AutoReplaceEntry("fro", "For"))


        End Select
    End Sub

    '// This event fires when a the document's language changes.
    '// Here we make sure the language has a semantic parser at this point,
    '// and if it does we'll add auto-replace keys from the loaded language.
    '// This code is usually called after the semantic parser is loaded
    Protected Overrides Sub OnDocumentSyntaxLanguageLoaded(ByVal e As SyntaxLanguageEventArgs)
        If Not e.Language.SemanticParser Is Nothing Then
            Try
                ' Only parsers of type ZalleviaSemanticDefaultParser add keys; for others the cast
                ' throws and is ignored.
                CType(e.Language.SemanticParser, ZalleviaSemanticDefaultParser).AddAutoReplaceKeys(e.Language)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Wraps keywords in member list descriptions: call once with the default for the opening blue
    ''' span and once with False for the closing tag.
    ''' </summary>
    Public Function GetKeywordXMLMarkup(Optional ByVal Start As Boolean = True) As String
        If Start Then
            Return "<span style=""color: Blue;"">"
        Else
            Return "</span>"
        End If
    End Function
    Protected Overrides Sub OnIntelliPromptMemberListItemDescriptionRequested(ByVal e As EventArgs)
        Dim sItem As String
        Try
            ' Script-level objects are checked first by name, ignoring case; otherwise the item is
            ' looked up among the members of m_sCurrentType, the text last matched by
            ' MatchTypeName, with names compared by exact case.
            sItem = IntelliPrompt.MemberList.SelectedItem.Text


            If m_oScriptTypeAvailableObjects.Contains(sItem) Then
                Dim oScriptTypeAvailableObject As ScriptTypeAvailableObject = m_oScriptTypeAvailableObjects(sItem)
                ' IIf returns Object, so ToString turns the chosen break or empty string into
                ' text; the break is added only when the object has a description.
                IntelliPrompt.MemberList.SelectedItem.Description = GetKeywordXMLMarkup() & "class" & GetKeywordXMLMarkup(False) & " " & oScriptTypeAvailableObject.Type & IIf(oScriptTypeAvailableObject.Description.Trim.Length > 0, "<br/><br/>", "").ToString & oScriptTypeAvailableObject.Description
            Else
                Dim tpType As Type = GetTypeByName(m_sCurrentType)
                If tpType Is Nothing Then
                    tpType = GetTypeByName(GetIdentifierType(m_sCurrentType))
                End If
                If Not tpType Is Nothing Then
                    Dim subItemTypeString As String = ""
                    Dim members As MemberInfo() = tpType.FindMembers(MemberTypes.All, Me.GetTypeBindingFlags(), Nothing, Nothing)
                    ' The first member with the name wins, so for overloaded methods only the
                    ' first one found is described; events and other member kinds end the search
                    ' with no description.
                    For Each member As MemberInfo In members
                        If member.Name = sItem Then
                            If TypeOf member Is MethodInfo Then
                                IntelliPrompt.MemberList.SelectedItem.Description = GetMethodIntellipromptDescription(CType(member, MethodInfo), tpType, sItem)
                            ElseIf TypeOf member Is PropertyInfo Then
                                IntelliPrompt.MemberList.SelectedItem.Description = GetPropertyIntellipromptDescription(CType(member, PropertyInfo), tpType, sItem)
                            ElseIf (member.MemberType = MemberTypes.Field) Then
                                IntelliPrompt.MemberList.SelectedItem.Description = GetFieldIntellipromptDescription(CType(member, FieldInfo), tpType, sItem)
                            End If

                            Exit Sub
                        End If
                    Next
                End If
            End If
        Catch
        End Try
    End Sub
    Private Function GetMethodIntellipromptDescription(ByVal methodInfo As MethodInfo, ByVal Type As Type, ByVal sItem As String) As String
        Try
            ' Delegates to the document's semantic parser; the result is Nothing when there is no
            ' parser, and also when the parser is not a ZalleviaSemanticDefaultParser, because the
            ' cast throws.
            If Not Document.Language.SemanticParser Is Nothing Then
                With (CType(Document.Language.SemanticParser, ZalleviaSemanticDefaultParser))
                    GetMethodIntellipromptDescription = .GetMethodIntellipromptDescription(methodInfo, Type, sItem)
                End With
            End If

        Catch ex As Exception
            GetMethodIntellipromptDescription = Nothing
        End Try
    End Function

    Private Function GetPropertyIntellipromptDescription(ByVal propInfo As PropertyInfo, ByVal Type As Type, ByVal sItem As String) As String
        Try
            ' Same delegation and same Nothing results as for methods.
            If Not Document.Language.SemanticParser Is Nothing Then
                With (CType(Document.Language.SemanticParser, ZalleviaSemanticDefaultParser))

                    GetPropertyIntellipromptDescription = .GetPropertyIntellipromptDescription(propInfo, Type, sItem)

                End With
            End If

        Catch ex As Exception
            GetPropertyIntellipromptDescription = Nothing
        End Try
    End Function
    Private Function GetFieldIntellipromptDescription(ByVal fieldInfo As FieldInfo, ByVal Type As Type, ByVal sItem As String) As String
        Try

            With fieldInfo
                ' Fields get only the bold member name; the field's type is not shown.
                GetFieldIntellipromptDescription = "<b>" & sItem & "</b>"

            End With

        Catch ex As Exception
            GetFieldIntellipromptDescription = Nothing
        End Try
    End Function

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' The event carries the previous text and the new one; m_sOldValue is updated only
        ' afterwards so handlers receive the old value.
        MyBase.OnTextChanged(e)
        RaiseEvent ValueChanged(Me, m_sOldValue, Me.Text)
        m_sOldValue = Me.Text


    End Sub
    Protected Overrides Sub OnAutoReplacePerformed(ByVal e As AutoReplaceEventArgs)
        MyBase.OnAutoReplacePerformed(e)
    End Sub

    Protected Overrides Sub OnSmartIndent(ByVal e As SmartIndentEventArgs)
        MyBase.OnSmartIndent(e)
        Select Case Document.Language.Key
            ' Auto-indent after if and then keywords in VB.NET.
            Case "VB.NET"
                ' get the text stream
                Dim stream As TextStream = Document.GetTextStream(SelectedView.Selection.FirstOffset)
                ' loop from the end
                Dim bFound As Boolean = False
                Do While stream.Position > 0
                    ' go to the previous significant token (also skipping non-significant tokens)
                    stream.GoToPreviousToken()
                    Select Case stream.CurrentToken.Key
                        Case "WhitespaceToken"
                            ' skip whitespace
                        Case "ReservedWordToken"
                            ' if a reserved word >> make sure it's Then
                            If String.Compare(Document.GetTokenText(stream.CurrentToken), "Then", True) = 0 Then
                                ' Only a line ending with Then adds a level, as in "If x > 0
                                ' Then"; any other reserved word or token before the break stops
                                ' the search and leaves the base indent.
                                e.IndentAmount += 1
                            End If
                            bFound = True
                        Case Else
                            bFound = True
                    End Select
                    ' if we found a non-whitespace token stop looking
                    If bFound Then
                        Exit Do
                    End If
                Loop
            Case "C#", "Java", "JScript", "PHP"
                ' get the text stream
                Dim stream As TextStream = Document.GetTextStream(SelectedView.Selection.FirstOffset)
                ' loop from the end
                Dim bFound As Boolean = False
                Do While stream.Position > 0
                    ' go to the previous significant token (also skipping non-significant tokens)
                    stream.GoToPreviousToken()
                    ' if there is text already skip out
                    Select Case stream.CurrentToken.Key
                        Case "WhitespaceToken"
                            ' skip whitespace
                        Case "OpenCurlyBraceToken"
                            ' A line ending with an opening curly brace adds one level; any other
                            ' last token leaves the base indent.
                            e.IndentAmount += 1
                            bFound = True
                        Case Else
                            bFound = True
                    End Select
                    If bFound Then
                        ' Leaves the handler directly; nothing follows the Select.
                        Exit Sub
                    End If
                Loop
        End Select

    End Sub
    Protected Overrides Sub OnTokenMouseHover(ByVal e As TokenMouseEventArgs)
        MyBase.OnTokenMouseHover(e)

        ' Show a tooltip containing class info for the current cursor location

        Dim oLanguage As SyntaxLanguage = e.Token.Language

        ' Tooltips are produced only for tokens of the C# and VB.NET languages; other tokens keep
        ' whatever the base handler set.
        If oLanguage.Key = "C#" OrElse oLanguage.Key = "VB.NET" Then
            Dim sItemFullName As String
            Select Case e.Token.Key
                Case "CommentURLToken", "MultiLineCommentURLToken", "XMLCommentURLToken"
                    ' URL tokens in comments show their text plus a hint line about following the
                    ' link.
                    e.ToolTipText = Document.GetTokenText(e.Token) & "<br/><b>CTRL + click to follow link</b>"
                Case "IdentifierToken"
                    Dim bFromNamespace As Boolean = False
                    Dim sType As String
                    ' The path runs from the hovered identifier back to its start, so hovering
                    ' Table in "oRow.Table" gives "oRow.Table", while hovering oRow gives just
                    ' "oRow". For a dotted path the first segment's type is walked through the
                    ' members to the hovered member's type, such as System.Data.DataTable; if no
                    ' type resolves, the path itself is shown.
                    sItemFullName = GetItemFullName(e.Token)
                    If InStr(sItemFullName, ".") Then
                        bFromNamespace = True
                        sType = GetIdentifierType(sItemFullName.Substring(0, sItemFullName.IndexOf(".")))
                    Else
                        sType = GetIdentifierType(sItemFullName)
                    End If
                    If Not sType Is Nothing AndAlso sType.Length > 0 AndAlso bFromNamespace Then
                        sType = Me.GetSubItemTypeName(sType, sItemFullName)
                    End If
                    If Not sType Is Nothing AndAlso sType.Length > 0 Then
                        e.ToolTipText = sType
                    ElseIf Not sItemFullName Is Nothing AndAlso sItemFullName.Length > 0 Then
                        e.ToolTipText = sItemFullName
                    End If
            End Select
        End If
    End Sub

#End Region

End Class
