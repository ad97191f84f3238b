''' <summary>
''' Pins the inherited code editor to SQL: the getter always reports SQL, and the setter throws
''' NotSupportedException for any other language.
''' </summary>
Public Class ZalleviaUnboundSQLEditor
    Inherits ZalleviaUnboundCodeEditor

    Public Overrides Property Language() As ZalleviaScriptLanguage
        Get
            Return ZalleviaScriptLanguage.SQL
        End Get
        Set(ByVal Value As ZalleviaScriptLanguage)
            If Value <> ZalleviaScriptLanguage.SQL Then
                Throw New NotSupportedException("ZalleviaSQLEditor does not support languages other than SQL. Use the base class, ZalleviaCodeEditor, for other languages")
            Else
                MyBase.Language = Value
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Sets the language through MyBase so the base editor starts in SQL without going through
        ' this class's overriding setter.
        MyBase.Language = ZalleviaScriptLanguage.SQL
    End Sub
End Class
