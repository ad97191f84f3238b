' Stands in for ActiproSoftware.SyntaxEditor's IntelliPrompt member list: a plain list that pops up under the caret
' in the editor's form, filled by hand or by reflection over types and assemblies.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace ActiproSoftware.SyntaxEditor

    <Flags()> Public Enum IntelliPromptTypeMemberFlags
        None = 0
        ''' <summary>Public members.</summary>
        VisibleMask = 1
        HideSpecialMembers = 2
        HideNonBrowsable = 4
        HideInheritedMembers = 8
        ShowMethods = 16
        ShowFields = 32
        ShowProperties = 64
        ShowEnumMembers = 128
    End Enum

    <Flags()> Public Enum IntelliPromptNamespaceAndTypeFlags
        None = 0
        ''' <summary>The assembly's namespaces (and public types) are listed.</summary>
        VisibleMask = 1
        ShowTypesAsImmediateChildren = 2
    End Enum

    ''' <summary>
    ''' Only a member list is offered here, whereas the Actipro IntelliPrompt class also provides
    ''' other pop-ups such as parameter info and quick info.
    ''' </summary>
    Public Class IntelliPrompt
        Friend Sub New(ByVal editor As SyntaxEditor)
            MemberList = New IntelliPromptMemberList(editor)
        End Sub

        Public ReadOnly Property MemberList As IntelliPromptMemberList
    End Class

    Public Class IntelliPromptMemberListItem
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, Optional ByVal description As String = Nothing)
            Me.Text = text
            Me.ImageIndex = imageIndex
            Me.Description = description
        End Sub

        Public Property Text As String
        Public Property ImageIndex As Integer
        ''' <summary>Shown beside the list when the item is selected (markup as plain text).</summary>
        Public Property Description As String
        Public Property Tag As Object
    End Class

    ''' <summary>
    ''' Show pops the items up, sorted, under the caret; the word being typed picks the nearest item. Up/Down/Page
    ''' keys move, Enter, Tab or a double click put the item's text in place of the word, Escape, a click in the
    ''' editor or a typed character that ends a word close the list.
    ''' </summary>
    Public Class IntelliPromptMemberList
        Inherits Collection(Of IntelliPromptMemberListItem)

        Private ReadOnly m_Editor As SyntaxEditor
        Private WithEvents m_List As ListBox
        Private ReadOnly m_Tip As New ToolTip
        Private m_Start As Integer

        Friend Sub New(ByVal editor As SyntaxEditor)
            m_Editor = editor
        End Sub

        Public Property ImageList As ImageList

        Public ReadOnly Property SelectedItem As IntelliPromptMemberListItem
            Get
                Return If(Visible AndAlso m_List.SelectedIndex >= 0, Me(m_List.SelectedIndex), Nothing)
            End Get
        End Property

        Friend ReadOnly Property Visible As Boolean
            Get
                Return m_List IsNot Nothing AndAlso m_List.Visible
            End Get
        End Property

        Protected Overrides Sub ClearItems()
            Hide()
            MyBase.ClearItems()
        End Sub

        Public Sub Show()
            Dim host As Control = m_Editor.FindForm()
            If Count = 0 OrElse host Is Nothing Then Return
            CType(Items, List(Of IntelliPromptMemberListItem)).Sort(Function(a, b) String.Compare(a.Text, b.Text, StringComparison.OrdinalIgnoreCase))
            If m_List Is Nothing Then
                m_List = New ListBox With {.DrawMode = DrawMode.OwnerDrawFixed, .ItemHeight = 18, .Width = 240, .TabStop = False, .IntegralHeight = False}
            End If
            m_List.Parent = host
            m_List.Font = m_Editor.Font
            m_List.Items.Clear()
            m_List.Items.AddRange(Me.Select(Function(i) i.Text).ToArray())
            Dim text As String = m_Editor.Text
            m_Start = m_Editor.SelectionStart
            Do While m_Start > 0 AndAlso m_Editor.Document.Language.IsWordChar(text(m_Start - 1))
                m_Start -= 1
            Loop
            ' Under the caret line, or above it where the form has no room below.
            Dim caret As Point = m_Editor.GetPositionFromCharIndex(Math.Min(m_Start, Math.Max(text.Length - 1, 0)))
            Dim below As Point = host.PointToClient(m_Editor.PointToScreen(New Point(caret.X, caret.Y + m_Editor.Font.Height + 2)))
            m_List.Height = Math.Min(Count, 10) * m_List.ItemHeight + 4
            If below.Y + m_List.Height > host.ClientSize.Height Then below.Y -= m_List.Height + m_Editor.Font.Height + 4
            m_List.Location = New Point(Math.Max(0, Math.Min(below.X, host.ClientSize.Width - m_List.Width)), Math.Max(0, below.Y))
            m_List.Visible = True
            m_List.BringToFront()
            m_List.SelectedIndex = 0
            Follow()
        End Sub

        Friend Sub Hide()
            If Not Visible Then Return
            m_List.Visible = False
            m_Tip.Hide(m_List)
        End Sub

        ''' <summary>After a change of the text: closes when the caret left the word, else selects the first item the
        ''' word begins.</summary>
        Friend Sub Follow()
            If Not Visible Then Return
            Dim caret As Integer = m_Editor.SelectionStart
            If caret < m_Start Then
                Hide()
                Return
            End If
            Dim word As String = m_Editor.Text.Substring(m_Start, caret - m_Start)
            For i As Integer = 0 To Count - 1
                If Me(i).Text.StartsWith(word, StringComparison.OrdinalIgnoreCase) Then
                    m_List.SelectedIndex = i
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>A key pressed in the editor while the list shows; True when the list used it.</summary>
        Friend Function HandleKey(ByVal key As Keys) As Boolean
            If Not Visible Then Return False
            Select Case key
                Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown
                    Dim stepSize As Integer = If(key = Keys.Up OrElse key = Keys.Down, 1, 9)
                    Dim index As Integer = m_List.SelectedIndex + If(key = Keys.Up OrElse key = Keys.PageUp, -stepSize, stepSize)
                    m_List.SelectedIndex = Math.Max(0, Math.Min(Count - 1, index))
                Case Keys.Enter, Keys.Tab
                    Commit()
                Case Keys.Escape
                    Hide()
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Private Sub Commit()
            Dim item As IntelliPromptMemberListItem = SelectedItem
            Hide()
            If item Is Nothing Then Return
            m_Editor.Select(m_Start, Math.Max(0, m_Editor.SelectionStart - m_Start))
            m_Editor.SelectedView.InsertText(item.Text)
            m_Editor.Focus()
        End Sub

        Private Sub List_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_List.SelectedIndexChanged
            Dim item As IntelliPromptMemberListItem = SelectedItem
            If item Is Nothing Then Return
            If String.IsNullOrEmpty(item.Description) Then m_Editor.RaiseDescriptionRequested()
            If String.IsNullOrEmpty(item.Description) Then
                m_Tip.Hide(m_List)
            Else
                m_Tip.Show(SyntaxEditor.PlainText(item.Description), m_List, m_List.Width + 2, (m_List.SelectedIndex - m_List.TopIndex) * m_List.ItemHeight)
            End If
        End Sub

        Private Sub List_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles m_List.DrawItem
            If e.Index < 0 OrElse e.Index >= Count Then Return
            e.DrawBackground()
            Dim item As IntelliPromptMemberListItem = Me(e.Index)
            If ImageList IsNot Nothing AndAlso item.ImageIndex >= 0 AndAlso item.ImageIndex < ImageList.Images.Count Then
                e.Graphics.DrawImage(ImageList.Images(item.ImageIndex), e.Bounds.X + 1, e.Bounds.Y + 1)
            End If
            TextRenderer.DrawText(e.Graphics, item.Text, e.Font, New Point(e.Bounds.X + 19, e.Bounds.Y + 2), e.ForeColor)
        End Sub

        Private Sub List_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_List.Click
            m_Editor.Focus()
        End Sub

        Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_List.DoubleClick
            Commit()
        End Sub

        Private Sub AddOnce(ByVal text As String, ByVal imageIndex As Integer, ByVal tag As Object)
            If Not Me.Any(Function(i) i.Text = text AndAlso i.ImageIndex = imageIndex) Then Add(New IntelliPromptMemberListItem(text, imageIndex) With {.Tag = tag})
        End Sub

        ''' <summary>Adds the public members of a type that the flags ask for, each name once.</summary>
        Public Sub AddReflectionForTypeMembers(ByVal type As Type, ByVal flags As IntelliPromptTypeMemberFlags)
            If (flags And IntelliPromptTypeMemberFlags.VisibleMask) = 0 Then Return
            Dim binding As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static
            If (flags And IntelliPromptTypeMemberFlags.HideInheritedMembers) <> 0 Then binding = binding Or BindingFlags.DeclaredOnly
            For Each member As MemberInfo In type.GetMembers(binding)
                Dim show As IntelliPromptTypeMemberFlags, image As Integer, special As Boolean
                Select Case member.MemberType
                    Case MemberTypes.Method
                        show = IntelliPromptTypeMemberFlags.ShowMethods : image = 0 : special = CType(member, MethodInfo).IsSpecialName
                    Case MemberTypes.Property
                        show = IntelliPromptTypeMemberFlags.ShowProperties : image = 4 : special = CType(member, PropertyInfo).IsSpecialName
                    Case MemberTypes.Field
                        special = CType(member, FieldInfo).IsSpecialName
                        If type.IsEnum Then show = IntelliPromptTypeMemberFlags.ShowEnumMembers : image = 16 Else show = IntelliPromptTypeMemberFlags.ShowFields : image = 8
                    Case Else
                        Continue For
                End Select
                If (flags And show) = 0 OrElse (special AndAlso (flags And IntelliPromptTypeMemberFlags.HideSpecialMembers) <> 0) Then Continue For
                Dim browsable As EditorBrowsableAttribute = CType(Attribute.GetCustomAttribute(member, GetType(EditorBrowsableAttribute)), EditorBrowsableAttribute)
                If browsable IsNot Nothing AndAlso browsable.State = EditorBrowsableState.Never AndAlso (flags And IntelliPromptTypeMemberFlags.HideNonBrowsable) <> 0 Then Continue For
                AddOnce(member.Name, image, member)
            Next
        End Sub

        ''' <summary>
        ''' Adds what lies directly inside each of the namespaces ("" for the top): child namespaces (image 22, Tag
        ''' the full name) and, where the assembly's flags ask, types (Tag the Type); namePrefix, when given, keeps only
        ''' names that start with it, publicOnly leaves out types that are not public.
        ''' </summary>
        Public Sub AddReflectionForAssemblyNamespacesAndTypes(ByVal assemblies As [Assembly](), ByVal flags As IntelliPromptNamespaceAndTypeFlags(), ByVal namespaces As Specialized.StringCollection, ByVal namePrefix As String, ByVal publicOnly As Boolean)
            For a As Integer = 0 To assemblies.Length - 1
                If assemblies(a) Is Nothing OrElse (flags(a) And IntelliPromptNamespaceAndTypeFlags.VisibleMask) = 0 Then Continue For
                Dim types As Type()
                Try
                    types = assemblies(a).GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types
                End Try
                For Each t As Type In types
                    If t Is Nothing OrElse t.IsNested OrElse (publicOnly AndAlso Not t.IsPublic) Then Continue For
                    Dim ns As String = If(t.Namespace, "")
                    For Each parent As String In namespaces
                        Dim rest As String
                        If parent = "" Then
                            rest = ns
                        ElseIf ns = parent OrElse ns.StartsWith(parent & ".") Then
                            rest = ns.Substring(parent.Length).TrimStart("."c)
                        Else
                            Continue For
                        End If
                        Dim name As String
                        If rest <> "" Then
                            name = rest.Split("."c)(0)
                            If Not String.IsNullOrEmpty(namePrefix) AndAlso Not name.StartsWith(namePrefix) Then Continue For
                            AddOnce(name, 22, If(parent = "", name, parent & "." & name))
                        ElseIf (flags(a) And IntelliPromptNamespaceAndTypeFlags.ShowTypesAsImmediateChildren) <> 0 Then
                            name = t.Name.Split("`"c)(0)
                            If Not String.IsNullOrEmpty(namePrefix) AndAlso Not name.StartsWith(namePrefix) Then Continue For
                            AddOnce(name, TypeImage(t), t)
                        End If
                    Next
                Next
            Next
        End Sub

        Private Shared Function TypeImage(ByVal t As Type) As Integer
            If t.IsInterface Then Return 34
            If t.IsEnum Then Return 38
            If t.IsSubclassOf(GetType([Delegate])) Then Return 30
            If t.IsValueType Then Return 42
            Return 26
        End Function
    End Class
End Namespace
