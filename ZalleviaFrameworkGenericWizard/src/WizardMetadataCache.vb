' Holds one shared, lazily loaded cache of wizard metadata: a dataset of wizards, wizard pages and
' page process flows fetched by one stored procedure, plus Wizard objects built from its rows and
' kept by ID. Instance gives the single object. The indexer either returns a built wizard, builds
' one from the loaded dataset, or reloads the dataset first. A listener registered in the
' constructor calls Refresh on wizard-table messages, so the next lookup reloads. All shared state
' is guarded by one shared lock, and nested SyncLock on it from the same thread works because
' Monitor locks are re-entrant.
#Region " Imports "

Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement

#End Region

''' <summary>
''' Provides a convenient way to access meta data for Wizard Objects: Wizards, WizardPages
''' </summary>
Public Class WizardMetadataCache
    Private m_oApp As ZalleviaApplication
    Private m_oDA As DataAction
    Private m_oRepos As ZalleviaObjectRepository
    ''' <summary>
    ''' The single instance handed out by Instance.
    ''' </summary>
    Private Shared m_oWizardMetadataCache As WizardMetadataCache
    ''' <summary>
    ''' Shared lock used by Instance and by every member that reads or replaces m_ds or
    ''' m_colWizards.
    ''' </summary>
    Private Shared m_gate As New Object
    ''' <summary>
    ''' Nothing until the first load and again after Refresh; the indexer treats Nothing as the
    ''' signal to reload.
    ''' </summary>
    Private m_ds As DataSet
    ''' <summary>
    ''' Wizards already built from m_ds, keyed by wizard ID; cleared together with m_ds in Refresh.
    ''' </summary>
    Private m_colWizards As New Dictionary(Of Long, Wizard)
    Private WithEvents m_oListener As New ZalleviaMessage

    Public Sub New(ByVal Application As ZalleviaApplication)
        If Application Is Nothing Then
            Throw New ArgumentNullException("Application")
        End If
        m_oApp = Application
        ' The filter limits the listener to messages for the wizards table, and registering it
        ' with the global coordinator is what lets Refresh be triggered from outside.
        m_oListener.AddFilter(ENTITY_WIZARDS_TABLE)
        m_oApp.GlobalMessageCoordinator.RegisterListener(m_oListener)
    End Sub

    Public Overridable ReadOnly Property DataAction() As DataAction
        Get
            If m_oDA Is Nothing Then
                m_oDA = New DataAction(Application.UserCredentials)
            End If
            Return m_oDA
        End Get
    End Property

    Public Overridable ReadOnly Property Application() As ZalleviaApplication
        Get
            Return m_oApp
        End Get
    End Property

    Public Overridable ReadOnly Property ObjectRepository() As ZalleviaObjectRepository
        Get
            If m_oRepos Is Nothing Then
                m_oRepos = New ZalleviaObjectRepository(Application.UserCredentials)
            End If
            Return m_oRepos
        End Get
    End Property

    Private Sub m_oListener_MessageReceived(ByVal Subject As String, ByVal Body As String) Handles m_oListener.MessageReceived
        Try
            ' The body is read as fields separated by ";", and the ID is taken from the second
            ' field: for "x;42;y", nIndex is 2, nIndex2 is 5 and Mid$ reads 2 characters from
            ' position 3, giving "42". With no second ";", nIndex2 is 0, the length is negative
            ' and the resulting exception is published.
            Dim nIndex As Integer = InStr(Body, ";")
            If nIndex > 0 Then
                Dim lID As Long = -1
                Dim nIndex2 As Integer = InStr(nIndex + 1, Body, ";")
                Dim strTemp As String = Mid$(Body, nIndex + 1, nIndex2 - nIndex - 1)
                ' A non-numeric field leaves lID at -1, so no refresh happens.
                If IsNumeric(strTemp) Then
                    lID = CLng(strTemp)
                End If

                'Check if It is Wizard Obj
                ' if yes the refresh the wizard cache
                If lID > 0 AndAlso String.Compare(Subject.Trim(), ENTITY_WIZARDS_TABLE, True) = 0 Then
                    Refresh()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the global WizardMetadataCache object instance
    ''' </summary>
    ''' <remarks>This WizardMetadataCache will automatically be populated/loaded
    ''' the first time it is used.
    ''' </remarks>
    Public Shared ReadOnly Property Instance(ByVal Application As ZalleviaApplication) As WizardMetadataCache
        Get
            ' Double-checked locking: the unlocked test skips the lock once the instance exists,
            ' and the test inside the lock stops two threads from both creating it. The
            ' Application argument is used only on that first creation; later calls return the
            ' existing object whatever they pass.
            If m_oWizardMetadataCache Is Nothing Then
                SyncLock m_gate
                    If m_oWizardMetadataCache Is Nothing Then
                        m_oWizardMetadataCache = New WizardMetadataCache(Application)
                    End If
                End SyncLock
            End If
            Return m_oWizardMetadataCache
        End Get
    End Property

    Friend Overridable ReadOnly Property WizardsTable() As DataTable
        Get
            ' These three table names must match the names LoadWizardData gives the tables.
            Return m_ds.Tables(ENTITY_WIZARDS_TABLE)
        End Get
    End Property
    Friend Overridable ReadOnly Property WizardPagesTable() As DataTable
        Get
            Return m_ds.Tables(ENTITY_WIZARDS_TABLE & ".Zallevia.Framework.GenericWizard.WizardPages")
        End Get
    End Property
    Friend Overridable ReadOnly Property WizardPageProcessFlowsTable() As DataTable
        Get
            Return m_ds.Tables(ENTITY_WIZARDS_TABLE & ".Zallevia.Framework.GenericWizard.WizardPages.Zallevia.Framework.GenericWizard.ProcessFlows")
        End Get
    End Property

    Default Public Overridable ReadOnly Property Wizards(ByVal WizardID As Long, Optional ByVal RefreshCache As Boolean = False) As Wizard
        Get
            SyncLock m_gate
                ' A built wizard is reused unless a refresh is asked for; with the dataset loaded,
                ' an unbuilt wizard is built from its row.
                If Not (RefreshCache) AndAlso m_colWizards.ContainsKey(WizardID) Then
                    Return m_colWizards(WizardID)
                ElseIf Not RefreshCache And (Not m_ds Is Nothing) Then
                    Return LoadWizard(WizardID)
                End If
                ' Reached when there is no dataset or RefreshCache is True; after the reload the
                ' recursive call, with RefreshCache False, takes one of the two paths above.
                LoadWizardData()
                ' A failed reload leaves m_ds as Nothing: there is no wizard to give.
                If m_ds Is Nothing Then Return Nothing
                Return Wizards(WizardID)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Forces the metadata to be reloaded from the database
    ''' </summary>
    Public Overridable Sub Refresh()
        SyncLock m_gate
            ' Clearing both keeps built Wizard objects from outliving the dataset they were made
            ' from.
            m_ds = Nothing
            m_colWizards.Clear()
        End SyncLock
    End Sub

    Private Function LoadWizard(ByVal WizardID As Long, Optional ByVal Reloaded As Boolean = False) As Wizard
        Try
            SyncLock m_gate
                ' Rows.Find depends on the primary key set on the wizards table in LoadWizardData.
                Dim dr As DataRow = WizardsTable.Rows.Find(WizardID)
                If Not dr Is Nothing Then
                    Dim newWizard As New Wizard(dr, Me)
                    Me.m_colWizards.Add(WizardID, newWizard)
                    Return newWizard
                End If
                ' A missing row forces one database reload and a retry; still missing, it gives Nothing.
                If Reloaded Then Return Nothing
                LoadWizardData()
                Return LoadWizard(WizardID, True)
            End SyncLock
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function

    Protected Overridable Sub LoadWizardData(Optional ByVal RefreshDatabase As Boolean = True)
        Try
            SyncLock m_gate
                ' The procedure name is qualified with the base database registered for the
                ' wizards entity, using the database's default schema.
                Dim strSQL As String = Application.GetEntityBaseDatabase(ENTITY_WIZARDS_TABLE) & "..spGetWizardsAndOptions"
                If RefreshDatabase Then
                    ' Only this path renames the tables and sets keys; the returned tables arrive
                    ' by position as wizards, wizard pages, then process flows.
                    m_ds = DataAction.GetDataSet(strSQL, DataServices.IZalleviaDataAction.DSLCacheSetting.RefreshData)
                    ' name the tables in the dataset
                    m_ds.Tables(0).TableName = ENTITY_WIZARDS_TABLE
                    ' set the primary key for the tables
                    Dim colPK(1) As DataColumn
                    Dim colPK2(1) As DataColumn
                    Dim colPK3(1) As DataColumn
                    ' The key is one column, the record ID; table 2, the process flows, gets a
                    ' name but no key, so Rows.Find cannot be used on it.
                    colPK(0) = m_ds.Tables(0).Columns(CONST_WIZARD_RECORDID)
                    m_ds.Tables(0).PrimaryKey = colPK
                    colPK2(0) = m_ds.Tables(1).Columns(CONST_WIZARD_RECORDID)
                    m_ds.Tables(1).TableName = ENTITY_WIZARDS_TABLE & ".Zallevia.Framework.GenericWizard.WizardPages"
                    m_ds.Tables(1).PrimaryKey = colPK2
                    colPK3(0) = m_ds.Tables(2).Columns(CONST_WIZARD_RECORDID)
                    m_ds.Tables(2).TableName = ENTITY_WIZARDS_TABLE & ".Zallevia.Framework.GenericWizard.WizardPages.Zallevia.Framework.GenericWizard.ProcessFlows"
                Else
                    m_ds = DataAction.GetDataSet(strSQL, DataServices.IZalleviaDataAction.DSLCacheSetting.UseCache)
                End If
            End SyncLock
        Catch ex As Exception
            ' If GetDataSet fails, m_ds keeps its previous value, which is Nothing right after
            ' Refresh; Wizards then gives Nothing.
            ExceptionManager.Publish(ex)
        End Try

    End Sub

End Class
