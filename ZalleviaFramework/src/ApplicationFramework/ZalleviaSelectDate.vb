Namespace ApplicationFramework

    ''' <summary>A small dialog to pick a date: a month calendar with OK and Cancel.</summary>
    Public Class ZalleviaSelectDate
        Inherits Form

#Region " Private Variables "
        ' A whole point size: Mono's calendar leaves its days out at the default 8.25 points.
        Private ReadOnly m_Calendar As New MonthCalendar With {.MaxSelectionCount = 1, .Location = New Point(8, 8), .Font = New Font(SystemFonts.DefaultFont.FontFamily, 8)}
#End Region

#Region " Properties "
        ''' <summary>The date shown and chosen in the calendar (today until set).</summary>
        Public Property TheDate As Date
            Get
                Return m_Calendar.SelectionStart
            End Get
            Set(ByVal value As Date)
                m_Calendar.SetDate(value)
            End Set
        End Property

        ''' <summary>The chosen date in the short date format of the current culture.</summary>
        Public ReadOnly Property ShortDate As String
            Get
                Return TheDate.ToShortDateString()
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New()
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Text = "Select Date"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            Controls.AddRange(New Control() {m_Calendar, ok, cancel})
            ClientSize = New Size(Math.Max(m_Calendar.Width, 164) + 16, m_Calendar.Height + 48)
            ok.SetBounds(ClientSize.Width - 164, ClientSize.Height - 32, 75, 25)
            cancel.SetBounds(ClientSize.Width - 83, ClientSize.Height - 32, 75, 25)
            AcceptButton = ok
            CancelButton = cancel
        End Sub
#End Region

    End Class

End Namespace
