Namespace ExceptionManagement

    ''' <summary>Publishes (logs) exceptions, and shows them to the user where asked.</summary>
    Public NotInheritable Class ExceptionManager

#Region " Constructor "
        Private Sub New()
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>Writes the exception to the trace log; never throws.</summary>
        Public Shared Sub Publish(ByVal ex As Exception)
            Try
                Trace.TraceError("{0:u} {1}", Date.Now, ex)
            Catch
            End Try
        End Sub

        ''' <summary>Publishes the exception and shows its message to the user.</summary>
        Public Shared Sub PublishAndDisplayException(ByVal Owner As Object, ByVal ex As Exception)
            Publish(ex)
            MessageBox.Show(TryCast(Owner, IWin32Window), ex.Message, MessageBoxCaption(Owner), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        ''' <summary>The caption for message boxes: the owner's form text, else the program's name.</summary>
        Public Shared Function MessageBoxCaption(ByVal Owner As Object) As String
            Dim f As Form = TryCast(Owner, Form)
            If f Is Nothing Then
                Dim c As Control = TryCast(Owner, Control)
                If c IsNot Nothing Then f = c.FindForm()
            End If
            If f IsNot Nothing AndAlso f.Text <> "" Then Return f.Text
            Return System.Windows.Forms.Application.ProductName
        End Function
#End Region

    End Class

    ''' <summary>Base of the framework's own exceptions.</summary>
    <Serializable()>
    Public Class BaseApplicationException
        Inherits Exception

#Region " Private Variables "
        Private ReadOnly m_AdditionalInformation As New Specialized.NameValueCollection()
#End Region

#Region " Properties "
        ''' <summary>Named details that go with the exception when it is published.</summary>
        Public ReadOnly Property AdditionalInformation() As Specialized.NameValueCollection
            Get
                Return m_AdditionalInformation
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New()
        End Sub

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

    End Class

End Namespace
