Imports System.IO

Namespace BoundControls
    ''' <summary>
    ''' Images contains static methods for retrieving the streams for the individual images.
    ''' </summary>
    ''' <remarks>
    ''' The Stream returned by these methods should never be disposed or modified.  It should
    ''' be sent directly to an image object (which copies the contents of the stream).
    ''' </remarks>
    Friend NotInheritable Class Images

#Region " State Properties "

        ''' <summary>
        ''' One stream per image, shared by every caller and loaded on first access. Each stays
        ''' Nothing until then.
        ''' </summary>
        Shared m_oDateTime, m_oEmail, m_oFile, m_oFolder, m_oRepository, m_oWeburl As Stream

#End Region

#Region " Locks "

        ''' <summary>
        ''' Each image has its own lock, so loading one resource never waits on another.
        ''' </summary>
        Shared m_oDateTimeLock As New Object, m_oEmailLock As New Object, m_oFileLock As New Object, m_oFolderLock As New Object, m_oRepositoryLock As New Object, m_oWeburlLock As New Object

#End Region

        ''' <summary>
        ''' The outer check skips locking once a stream is loaded. The inner check stops two threads
        ''' that both passed the outer one from loading twice. Stream is ByRef so the loaded value
        ''' lands in the shared field.
        ''' </summary>
        Private Shared Sub GetStream(ByVal File As String, ByRef Lock As Object, ByRef Stream As Stream)
            If Stream Is Nothing Then
                'This double check protects a race condition:
                SyncLock Lock
                    If Stream Is Nothing Then
                        ' The name is the prefix plus the file, for example
                        ' "Zallevia.Framework.WindowsControls.email.bmp", and must match the
                        ' embedded name exactly. If no such resource exists, Nothing comes back
                        ' and the field stays Nothing, so every later call tries again.
                        Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Zallevia.Framework.WindowsControls." & File)
                    End If
                End SyncLock
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when the resource is not embedded.
        ''' </summary>
        Friend Shared ReadOnly Property DateTime() As Stream
            Get
                GetStream("datetime.bmp", m_oDateTimeLock, m_oDateTime)
                Return m_oDateTime
            End Get
        End Property

        Friend Shared ReadOnly Property Email() As Stream
            Get
                GetStream("email.bmp", m_oEmailLock, m_oEmail)
                Return m_oEmail
            End Get
        End Property

        Friend Shared ReadOnly Property File() As Stream
            Get
                GetStream("file.bmp", m_oFileLock, m_oFile)
                Return m_oFile
            End Get
        End Property

        Friend Shared ReadOnly Property Folder() As Stream
            Get
                GetStream("folder.bmp", m_oFolderLock, m_oFolder)
                Return m_oFolder
            End Get
        End Property

        Friend Shared ReadOnly Property Repository() As Stream
            Get
                GetStream("repository.bmp", m_oRepositoryLock, m_oRepository)
                Return m_oRepository
            End Get
        End Property

        Friend Shared ReadOnly Property Weburl() As Stream
            Get
                GetStream("weburl.bmp", m_oWeburlLock, m_oWeburl)
                Return m_oWeburl
            End Get
        End Property
    End Class

End Namespace
