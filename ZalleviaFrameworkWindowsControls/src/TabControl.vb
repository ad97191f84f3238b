' A Windows Forms tab control that lets single tab pages be disabled so the user cannot switch to
' them. Clicks landing on a disabled tab are swallowed in the message loop, selection requests for
' a disabled page are cancelled, and Left/Right arrows skip to the nearest enabled page in that
' direction. Tabs are owner-drawn with grey text for disabled pages. Each added page's
' EnabledChanged event triggers a repaint, so drawing follows the current enabled state.
#Region "Using Directives"

Imports System.Windows.Forms

#End Region

''' <summary>
''' TabControl with support for disabled TabPages
''' </summary>
''' <remarks>This control supports disabling a specific TabPage, not allowing the user to
''' select it.</remarks>
<System.ComponentModel.ToolboxItem(True)> Public Class TabControl
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private m_oStringFormat As Drawing.StringFormat

    Protected Overrides Sub WndProc(ByRef m As Message)

        If m.Msg = WM_LBUTTONDOWN Then
            ' For WM_LBUTTONDOWN the LParam packs the client x in the low word and y in the high
            ' word, which the Point(Integer) constructor splits the same way; x=30, y=5 arrives as
            ' &H5001E.
            Dim p As Point = New Point(m.LParam.ToInt32())

            For i As Integer = 0 To Me.TabPages.Count - 1
                ' Only the first tab whose rectangle holds the click decides; a click outside
                ' every tab falls through to the normal handling below.
                If Me.GetTabRect(i).Contains(p) Then
                    If Me.TabPages(i).Enabled Then
                        MyBase.WndProc(m)
                    End If
                    'eat the windows event when the tab is disabled
                    Return
                End If
            Next

        End If


        MyBase.WndProc(m)

    End Sub

    ''' <summary>
    ''' A disabled tab is never selected, however the selection is asked for (keys such as Ctrl+Tab, code).
    ''' </summary>
    Protected Overrides Sub OnSelecting(ByVal e As TabControlCancelEventArgs)
        If e.TabPage IsNot Nothing AndAlso Not e.TabPage.Enabled Then e.Cancel = True
        MyBase.OnSelecting(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal ke As System.Windows.Forms.KeyEventArgs)
        ' process arrow keys
        If Me.Focused Then
            Dim i, i_start, i_end As Integer
            i_start = Me.SelectedIndex

            ' Arrows are handled unless Alt is held without Ctrl.
            If ke.KeyCode = Keys.Left AndAlso (Not ke.Alt OrElse ke.Control) Then
                ' handle left arrow key
                i = i_start - 1
                ' The scan walks toward index 0 and stops at the first enabled page; if none is
                ' enabled the selection stays put, e.g. with page 2 selected and pages 0 and 1
                ' disabled it remains 2, yet the key is still marked handled.
                While i >= 0
                    If Me.TabPages(i).Enabled Then
                        Me.SelectedIndex = i
                        Exit While
                    End If
                    i += -1
                End While
                ke.Handled = True

            ElseIf ke.KeyCode = Keys.Right AndAlso (Not ke.Alt OrElse ke.Control) Then
                ' handle right arrow key
                i = i_start + 1
                i_end = Me.TabPages.Count - 1

                While i <= i_end
                    If Me.TabPages(i).Enabled Then
                        Me.SelectedIndex = i
                        Exit While
                    End If
                    i += 1
                End While
                ke.Handled = True
            End If
        End If

        MyBase.OnKeyDown(ke)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)

        'oTabPageRectangle will define the clickable area
        Dim oTabPageRectangle As System.Drawing.Rectangle = Me.GetTabRect(e.Index)

        ' The selected tab's fill is stretched 10 pixels downward.
        If (e.State And System.Windows.Forms.DrawItemState.Selected) = System.Windows.Forms.DrawItemState.Selected Then
            'if the tab is selected its height should be increased by 10
            oTabPageRectangle.Height += 10
        End If
        e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Control, oTabPageRectangle)

        'oTabPage will be used to check whether or not this tab is enabled
        Dim oTabPage As System.Windows.Forms.TabPage = Me.TabPages(e.Index)
        'now we check whether or not this tab is enabled
        If Not oTabPage.Enabled Then


            ' Text sits 6 pixels in from the tab's left edge and 2 pixels (selected) or 4 pixels
            ' (unselected) below the top of the unstretched tab rectangle; IIf returns Object,
            ' hence the CType.
            e.Graphics.DrawString(Me.TabPages(e.Index).Text _
                                  , Me.Font _
                                  , System.Drawing.Brushes.Gray _
                                  , oTabPageRectangle.X + 6 _
                                  , Me.GetTabRect(e.Index).Y + CType(IIf(((e.State And System.Windows.Forms.DrawItemState.Selected) _
                                               = System.Windows.Forms.DrawItemState.Selected), 2, 4), Integer), m_oStringFormat)
        Else
            e.Graphics.DrawString(Me.TabPages(e.Index).Text _
                                  , Me.Font _
                                  , System.Drawing.SystemBrushes.ControlText _
                                  , oTabPageRectangle.X + 6 _
                                  , Me.GetTabRect(e.Index).Y + CType(IIf(((e.State And System.Windows.Forms.DrawItemState.Selected) _
                                               = System.Windows.Forms.DrawItemState.Selected), 2, 4), Integer), m_oStringFormat)
        End If
        oTabPage = Nothing
    End Sub

    Private Sub TabControl_ControlAdded(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.ControlEventArgs) _
                Handles Me.ControlAdded
        If TypeOf e.Control Is System.Windows.Forms.TabPage Then
            ' Each page added gets the handler, and it is detached on removal so a page taken out
            ' no longer repaints this control.
            AddHandler e.Control.EnabledChanged, AddressOf TabPageEnabledChanged
        End If
    End Sub

    Private Sub TabControl_ControlRemoved(ByVal sender As System.Object, _
                                          ByVal e As System.Windows.Forms.ControlEventArgs) _
                Handles Me.ControlRemoved
        If TypeOf e.Control Is System.Windows.Forms.TabPage Then
            RemoveHandler e.Control.EnabledChanged, AddressOf TabPageEnabledChanged
        End If
    End Sub

    Private Sub TabPageEnabledChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If TypeOf Sender Is System.Windows.Forms.TabPage Then
            ' Refresh repaints at once so the tab text switches between grey and normal right
            ' away.
            Me.Refresh()
        End If
    End Sub


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' OwnerDrawFixed is what makes the control raise DrawItem, so without it OnDrawItem never
        ' runs and disabled tabs look like enabled ones.
        Me.DrawMode = Windows.Forms.TabDrawMode.OwnerDrawFixed
        m_oStringFormat = System.Drawing.StringFormat.GenericTypographic
    End Sub

End Class
