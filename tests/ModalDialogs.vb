''' <summary>Answers modal windows (message boxes, dialogs) as they show, so that no test waits on a user.</summary>
Public Module ModalDialogs

    Private s_Pending As EventHandler

    ''' <summary>Answers the next modal windows, one action each in order; gives their titles as they are answered.</summary>
    Public Function Answer(ByVal ParamArray Actions() As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim handler As EventHandler = Nothing
        handler = Sub(s, e)
                      Dim dialog As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f))
                      If dialog Is Nothing Then Return
                      answered.Add(dialog)
                      seen.Add(dialog.Text)
                      If answered.Count = Actions.Length Then RemoveHandler System.Windows.Forms.Application.Idle, handler
                      Actions(answered.Count - 1)(dialog)
                  End Sub
        AddHandler System.Windows.Forms.Application.Idle, handler
        s_Pending = handler
        Return seen
    End Function

    ''' <summary>Stops answering for the last Answer, should its windows never have shown.</summary>
    Public Sub StopAnswering()
        RemoveHandler System.Windows.Forms.Application.Idle, s_Pending
    End Sub

End Module
