Namespace ApplicationFramework

    ''' <summary>A small dialog to pick a date.</summary>
    Public Class ZalleviaSelectDate
        Inherits Form

        Public Sub New()
            Throw New NotImplementedException("The date picker comes with the field-controls issue (#12).")
        End Sub

        Public Property TheDate As Date

        Public ReadOnly Property ShortDate As String
            Get
                Throw New NotImplementedException("#12")
            End Get
        End Property

    End Class

End Namespace
