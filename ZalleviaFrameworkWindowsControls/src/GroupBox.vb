Option Explicit On


Public Class GroupBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Not selectable, so the frame never takes focus.
        Me.SetStyle(ControlStyles.Selectable, False)
    End Sub

    ''' <summary>
    ''' Text for the Group box
    ''' </summary>
    ''' <remarks>Inserts text into the Group Box header.</remarks>
    Public Overrides Property Text() As String
        Get
            Return Me.MainGroupBox.Text
        End Get
        Set(ByVal value As String)
            Me.MainGroupBox.Text = value
        End Set
    End Property

    Protected Overrides Sub OnFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        MyBase.OnFormComponentConfig(FormTemplateContext)
        ' Runs after base configuration. Convert.ToString turns a Nothing value into an empty
        ' caption.
        Text = Convert.ToString(FormTemplateContext.Properties("Text"))
        ' Placed behind sibling controls so controls laid over the frame stay visible.
        Me.SendToBack()
    End Sub


End Class
