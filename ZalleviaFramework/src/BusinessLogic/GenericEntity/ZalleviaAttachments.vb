Imports System.IO
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Namespace BusinessLogic.GenericEntity

    ''' <summary>What ZalleviaAttachments is doing when it reports progress.</summary>
    Public Enum AttachmentOperation
        Add
        Update
        Save
        Open
        Delete
    End Enum

    ''' <summary>The step of an operation that progress is reported for.</summary>
    Public Enum AttachmentSubOperation
        ReadFile
        WriteDatabase
        ReadDatabase
        WriteFile
    End Enum

    ''' <summary>A category of attachments (a row of the "Attachment Categories" entity) with its sub-categories.</summary>
    Public Class ZalleviaAttachmentCategory

#Region "Private Variables"
        Private ReadOnly m_lID As Long
        Private ReadOnly m_lParentID As Long
        Private m_sName As String
        Private m_sDescription As String
        Private m_bTrackVersions As Boolean
        Private ReadOnly m_Children As New ZalleviaAttachmentCategories
#End Region

#Region "Constructor"
        Public Sub New(ByVal ID As Long, ByVal ParentID As Long, ByVal Name As String, ByVal Description As String, ByVal TrackVersions As Boolean)
            m_lID = ID
            m_lParentID = ParentID
            Me.Name = Name
            Me.Description = Description
            Me.TrackVersions = TrackVersions
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property ID() As Long
            Get
                Return m_lID
            End Get
        End Property

        ''' <summary>The category it is in; -1 for a top-level category.</summary>
        Public ReadOnly Property ParentID() As Long
            Get
                Return m_lParentID
            End Get
        End Property

        Public Property Name() As String
            Get
                Return m_sName
            End Get
            Set(ByVal Value As String)
                m_sName = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_sDescription
            End Get
            Set(ByVal Value As String)
                m_sDescription = Value
            End Set
        End Property

        ''' <summary>Whether updating an attachment of the category keeps its earlier content.</summary>
        Public Property TrackVersions() As Boolean
            Get
                Return m_bTrackVersions
            End Get
            Set(ByVal Value As Boolean)
                m_bTrackVersions = Value
            End Set
        End Property

        Public ReadOnly Property Children() As ZalleviaAttachmentCategories
            Get
                Return m_Children
            End Get
        End Property
#End Region

    End Class

    Public Class ZalleviaAttachmentCategories
        Inherits List(Of ZalleviaAttachmentCategory)
    End Class

    ''' <summary>
    ''' The files attached to one record: read from the database, added from and saved to disk, opened with the program
    ''' the system has for them. Contents are kept as base64 text in the Attachments table; each operation reports its
    ''' progress through StatusUpdate.
    ''' </summary>
    Public Class ZalleviaAttachments

#Region "Events"
        ''' <summary>Raised as an operation on one file goes on; PercentComplete runs from 0 to 100.</summary>
        Public Event StatusUpdate(ByVal Operation As AttachmentOperation, ByVal SubOperation As AttachmentSubOperation, ByVal PercentComplete As Integer)
#End Region

#Region "Private Variables"
        Private Const ChunkSize As Integer = 65536
        Private ReadOnly m_App As ZalleviaApplication
        Private ReadOnly m_lEntityID As Long
        Private ReadOnly m_lRecordID As Long
        Private m_Attachments As DataTable
        Private m_lCategoryFilter As Long = -1
        ''' <summary>The arguments of the operation that Run is doing, for its Write method.</summary>
        Private m_sFilePath As String
        Private m_sDescription As String
        Private m_lAttachmentID As Long
#End Region

#Region "Constructor"
        Public Sub New(ByVal App As ZalleviaApplication, ByVal EntityName As String, ByVal RecordID As Long)
            m_App = App
            m_lEntityID = App.GetEntityID(EntityName)
            m_lRecordID = RecordID
            Refresh()
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The category that new attachments go into; -1 for none.</summary>
        Public Property CategoryFilter() As Long
            Get
                Return m_lCategoryFilter
            End Get
            Set(ByVal Value As Long)
                m_lCategoryFilter = Value
            End Set
        End Property

        ''' <summary>The record's attachments (without their contents), by name.</summary>
        Public ReadOnly Property Attachments As DataTable
            Get
                Return m_Attachments
            End Get
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>Reads the record's attachments again.</summary>
        Public Sub Refresh()
            m_Attachments = Query("SELECT ID, CategoryID, Name, Description, LocalFileName, BlobSize, DateCreated, WhoCreated, DateUpdated, WhoUpdated FROM " &
                                  ZalleviaGenericEntityBase.Source(Meta("Attachments")) & " WHERE EntityID = @EntityID AND RecordID = @RecordID ORDER BY Name",
                                  "@EntityID", m_lEntityID, "@RecordID", m_lRecordID)
        End Sub

        ''' <summary>The top-level categories, each with its sub-categories, by name.</summary>
        Public Function GetAllCategories() As ZalleviaAttachmentCategories
            Dim all As New Dictionary(Of Long, ZalleviaAttachmentCategory)
            Dim top As New ZalleviaAttachmentCategories
            For Each row As DataRow In Query("SELECT ID, ParentID, Name, Description, TrackVersions FROM " & ZalleviaGenericEntityBase.Source(Meta("Attachment Categories")) & " ORDER BY Name").Rows
                all(CLng(row("ID"))) = New ZalleviaAttachmentCategory(CLng(row("ID")), CLng(row("ParentID")), CStr(row("Name")), Convert.ToString(row("Description")), CBool(row("TrackVersions")))
            Next
            For Each category As ZalleviaAttachmentCategory In all.Values
                Dim parent As ZalleviaAttachmentCategory = Nothing
                If all.TryGetValue(category.ParentID, parent) Then parent.Children.Add(category) Else top.Add(category)
            Next
            Return top
        End Function

        ''' <summary>The attachments of a category; for -1 (the root), all the record's attachments.</summary>
        Public Function AttachmentsByCategory(ByVal CategoryID As Long) As DataRow()
            Return m_Attachments.Select(If(CategoryID = -1, "", "CategoryID = " & CategoryID), "Name")
        End Function

        ''' <summary>The name that a file is attached under: its name without the folder.</summary>
        Public Function GetFileNameFromFile(ByVal FullPath As String) As String
            Return Path.GetFileName(FullPath)
        End Function

        ''' <summary>Attaches a file to the record, in the category of CategoryFilter; False when it failed.</summary>
        Public Function AddAttachment(ByVal FilePath As String, ByVal Description As String) As Boolean
            m_sFilePath = FilePath
            m_sDescription = Description
            Return Run(AttachmentOperation.Add, AddressOf WriteNewAttachment)
        End Function

        ''' <summary>Replaces the attachment's content by the file's; a category that tracks versions keeps the earlier content.</summary>
        Public Function UpdateFile(ByVal AttachmentID As Long, ByVal FilePath As String) As Boolean
            m_lAttachmentID = AttachmentID
            m_sFilePath = FilePath
            Return Run(AttachmentOperation.Update, AddressOf WriteUpdatedFile)
        End Function

        ''' <summary>Deletes the attachment with its earlier versions.</summary>
        Public Function DeleteAttachment(ByVal AttachmentID As Long) As Boolean
            m_lAttachmentID = AttachmentID
            Return Run(AttachmentOperation.Delete, AddressOf WriteDeletion)
        End Function

        ''' <summary>Writes the attachment's content to the file; the path written, or "" when it failed.</summary>
        Public Function GetAttachmentFile(ByVal AttachmentID As Long, ByVal TargetPath As String) As String
            Try
                RaiseEvent StatusUpdate(AttachmentOperation.Save, AttachmentSubOperation.ReadDatabase, 0)
                Dim bytes() As Byte = Convert.FromBase64String(Convert.ToString(ReadAttachment(New DataAction(m_App.UserCredentials), AttachmentID)("Content")))
                Using file As New FileStream(TargetPath, FileMode.Create, FileAccess.Write)
                    For offset As Integer = 0 To bytes.Length - 1 Step ChunkSize
                        file.Write(bytes, offset, Math.Min(ChunkSize, bytes.Length - offset))
                        RaiseEvent StatusUpdate(AttachmentOperation.Save, AttachmentSubOperation.WriteFile, CInt(100L * Math.Min(offset + ChunkSize, bytes.Length) \ bytes.Length))
                    Next
                End Using
                Return TargetPath
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return ""
            End Try
        End Function

        ''' <summary>Saves the attachment in a temporary folder and opens it with the program the system has for it.</summary>
        Public Function OpenAttachment(ByVal AttachmentID As Long) As Boolean
            Try
                Dim rows() As DataRow = m_Attachments.Select("ID = " & AttachmentID)
                If rows.Length = 0 Then Return False
                Dim row As DataRow = rows(0)
                Dim folder As String = Path.Combine(Path.GetTempPath(), "Zallevia Attachments", AttachmentID.ToString())
                Directory.CreateDirectory(folder)
                Dim file As String = GetAttachmentFile(AttachmentID, Path.Combine(folder, CStr(row("Name"))))
                If file = "" Then Return False
                RaiseEvent StatusUpdate(AttachmentOperation.Open, AttachmentSubOperation.WriteFile, 100)
                ' Windows opens a document with the program registered for its type; the other systems' desktops with xdg-open.
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    Process.Start("xdg-open", """" & file & """")
                Else
                    Process.Start(New ProcessStartInfo(file) With {.UseShellExecute = True})
                End If
                Return True
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return False
            End Try
        End Function
#End Region

#Region "Helpers"

        Private Function Meta(ByVal EntityName As String) As EntityLevelMetaData
            Return m_App.Entity(EntityName).EntityMetaData
        End Function

        ''' <summary>The database of the attachment tables, as "db..".</summary>
        Private ReadOnly Property Database As String
            Get
                Return Meta("Attachments").BaseDatabase & ".."
            End Get
        End Property

        Private ReadOnly Property Who As String
            Get
                Return m_App.UserCredentials.SQLLogin
            End Get
        End Property

        Private Function Query(ByVal SQL As String, ByVal ParamArray NamesAndValues() As Object) As DataTable
            Return ZalleviaGenericEntityBase.Query(New DataAction(m_App.UserCredentials), SQL, NamesAndValues)
        End Function

        Private Function ReadAttachment(ByVal da As DataAction, ByVal AttachmentID As Long) As DataRow
            Dim dt As DataTable = ZalleviaGenericEntityBase.Query(da, "SELECT * FROM " & ZalleviaGenericEntityBase.Target(Meta("Attachments")) & " WHERE ID = @ID", "@ID", AttachmentID)
            If dt.Rows.Count = 0 Then Throw New ZalleviaGenericEntityException("There is no attachment " & AttachmentID & ".")
            Return dt.Rows(0)
        End Function

        ''' <summary>The file's content as base64 text, read in chunks with progress up to 50%.</summary>
        Private Function ReadFile(ByVal Operation As AttachmentOperation, ByVal FilePath As String, ByRef Size As Integer) As String
            Using file As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
                Dim bytes(CInt(file.Length) - 1) As Byte
                Size = bytes.Length
                Dim offset As Integer = 0
                RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.ReadFile, 0)
                Do While offset < bytes.Length
                    offset += file.Read(bytes, offset, Math.Min(ChunkSize, bytes.Length - offset))
                    RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.ReadFile, CInt(50L * offset \ bytes.Length))
                Loop
                Return Convert.ToBase64String(bytes)
            End Using
        End Function

        ''' <summary>Runs the writes of an operation in one transaction, then reads the attachments again; False when it failed.</summary>
        Private Function Run(ByVal Operation As AttachmentOperation, ByVal Work As Action(Of DataAction)) As Boolean
            Dim da As New DataAction(m_App.UserCredentials)
            Try
                da.BeginTransaction()
                Work(da)
                RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.WriteDatabase, 90)
                da.CommitTransaction()
            Catch ex As Exception
                If da.InTransaction() Then da.RollbackTransaction()
                ExceptionManager.Publish(ex)
                Return False
            End Try
            Refresh()
            RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.WriteDatabase, 100)
            Return True
        End Function

        ''' <summary>The writes of AddAttachment: the file of m_sFilePath, with m_sDescription, in the category of CategoryFilter.</summary>
        Private Sub WriteNewAttachment(ByVal da As DataAction)
            Dim filePath As String = m_sFilePath
            Dim description As String = m_sDescription
            Dim size As Integer
            Dim content As String = ReadFile(AttachmentOperation.Add, filePath, size)
            Dim now As Date = Date.Now
            ZalleviaGenericEntityBase.Query(da, "INSERT INTO " & ZalleviaGenericEntityBase.Target(Meta("Attachments")) &
                " (EntityID, RecordID, CategoryID, Name, Description, LocalFileName, BlobSize, Content, DateCreated, WhoCreated, DateUpdated, WhoUpdated)" &
                " VALUES (@EntityID, @RecordID, @CategoryID, @Name, @Description, @File, @Size, @Content, @Now, @Who, @Now, @Who)",
                "@EntityID", m_lEntityID, "@RecordID", m_lRecordID, "@CategoryID", CategoryFilter, "@Name", GetFileNameFromFile(filePath),
                "@Description", If(description, ""), "@File", filePath, "@Size", size, "@Content", content, "@Now", now, "@Who", Who)
        End Sub

        ''' <summary>The writes of UpdateFile: the content of m_sFilePath for the attachment m_lAttachmentID.</summary>
        Private Sub WriteUpdatedFile(ByVal da As DataAction)
            Dim attachmentID As Long = m_lAttachmentID
            Dim filePath As String = m_sFilePath
            Dim size As Integer
            Dim content As String = ReadFile(AttachmentOperation.Update, filePath, size)
            Dim old As DataRow = ReadAttachment(da, attachmentID)
            Dim category As DataTable = ZalleviaGenericEntityBase.Query(da, "SELECT TrackVersions FROM " & ZalleviaGenericEntityBase.Source(Meta("Attachment Categories")) & " WHERE ID = @ID", "@ID", CLng(old("CategoryID")))
            If category.Rows.Count > 0 AndAlso CBool(category.Rows(0)(0)) Then
                ZalleviaGenericEntityBase.Query(da, "INSERT INTO " & Database & "AttachmentVersions (AttachmentID, BlobSize, Content, DateUpdated, WhoUpdated) VALUES (@ID, @Size, @Content, @Date, @Who)",
                    "@ID", attachmentID, "@Size", old("BlobSize"), "@Content", old("Content"), "@Date", old("DateUpdated"), "@Who", old("WhoUpdated"))
            End If
            ZalleviaGenericEntityBase.Query(da, "UPDATE " & ZalleviaGenericEntityBase.Target(Meta("Attachments")) &
                " SET Content = @Content, BlobSize = @Size, LocalFileName = @File, DateUpdated = @Now, WhoUpdated = @Who WHERE ID = @ID",
                "@Content", content, "@Size", size, "@File", filePath, "@Now", Date.Now, "@Who", Who, "@ID", attachmentID)
        End Sub

        ''' <summary>The writes of DeleteAttachment: the attachment m_lAttachmentID with its earlier versions.</summary>
        Private Sub WriteDeletion(ByVal da As DataAction)
            ZalleviaGenericEntityBase.Query(da, "DELETE FROM " & Database & "AttachmentVersions WHERE AttachmentID = @ID; DELETE FROM " &
                ZalleviaGenericEntityBase.Target(Meta("Attachments")) & " WHERE ID = @ID", "@ID", m_lAttachmentID)
        End Sub

#End Region

    End Class

End Namespace
