''' <summary>
''' Shows the notes view for one record: Config stores the data control and the entity and record
''' identifiers and adds ntView to the control's bound controls, then the Load handler passes them
''' to ntView and refreshes it, so Config must be called before the form loads.
''' </summary>
Friend Class frmNotes

    Private m_DataControl As IDataControl
    Private m_EntityID As Long
    Private m_EntityName As String
    Private m_RecordID As Long

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closing a dialog shown with ShowDialog only hides it, so the same instance can be shown again.
        Me.Close()
    End Sub

    Public Sub Config(ByVal DataControl As IDataControl, ByVal EntityID As Long, ByVal EntityName As String, ByVal RecordID As Long)
        DataControl.BoundControls.Add(ntView)        
        m_DataControl = DataControl
        m_EntityID = EntityID
        m_EntityName = EntityName
        m_RecordID = RecordID
    End Sub

    Private Sub frmNotes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ntView.DataControl = m_DataControl
        ' Reads m_DataControl.UserCredential, so a form loaded without a prior Config call fails
        ' here on the unset data control.
        ntView.Config(m_DataControl.UserCredential, m_EntityID, m_EntityName, m_RecordID)
        ntView.Refresh()
    End Sub
End Class
