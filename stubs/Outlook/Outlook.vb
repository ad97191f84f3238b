' Stand-in for Microsoft.Office.Interop.Outlook (the Outlook mail program's automation interface). Outlook is a host
' program that cannot be had here: a mail item's Display() opens a plain compose window with its recipients, subject
' and body, SaveAs writes it as a text file, and the explorer's selection is empty.
Imports System.IO

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olMSG = 3
    End Enum

    Public Class Recipient
        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name() As String
    End Class

    Public Class Recipients
        Inherits List(Of Recipient)
        Public Shadows Function Add(ByVal name As String) As Recipient
            Dim r As New Recipient(name)
            MyBase.Add(r)
            Return r
        End Function
    End Class

    Public Class MailItem
        Public ReadOnly Property Recipients() As New Recipients()
        Public Property Subject() As String = ""
        Public Property Body() As String = ""

        ''' <summary>Opens a compose window (not modal) showing the recipients, subject and body; edits there are kept.</summary>
        Public Sub Display()
            Dim f As New Form() With {.Text = "Message", .Width = 520, .Height = 380}
            f.Controls.Add(New TextBox() With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Text = Body})
            Dim txtBody As Control = f.Controls(0)
            Dim txtSubject As TextBox = AddField(f, "Subject:", Subject)
            Dim txtTo As TextBox = AddField(f, "To:", String.Join("; ", Recipients.ConvertAll(Function(r) r.Name)))
            AddHandler f.FormClosed, Sub()
                                         Recipients.Clear()
                                         For Each name As String In txtTo.Text.Split(";"c)
                                             If name.Trim() <> "" Then Recipients.Add(name.Trim())
                                         Next
                                         Subject = txtSubject.Text
                                         Body = txtBody.Text
                                     End Sub
            f.Show()
        End Sub

        Private Shared Function AddField(ByVal f As Form, ByVal caption As String, ByVal text As String) As TextBox
            Dim row As New Panel() With {.Dock = DockStyle.Top, .Height = 24}
            Dim box As New TextBox() With {.Dock = DockStyle.Fill, .Text = text}
            row.Controls.Add(box)
            row.Controls.Add(New Label() With {.Dock = DockStyle.Left, .Width = 60, .Text = caption})
            f.Controls.Add(row)
            Return box
        End Function

        ''' <summary>Writes the message as text: a To and a Subject line, an empty line, then the body.</summary>
        Public Sub SaveAs(ByVal path As String, ByVal type As OlSaveAsType)
            File.WriteAllText(path, "To: " & String.Join("; ", Recipients.ConvertAll(Function(r) r.Name)) & vbCrLf &
                              "Subject: " & Subject & vbCrLf & vbCrLf & Body)
        End Sub
    End Class

    Public Class Selection
        Inherits List(Of MailItem)
    End Class

    Public Class Explorer
        ''' <summary>Always empty: there is no Outlook window whose items could be selected.</summary>
        Public ReadOnly Property Selection() As New Selection()
    End Class

    Public Class ApplicationClass
        Public ReadOnly Property ActiveExplorer() As New Explorer()

        Public Function CreateItem(ByVal itemType As OlItemType) As Object
            Return New MailItem()
        End Function
    End Class

End Namespace
