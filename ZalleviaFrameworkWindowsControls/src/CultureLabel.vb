' Shows a label whose text is translated for the user's culture whenever the form context carries
' user credentials; otherwise the text is shown as given. Configuration runs the base step first,
' then sets alignment, text and auto-size from template properties. The Layout handler sizes the
' component to match its inner label when AutoSize is on.
Imports Zallevia.Framework.Application

Public Class CultureLabel
    Inherits WindowsControls.FormComponent
    ''' <summary>
    ''' MiddleRight is also the value configuration uses when no valid alignment is given.
    ''' </summary>
    Private m_oTextAlignment As ContentAlignment = ContentAlignment.MiddleRight
    Private m_bAutoSize As Boolean = False
    Private m_sText As String = ""

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> Public Property TextAlignment() As ContentAlignment
        Get
            Return m_oTextAlignment
        End Get
        Set(ByVal Value As ContentAlignment)
            Me.MainLabel.TextAlign = Value
            m_oTextAlignment = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> Public Overrides Property AutoSize() As Boolean
        Get
            Return m_bAutoSize
        End Get
        Set(ByVal Value As Boolean)
            m_bAutoSize = Value
            MainLabel.AutoSize = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> Public Overrides Property Text() As String
        Get
            Return m_sText
        End Get
        Set(ByVal Value As String)
            ' The stored text is the text shown on the label, possibly translated, not the value
            ' passed in. Reading Text and setting it again therefore sends already translated text
            ' through translation.
            Dim sTranslated As String
            If Not Me.FormTemplateContext Is Nothing AndAlso Not Me.FormTemplateContext.GE Is Nothing AndAlso Not Me.FormTemplateContext.GE.UserCredentials Is Nothing Then
                sTranslated = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Value, Me.FormTemplateContext.GE.UserCredentials.CultureID, Me.FormTemplateContext.GE.UserCredentials)
                If sTranslated Is Nothing Then
                    MainLabel.Text = Value
                Else
                    MainLabel.Text = sTranslated
                End If
            Else
                MainLabel.Text = Value
            End If
            m_sText = MainLabel.Text
        End Set
    End Property
    Protected Overrides Sub OnFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)

        MyBase.OnFormComponentConfig(FormTemplateContext)

        ' An absent property becomes an empty string, which is not a ContentAlignment name, so the
        ' alignment falls back to MiddleRight.
        If [Enum].IsDefined(GetType(ContentAlignment), Convert.ToString(FormTemplateContext.Properties.Item("TextAlignment"))) Then
            Me.TextAlignment = CType([Enum].Parse(GetType(ContentAlignment), FormTemplateContext.Properties.Item("TextAlignment").ToString), ContentAlignment)
        Else
            Me.TextAlignment = ContentAlignment.MiddleRight
        End If
        ' Set after the base configuration, which is when the template context that translation
        ' needs is available.
        Me.Text = Convert.ToString(FormTemplateContext.Properties.Item("Text"))

        Me.AutoSize = Equality.Equals(FormTemplateContext.Properties.Item("AutoSize"), True)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Label_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Only when AutoSize is on does the component follow the label's size; otherwise its own
        ' size stands.
        If Me.AutoSize Then
            Me.Size = MainLabel.Size
        End If
    End Sub

End Class
