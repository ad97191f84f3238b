Imports System.IO
Imports System.Reflection
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

    ''' <summary>A text to show with the value it stands for.</summary>
    Public Class ListItem

#Region " Private Variables "
        Private m_Text As String
        Private m_Data As Object
#End Region

#Region " Properties "
        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal Value As String)
                m_Text = Value
            End Set
        End Property

        Public Property Data() As Object
            Get
                Return m_Data
            End Get
            Set(ByVal Value As Object)
                m_Data = Value
            End Set
        End Property
#End Region

#Region " Constructor "
        Public Sub New(ByVal Text As String, ByVal Data As Object)
            Me.Text = Text
            Me.Data = Data
        End Sub
#End Region

#Region " Public Methods "
        Public Overrides Function ToString() As String
            Return Text
        End Function
#End Region

    End Class

    ''' <summary>Loose comparison of values of any type.</summary>
    Public NotInheritable Class Equality

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>
        ''' True when the values are equal: with a Boolean on either side, as Booleans ("True", "1"); otherwise as text,
        ''' optionally ignoring case and surrounding blanks. Nothing and DBNull equal each other, and equal "" only
        ''' when NothingEqualsEmpty is set.
        ''' </summary>
        Public Shared Shadows Function Equals(ByVal Value1 As Object, ByVal Value2 As Object, Optional ByVal IgnoreCase As Boolean = False,
                                              Optional ByVal Trim As Boolean = False, Optional ByVal NothingEqualsEmpty As Boolean = False) As Boolean
            Dim null1 As Boolean = Value1 Is Nothing OrElse IsDBNull(Value1)
            Dim null2 As Boolean = Value2 Is Nothing OrElse IsDBNull(Value2)
            If null1 OrElse null2 Then
                If null1 AndAlso null2 Then Return True
                If Not NothingEqualsEmpty Then Return False
            End If
            If TypeOf Value1 Is Boolean OrElse TypeOf Value2 Is Boolean Then
                Dim b1, b2 As Boolean
                Return Boolean.TryParse(AsBooleanText(Value1), b1) AndAlso Boolean.TryParse(AsBooleanText(Value2), b2) AndAlso b1 = b2
            End If
            Dim s1 As String = If(null1, "", Convert.ToString(Value1))
            Dim s2 As String = If(null2, "", Convert.ToString(Value2))
            If Trim Then s1 = s1.Trim() : s2 = s2.Trim()
            Return String.Equals(s1, s2, If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal))
        End Function
#End Region

#Region " Private Methods "
        Private Shared Function AsBooleanText(ByVal Value As Object) As String
            Dim s As String = Convert.ToString(Value).Trim()
            Dim n As Double
            If Double.TryParse(s, n) Then Return (n <> 0).ToString()
            Return s
        End Function
#End Region

    End Class

    ''' <summary>Creates objects of classes that are found by name at run time.</summary>
    Public NotInheritable Class InstanceCreator

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>Loads the assembly (from the application's folder, else by name) and creates the class.</summary>
        Public Shared Function CreateInstance(ByVal AssemblyName As String, ByVal TypeName As String) As Object
            Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AssemblyName & ".dll")
            Dim asm As Assembly = If(IO.File.Exists(file), Assembly.LoadFrom(file), Assembly.Load(AssemblyName))
            Dim result As Object = asm.CreateInstance(TypeName)
            If result Is Nothing Then Throw New TypeLoadException("The class " & TypeName & " is not in " & AssemblyName & ".")
            Return result
        End Function
#End Region

    End Class

    ''' <summary>The framework's message boxes.</summary>
    Public Class ZalleviaMessageBox

#Region " Public Methods "
        Public Shared Function ShowMsgBox(ByVal Prompt As String, ByVal Style As MsgBoxStyle, ByVal Title As String) As MsgBoxResult
            Return MsgBox(Prompt, Style, Title)
        End Function

        ''' <summary>Shows a message for the user with its technical detail (a text or an exception) below it.</summary>
        Public Shared Sub Show(ByVal UserMessage As String, ByVal Detail As Object, ByVal Title As String)
            Dim text As String = UserMessage
            Dim sDetail As String = If(TypeOf Detail Is Exception, DirectCast(Detail, Exception).Message, Convert.ToString(Detail))
            If sDetail <> "" AndAlso sDetail <> UserMessage Then text &= ControlChars.NewLine & ControlChars.NewLine & sDetail
            MsgBox(text, MsgBoxStyle.Exclamation, Title)
        End Sub

        ''' <summary>Shows the prompt translated into the user's culture, with Arguments (if any) put into its {0}, {1}…</summary>
        Public Shared Function CultureMsgBox(ByVal Prompt As String, ByVal Credentials As UserCredentials, ByVal Style As MsgBoxStyle, ByVal Title As String, ByVal Arguments As Object()) As MsgBoxResult
            Dim text As String = If(CultureUtility.GetCultureLocal(Prompt, Credentials.CultureID, Credentials), Prompt)
            If Arguments IsNot Nothing Then text = String.Format(text, Arguments)
            Return ShowMsgBox(text, Style, Title)
        End Function
#End Region

    End Class

    ''' <summary>A currency (a row of CurrencyTypes).</summary>
    Public Class CurrencyTypeData

#Region " Private Variables "
        Private ReadOnly m_FormatString As String
#End Region

#Region " Properties "
        ''' <summary>The format of amounts, e.g. "$#,##0.00".</summary>
        Public ReadOnly Property FormatString() As String
            Get
                Return m_FormatString
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal Row As DataRow)
            m_FormatString = Text(Row("FormatString"))
        End Sub
#End Region

    End Class

    ''' <summary>The currency types of the application's database, read on first use.</summary>
    Public Class CurrencyTypeCache

#Region " Private Variables "
        Private ReadOnly m_App As ZalleviaApplication
        Private m_Types As Dictionary(Of Long, CurrencyTypeData)
#End Region

#Region " Constructor "
        Public Sub New(ByVal App As ZalleviaApplication)
            m_App = App
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The currency type with that ID, or Nothing. Refresh reads the currency types again first.</summary>
        Public Function CurrencyType(ByVal CurrencyTypeID As Integer, ByVal Refresh As Boolean) As CurrencyTypeData
            If Refresh OrElse m_Types Is Nothing Then
                Dim da As New DataAction(m_App.UserCredentials)
                Dim sql As String = "SELECT ID, FormatString FROM " & m_App.GetEntityBaseDatabase("Currency Types") & "..CurrencyTypes"
                m_Types = New Dictionary(Of Long, CurrencyTypeData)
                For Each row As DataRow In da.GetDataTable(sql, If(Refresh, IZalleviaDataAction.DSLCacheSetting.RefreshData, IZalleviaDataAction.DSLCacheSetting.BaseTables)).Rows
                    m_Types(Number(row("ID"))) = New CurrencyTypeData(row)
                Next
            End If
            Dim result As CurrencyTypeData = Nothing
            m_Types.TryGetValue(CurrencyTypeID, result)
            Return result
        End Function
#End Region

    End Class

End Namespace
