' Stand-in for Infragistics.Win.UltraWinToolbars (Infragistics NetAdvantage): a toolbars manager that shows its
' toolbars as a ToolStrip in its DockWithinContainer, raises ToolClick for clicks and shortcut keys, and saves and
' loads its tool state as XML. Written from the calls in the Windows Controls part.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Infragistics.Win.UltraWinToolbars

    Public Enum ToolbarStyle
        [Default]
        Office2003
    End Enum

    Public Enum GrabHandleStyle
        [Default]
        None
    End Enum

    Public Enum DockedPosition
        Top
        Bottom
        Left
        Right
        None
    End Enum

    ''' <summary>
    ''' No setting here is read. The strip's grip stays hidden and the user can never drag, float or
    ''' hide a toolbar, whereas Infragistics applies these settings to what the user may do with a
    ''' toolbar.
    ''' </summary>
    Public Class ToolbarSettings
        Public Property AllowDockBottom() As DefaultableBoolean
        Public Property AllowDockLeft() As DefaultableBoolean
        Public Property AllowDockRight() As DefaultableBoolean
        Public Property AllowDockTop() As DefaultableBoolean
        Public Property AllowFloating() As DefaultableBoolean
        Public Property AllowHiding() As DefaultableBoolean
        Public Property GrabHandleStyle() As GrabHandleStyle
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs
        Public Sub New(ByVal tool As ToolBase)
            Me.Tool = tool
        End Sub
        Public ReadOnly Property Tool() As ToolBase
    End Class

    ''' <summary>A key pressed on the toolbar's form that no tool's shortcut took.</summary>
    Public Class ToolKeyEventArgs
        Inherits KeyEventArgs
        Public Sub New(ByVal keyData As Keys)
            MyBase.New(keyData)
        End Sub
    End Class

    Public Class AppearancesSmall
        Private ReadOnly m_Tool As ToolBase
        Private m_Appearance As Appearance
        Friend Sub New(ByVal tool As ToolBase)
            m_Tool = tool
        End Sub
        Public Property Appearance() As Appearance
            Get
                Return m_Appearance
            End Get
            Set(ByVal value As Appearance)
                m_Appearance = value
                m_Tool.Changed()
            End Set
        End Property
    End Class

    ''' <summary>The properties that every instance of a tool (on any toolbar) shares with the manager's root tool.</summary>
    Public Class SharedProps
        Private ReadOnly m_Tool As ToolBase
        Private m_Caption As String = ""
        Private m_ToolTipText As String = ""
        Private m_Shortcut As Shortcut = Shortcut.None
        Private m_Visible As Boolean = True
        Private m_Enabled As Boolean = True

        Friend Sub New(ByVal tool As ToolBase)
            m_Tool = tool
            AppearancesSmall = New AppearancesSmall(tool)
        End Sub

        Public ReadOnly Property AppearancesSmall() As AppearancesSmall
        Public Property AllowMultipleInstances() As Boolean
        Public Property CustomizerCaption() As String
        Public Property Tag() As Object

        Public Property Caption() As String
            Get
                Return m_Caption
            End Get
            Set(ByVal value As String)
                m_Caption = value
                m_Tool.Changed()
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return m_ToolTipText
            End Get
            Set(ByVal value As String)
                m_ToolTipText = value
                m_Tool.Changed()
            End Set
        End Property

        Public Property Shortcut() As Shortcut
            Get
                Return m_Shortcut
            End Get
            Set(ByVal value As Shortcut)
                m_Shortcut = value
                m_Tool.Changed()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                m_Tool.Changed()
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return m_Enabled
            End Get
            Set(ByVal value As Boolean)
                m_Enabled = value
                m_Tool.Changed()
            End Set
        End Property
    End Class

    ''' <summary>The properties of one tool on one toolbar. Visible False hides this instance; SharedProps.Visible False hides all.</summary>
    Public Class InstanceProps
        Private ReadOnly m_Tool As ToolBase
        Private m_IsFirstInGroup As Boolean
        Private m_Visible As DefaultableBoolean = DefaultableBoolean.Default

        Friend Sub New(ByVal tool As ToolBase)
            m_Tool = tool
        End Sub

        Public Property IsFirstInGroup() As Boolean
            Get
                Return m_IsFirstInGroup
            End Get
            Set(ByVal value As Boolean)
                m_IsFirstInGroup = value
                m_Tool.Changed()
            End Set
        End Property

        Public Property Visible() As DefaultableBoolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_Visible = value
                m_Tool.Changed()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A tool. The one in the manager's Tools is the root; one with the same key on a toolbar is an instance of it and
    ''' uses the root's SharedProps.
    ''' </summary>
    Public MustInherit Class ToolBase
        Private ReadOnly m_Shared As SharedProps
        Friend Manager As UltraToolbarsManager
        Friend Toolbar As UltraToolbar

        Protected Sub New(ByVal key As String)
            Me.Key = key
            m_Shared = New SharedProps(Me)
            InstanceProps = New InstanceProps(Me)
        End Sub

        Public ReadOnly Property Key() As String
        Public ReadOnly Property InstanceProps() As InstanceProps

        Public ReadOnly Property SharedProps() As SharedProps
            Get
                Dim m As UltraToolbarsManager = OwnerManager
                If Toolbar IsNot Nothing AndAlso m IsNot Nothing AndAlso m.Tools.Contains(Key) Then Return m.Tools(Key).SharedProps
                Return m_Shared
            End Get
        End Property

        Friend ReadOnly Property OwnerManager() As UltraToolbarsManager
            Get
                If Manager IsNot Nothing Then Return Manager
                If Toolbar IsNot Nothing Then Return Toolbar.Manager
                Return Nothing
            End Get
        End Property

        Friend Sub Changed()
            If OwnerManager IsNot Nothing Then OwnerManager.SyncStrip()
        End Sub
    End Class

    Public Class ButtonTool
        Inherits ToolBase
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class ToolEnumerator
        Private ReadOnly m_Tools As ToolsCollection
        Private m_Index As Integer = -1
        Friend Sub New(ByVal tools As ToolsCollection)
            m_Tools = tools
        End Sub
        Public Function MoveNext() As Boolean
            m_Index += 1
            Return m_Index < m_Tools.Count
        End Function
        Public ReadOnly Property Current() As ToolBase
            Get
                Return m_Tools(m_Index)
            End Get
        End Property
    End Class

    ''' <summary>Tools by key: the manager's root tools, or the instances on one toolbar.</summary>
    Public Class ToolsCollection
        Inherits KeyedCollection(Of String, ToolBase)
        Private ReadOnly m_Manager As UltraToolbarsManager
        Private ReadOnly m_Toolbar As UltraToolbar

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal toolbar As UltraToolbar)
            m_Manager = manager
            m_Toolbar = toolbar
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As ToolBase) As String
            Return item.Key
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ToolBase)
            item.Manager = m_Manager
            item.Toolbar = m_Toolbar
            MyBase.InsertItem(index, item)
            Dim m As UltraToolbarsManager = item.OwnerManager
            If m IsNot Nothing Then m.RebuildStrip()
        End Sub

        Public Sub AddRange(ByVal tools As ToolBase())
            For Each t As ToolBase In tools
                Add(t)
            Next
        End Sub

        Public Shadows Function GetEnumerator() As ToolEnumerator
            Return New ToolEnumerator(Me)
        End Function
    End Class

    Public Class UltraToolbar
        Friend Manager As UltraToolbarsManager

        Public Sub New(ByVal key As String)
            Me.Key = key
            Tools = New ToolsCollection(Nothing, Me)
        End Sub

        Public ReadOnly Property Key() As String
        Public ReadOnly Property Tools() As ToolsCollection
        ''' <summary>
        ''' DockedColumn and DockedRow are only stored. Every toolbar's buttons go into the one
        ''' strip in list order, where Infragistics places each toolbar at that row and column of
        ''' its dock area.
        ''' </summary>
        Public Property DockedColumn() As Integer
        Public Property DockedRow() As Integer
        Public Property Text() As String
    End Class

    Public Class UltraToolbarsCollection
        Inherits Collection(Of UltraToolbar)
        Private ReadOnly m_Manager As UltraToolbarsManager

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            m_Manager = manager
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As UltraToolbar)
            item.Manager = m_Manager
            MyBase.InsertItem(index, item)
            m_Manager.RebuildStrip()
        End Sub

        Public Sub AddRange(ByVal toolbars As UltraToolbar())
            For Each t As UltraToolbar In toolbars
                Add(t)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Shows its toolbars, in order, as one ToolStrip in the top dock area (or else in DockWithinContainer). A click on
    ''' a tool, or its shortcut pressed anywhere on the form while the toolbar shows (before the control that has the
    ''' focus sees the key), raises ToolClick; other keys pressed on the form raise ToolKeyDown.
    ''' </summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize, IMessageFilter

        Private ReadOnly m_Strip As New ToolStrip()
        Private m_Container As Control
        Private m_TopArea As UltraToolbarsDockArea
        Private m_Form As Form
        Private m_Initializing As Boolean
        Private m_Visible As Boolean = True

        Public Event ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)
        Public Event ToolKeyDown(ByVal sender As Object, ByVal e As ToolKeyEventArgs)

        Public Sub New()
            Tools = New ToolsCollection(Me, Nothing)
            Toolbars = New UltraToolbarsCollection(Me)
            ToolbarSettings = New ToolbarSettings()
            m_Strip.GripStyle = ToolStripGripStyle.Hidden
            m_Strip.Dock = DockStyle.Top
            AddHandler m_Strip.ParentChanged, AddressOf AttachForm
            AddHandler m_Strip.HandleCreated, AddressOf AttachForm
            AddHandler m_Strip.SizeChanged, Sub() If m_TopArea IsNot Nothing AndAlso m_Strip.Parent Is m_TopArea Then m_TopArea.Height = m_Strip.Height
            ' Mono misplaces buttons that were once in the overflow menu: lay the strip out only once it has its window.
            m_Strip.SuspendLayout()
            AddHandler m_Strip.HandleCreated, Sub() m_Strip.ResumeLayout(True)
            Application.AddMessageFilter(Me)
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public ReadOnly Property Tools() As ToolsCollection
        Public ReadOnly Property Toolbars() As UltraToolbarsCollection
        Public ReadOnly Property ToolbarSettings() As ToolbarSettings
        Public Property DesignerFlags() As Integer
        Public Property ImageListSmall() As ImageList
        ''' <summary>
        ''' LockToolbars is only stored; in Infragistics it stops the user moving the toolbars.
        ''' </summary>
        Public Property LockToolbars() As Boolean
        Public Property ShowMenuShadows() As DefaultableBoolean
        Public Property ShowShortcutsInToolTips() As Boolean
        ''' <summary>
        ''' Style is only stored, so the strip keeps the ToolStrip look, where Infragistics draws
        ''' its toolbars in the chosen style, such as Office2003.
        ''' </summary>
        Public Property Style() As ToolbarStyle

        Public Property DockWithinContainer() As Control
            Get
                Return m_Container
            End Get
            Set(ByVal value As Control)
                m_Container = value
                PlaceStrip()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                m_Strip.Visible = value
                If m_TopArea IsNot Nothing Then m_TopArea.Visible = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_Initializing = False
            RebuildStrip()
        End Sub

        ''' <summary>A dock area on the top takes the ToolStrip; the others just dock, empty.</summary>
        Friend Sub AddDockArea(ByVal area As UltraToolbarsDockArea)
            Select Case area.DockedPosition
                Case DockedPosition.Top
                    area.Dock = DockStyle.Top
                    m_TopArea = area
                    PlaceStrip()
                Case DockedPosition.Bottom
                    area.Dock = DockStyle.Bottom
                Case DockedPosition.Left
                    area.Dock = DockStyle.Left
                Case DockedPosition.Right
                    area.Dock = DockStyle.Right
            End Select
        End Sub

        Private Sub PlaceStrip()
            Dim host As Control = If(m_TopArea, m_Container)
            If host Is Nothing OrElse m_Strip.Parent Is host Then Return
            host.Controls.Add(m_Strip)
            If host Is m_TopArea Then m_TopArea.Height = m_Strip.Height
        End Sub

        ''' <summary>Makes one button per tool instance (a separator before each first in a group).</summary>
        Friend Sub RebuildStrip()
            If m_Initializing Then Return
            Dim old As ToolStripItem() = m_Strip.Items.Cast(Of ToolStripItem)().ToArray()
            m_Strip.Items.Clear()
            For Each item As ToolStripItem In old
                item.Dispose()
            Next
            For Each bar As UltraToolbar In Toolbars
                For Each t As ToolBase In bar.Tools
                    If t.InstanceProps.IsFirstInGroup AndAlso m_Strip.Items.Count > 0 Then m_Strip.Items.Add(New ToolStripSeparator())
                    Dim b As New ToolStripButton(t.SharedProps.Caption) With {.Tag = t, .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText}
                    AddHandler b.Click, Sub(sender As Object, e As EventArgs) RaiseEvent ToolClick(Me, New ToolClickEventArgs(CType(CType(sender, ToolStripItem).Tag, ToolBase)))
                    m_Strip.Items.Add(b)
                Next
            Next
            SyncStrip()
        End Sub

        ''' <summary>Brings each button in line with its tool's caption, image, tooltip, visibility and state.</summary>
        Friend Sub SyncStrip()
            If m_Initializing Then Return
            For Each b As ToolStripItem In m_Strip.Items
                Dim t As ToolBase = TryCast(b.Tag, ToolBase)
                If t Is Nothing Then Continue For
                Dim sp As SharedProps = t.SharedProps
                b.Text = sp.Caption
                b.Image = If(sp.AppearancesSmall.Appearance Is Nothing, Nothing, sp.AppearancesSmall.Appearance.GetImage(ImageListSmall))
                Dim tip As String = If(String.IsNullOrEmpty(sp.ToolTipText), sp.Caption.Replace("&", ""), sp.ToolTipText)
                If ShowShortcutsInToolTips AndAlso sp.Shortcut <> Shortcut.None Then
                    tip &= " (" & TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(sp.Shortcut, Keys)) & ")"
                End If
                b.ToolTipText = tip
                b.Enabled = sp.Enabled
                b.Visible = sp.Visible AndAlso t.InstanceProps.Visible <> DefaultableBoolean.False
            Next
            m_Strip.PerformLayout()
        End Sub

        Private Sub AttachForm(ByVal sender As Object, ByVal e As EventArgs)
            Dim f As Form = m_Strip.FindForm()
            If f Is m_Form Then Return
            If m_Form IsNot Nothing Then RemoveHandler m_Form.KeyDown, AddressOf Form_KeyDown
            m_Form = f
            If f IsNot Nothing Then
                f.KeyPreview = True
                AddHandler f.KeyDown, AddressOf Form_KeyDown
            End If
        End Sub

        ''' <summary>
        ''' A key pressed for any control of the form is a tool's shortcut first (a grid's own menu keys too): the tool is
        ''' clicked and the key goes no further.
        ''' </summary>
        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim target As Control = Control.FromChildHandle(m.HWnd)
            If (m.Msg <> &H100 AndAlso m.Msg <> &H104) OrElse target Is Nothing OrElse m_Form Is Nothing OrElse target.FindForm() IsNot m_Form OrElse Not m_Strip.Visible Then Return False
            Dim key As Keys = CType(m.WParam.ToInt32(), Keys) Or Control.ModifierKeys
            For Each t As ToolBase In Tools
                Dim sp As SharedProps = t.SharedProps
                If sp.Shortcut <> Shortcut.None AndAlso CType(sp.Shortcut, Keys) = key AndAlso sp.Enabled AndAlso sp.Visible Then
                    RaiseEvent ToolClick(Me, New ToolClickEventArgs(t))
                    Return True
                End If
            Next
            Return False
        End Function

        Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.Handled OrElse Not m_Strip.Visible Then Return
            Dim args As New ToolKeyEventArgs(e.KeyData)
            RaiseEvent ToolKeyDown(Me, args)
            e.Handled = args.Handled
        End Sub

        ''' <summary>
        ''' Writes the root tools' shared state and each toolbar's tool instances (order, grouping, visibility) as XML,
        ''' in UTF-8, as the toolbars manager does.
        ''' </summary>
        Public Sub SaveAsXml(ByVal stream As Stream, ByVal saveUserCustomizations As Boolean)
            ' saveUserCustomizations is ignored here; in Infragistics it decides whether the
            ' user's customizations are saved as well.
            Using w As XmlWriter = XmlWriter.Create(stream, New XmlWriterSettings() With {.Encoding = Encoding.UTF8, .CloseOutput = False})
                w.WriteStartElement("ToolbarsManager")
                For Each t As ToolBase In Tools
                    w.WriteStartElement("Tool")
                    w.WriteAttributeString("Key", t.Key)
                    w.WriteAttributeString("Caption", t.SharedProps.Caption)
                    w.WriteAttributeString("ToolTipText", t.SharedProps.ToolTipText)
                    w.WriteAttributeString("Shortcut", t.SharedProps.Shortcut.ToString())
                    w.WriteAttributeString("Visible", t.SharedProps.Visible.ToString())
                    w.WriteAttributeString("Enabled", t.SharedProps.Enabled.ToString())
                    w.WriteEndElement()
                Next
                For Each bar As UltraToolbar In Toolbars
                    w.WriteStartElement("Toolbar")
                    w.WriteAttributeString("Key", bar.Key)
                    w.WriteAttributeString("Text", bar.Text)
                    For Each t As ToolBase In bar.Tools
                        w.WriteStartElement("Tool")
                        w.WriteAttributeString("Key", t.Key)
                        w.WriteAttributeString("IsFirstInGroup", t.InstanceProps.IsFirstInGroup.ToString())
                        w.WriteAttributeString("Visible", t.InstanceProps.Visible.ToString())
                        w.WriteEndElement()
                    Next
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
        End Sub

        ''' <summary>
        ''' Reads what SaveAsXml wrote: the shared state of the root tools with those keys, and the tool instances of the
        ''' toolbars with those keys. Keys that are not here any more are skipped.
        ''' </summary>
        Public Sub LoadFromXml(ByVal stream As Stream)
            Dim doc As New XmlDocument()
            doc.Load(stream)
            m_Initializing = True
            Try
                For Each n As XmlElement In doc.DocumentElement.SelectNodes("Tool")
                    If Not Tools.Contains(n.GetAttribute("Key")) Then Continue For
                    Dim sp As SharedProps = Tools(n.GetAttribute("Key")).SharedProps
                    sp.Caption = n.GetAttribute("Caption")
                    sp.ToolTipText = n.GetAttribute("ToolTipText")
                    sp.Shortcut = CType([Enum].Parse(GetType(Shortcut), n.GetAttribute("Shortcut")), Shortcut)
                    sp.Visible = Boolean.Parse(n.GetAttribute("Visible"))
                    sp.Enabled = Boolean.Parse(n.GetAttribute("Enabled"))
                Next
                For Each n As XmlElement In doc.DocumentElement.SelectNodes("Toolbar")
                    For Each bar As UltraToolbar In Toolbars
                        If bar.Key <> n.GetAttribute("Key") Then Continue For
                        bar.Text = n.GetAttribute("Text")
                        bar.Tools.Clear()
                        For Each tn As XmlElement In n.SelectNodes("Tool")
                            If Not Tools.Contains(tn.GetAttribute("Key")) OrElse bar.Tools.Contains(tn.GetAttribute("Key")) Then Continue For
                            Dim t As New ButtonTool(tn.GetAttribute("Key"))
                            t.InstanceProps.IsFirstInGroup = Boolean.Parse(tn.GetAttribute("IsFirstInGroup"))
                            t.InstanceProps.Visible = CType([Enum].Parse(GetType(DefaultableBoolean), tn.GetAttribute("Visible")), DefaultableBoolean)
                            bar.Tools.Add(t)
                        Next
                    Next
                Next
            Finally
                m_Initializing = False
            End Try
            RebuildStrip()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_Form IsNot Nothing Then RemoveHandler m_Form.KeyDown, AddressOf Form_KeyDown
            Application.RemoveMessageFilter(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Where a manager docks toolbars on one side of its container.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Control
        Private m_Manager As UltraToolbarsManager

        Public Property DockedPosition() As DockedPosition

        Public Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return m_Manager
            End Get
            Set(ByVal value As UltraToolbarsManager)
                m_Manager = value
                If value IsNot Nothing Then value.AddDockArea(Me)
            End Set
        End Property
    End Class

End Namespace
