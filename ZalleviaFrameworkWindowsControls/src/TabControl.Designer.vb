Partial Class TabControl
    Inherits System.Windows.Forms.TabControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'only clean up objects that consume memory (use the Close method when applicable)
        m_oStringFormat.Dispose()
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

End Class
