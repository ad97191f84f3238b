' Wraps a ZalleviaUnboundCodeEditor (codMain) as a data-field control, exposing its text through
' Value and Text and passing Application and ValueChanged straight through to and from the editor.
' The Value setter records whether the assigned text held Environment.NewLine, and the getter uses
' that flag to turn line feeds back into Environment.NewLine.
<System.ComponentModel.ToolboxItem(True)> _
Partial Public Class ZalleviaCodeEditor
    Inherits ZalleviaDataFieldControlBase

#Region "Private Members"
    ''' <summary>
    ''' Written only by the Value setter; for example, after assigning "a" &amp; vbCrLf &amp; "b",
    ''' an editor text of "a" &amp; Lf &amp; "b" reads back as "a" &amp; vbCrLf &amp; "b".
    ''' </summary>
    Private m_bHasEnvironmentNewLine As Boolean = False
#End Region

    Public Sub New()
        MyBase.New()
        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            InternalControl = codMain
        Catch ex As Exception
            ' The exception is published and not rethrown, so construction still completes.
            ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    Public Event ValueChanged(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object)

    Overridable Property Application() As Zallevia.Framework.Application.ZalleviaApplication
        Get
            Return Me.CodeEditorControl.Application
        End Get
        Set(ByVal Value As Zallevia.Framework.Application.ZalleviaApplication)
            Me.CodeEditorControl.Application = Value
        End Set
    End Property
    Overrides Property Text() As String
        Get
            ' Text goes through Value, so it gets the same line-ending restoration.
            Return Me.Value.ToString
        End Get
        Set(ByVal Value As String)
            Me.Value = Value
        End Set
    End Property

#Region "Properties"
	Overrides Property Value() As Object
		Get
			Dim result As String = codMain.Text
			If result IsNot Nothing AndAlso m_bHasEnvironmentNewLine Then
				Return result.Replace(ControlChars.Lf, Environment.NewLine)
			Else
				Return result
			End If
		End Get
        Set(ByVal Value As Object)
            codMain.Text = System.Convert.ToString(Value)
            ' Convert.ToString turns Nothing into an empty string, so assigning Nothing clears the
            ' text and resets the flag.
            m_bHasEnvironmentNewLine = System.Convert.ToString(Value).Contains(Environment.NewLine)
        End Set
    End Property
    Overridable ReadOnly Property CodeEditorControl() As ZalleviaUnboundCodeEditor
        Get
            Return Me.codMain
        End Get
    End Property
#End Region


#Region "Control Events"
    Private Sub ZalleviaCodeEditor_Layout(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' The editor takes the full height before LayoutLabelControls places the label, editor and
        ' no-access label.
        InternalControl.Height = Me.Height
        LayoutLabelControls(1, Me, ShowLabel, _
             Label, InternalControl, lblNoAccess)
    End Sub

    Private Sub codMain_ValueChanged(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object) Handles codMain.ValueChanged
        RaiseEvent ValueChanged(Me, OldValue, NewValue)
    End Sub
#End Region

End Class
