' Exports Microsoft Project tasks to ClearQuest records, and imports user-selected ClearQuest
' records as new tasks. In each class, Act gathers the work and warns, without opening any dialog,
' when there is nothing to do. Otherwise it opens a frmProgress dialog with itself as Actor.
' OnStart walks the records, calling DoEvents and checking a cancel flag before each one, so the
' flag OnStop sets takes effect between records. Both classes save through ProjectProxy.Save only
' when a record or task was actually created.
Imports System.Windows.Forms

Public Class ClearQuestExporter

    Private mvarProjectProxy As ProjectProxy
    Private mvarProject As MSProject.Project
    ''' <summary>
    ''' Filled by Act and read by OnStart from index 1 to Count, so Act must run before OnStart.
    ''' </summary>
    Private mvarTasksToExport As Collection

    ''' <summary>
    ''' Reset at the start of every OnStart run, so a stop from an earlier run does not carry over.
    ''' </summary>
    Private mvarCancel As Boolean = False

    Public Sub New(ByVal proxy As ProjectProxy)
        MyBase.New()

        mvarProjectProxy = proxy
    End Sub

    Public Property ProjectProxy() As ProjectProxy
        Get
            Return mvarProjectProxy
        End Get
        Set(ByVal Value As ProjectProxy)
            mvarProjectProxy = Value
        End Set
    End Property


    ''' <summary>
    ''' Read through the proxy on every call, so it follows a proxy replaced through the
    ''' ProjectProxy setter.
    ''' </summary>
    Public ReadOnly Property Project() As MSProject.Project
        Get
            Project = mvarProjectProxy.Project
        End Get
    End Property

    Public Function Act()
        Dim msg As String

        mvarTasksToExport = mvarProjectProxy.FindTasksToExport
        ' Nothing and an empty collection both lead to the same warning, and neither opens the
        ' progress dialog.
        If mvarTasksToExport Is Nothing Then
            msg = I18N.ResStringFormatted("strExportNoTasksToExport")
            MsgBox(msg, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        If mvarTasksToExport.Count < 1 Then
            msg = I18N.ResStringFormatted("strExportNoTasksToExport")
            MsgBox(msg, MsgBoxStyle.Exclamation)
            Exit Function
        End If

        Dim frm As frmProgress

        frm = New frmProgress()
        frm.Text = I18N.ResString("strExportMenu")
        frm.Actor = Me
        ' Only the verbose option is shown; the three direction buttons are hidden, because the
        ' direction is fixed to export.
        frm.cbxVerbose.Visible = True
        frm.rbtnBoth.Visible = False
        frm.rbtnCQOnly.Visible = False
        frm.rbtnMSPOnly.Visible = False
        frm.ShowDialog()
    End Function

    Public Function OnStart(ByVal frm As frmProgress)
        Dim i As Integer
        Dim savedCursor As Cursor

        Dim entity As ClearQuestOleServer.OAdEntity

        Dim task As New TaskProxy
        Dim session As ClearQuestOleServer.Session

        session = mvarProjectProxy.Session
        Dim changesMade As Boolean = False

        mvarCancel = False
        savedCursor = frm.Cursor
        frm.Cursor = Cursors.WaitCursor

        frm.progress.Minimum = 0
        ' With Maximum equal to Count and Value set to i, the bar reaches its end on the last
        ' task.
        frm.progress.Maximum = mvarTasksToExport.Count

        ' Any error ends the run at Failed, which still saves the records committed before it.
        On Error GoTo Failed
        For i = 1 To mvarTasksToExport.Count
            System.Windows.Forms.Application.DoEvents()
            If mvarCancel Then Exit For

            frm.progress.Value = i

            task = mvarTasksToExport.Item(i)

            ' An empty CQEntityID means the task has no record yet; any other value is checked
            ' against ClearQuest instead of being exported again.
            If task.CQEntityID <> "" Then

                ' Attach to the task linked to the CQ Entity

                On Error Resume Next

                ' Cleared first, so a failed lookup leaves entity as Nothing rather than an
                ' earlier task's record.
                entity = Nothing
                entity = session.GetEntity(task.CQEntityDef, task.CQEntityID)

                On Error GoTo Failed

                If Not entity Is Nothing Then

                    ' The associated entity has still not been deleted

                    entity.Reload()
                    frm.LogMessage(I18N.ResStringFormatted("strExportTaskAlreadyLinked", task.Task.Name, task.CQEntityID), False)
                Else
                    frm.LogMessage(I18N.ResStringFormatted("strExportTaskAlreadyLinkedBroken", task.Task.Name, task.CQEntityID), False)
                    ' Clearing both fields unlinks the task, so the next export creates a new
                    ' record for it.
                    task.CQEntityID = ""
                    task.CQEntityDef = ""
                End If
            Else
                frm.LogMessage(I18N.ResStringFormatted("strExportCreatingRecord", task.Task.ID, task.Task.Name), False)

                ' If no entity can be built, the failure is logged and the loop goes on to the
                ' next task.
                If Not task.BuildEntity Then
                    frm.LogMessage(I18N.ResStringFormatted("strExportUnableToCreateEntity", _
                        task.CQEntityDef, task.Task.ID, task.Task.Name), False)
                Else
                    ' Fields are pushed into the entity and the data is packed before the commit,
                    ' so the commit sends the task's current values.
                    task.PushToCQ(frm)
                    task.PackCQData(False)
                    If task.CommitEntity(frm, True) Then
                        ' The stored display name becomes the link, so the next export takes the
                        ' already-linked branch for this task.
                        task.CQEntityID = task.Entity.GetDisplayName()
                        changesMade = True
                    Else
                        ' On a failed commit the packed data is dropped, so no half-made link data
                        ' stays on the task.
                        task.CQData = ""
                    End If

                End If

            End If


        Next

        ' Saves only when a new record was committed. Unlinking broken tasks alone does not
        ' trigger a save. An error ends the run here too, so committed records keep their links.
SaveChanges:
        If changesMade Then mvarProjectProxy.Save("strSave", "strExportSave")

GoHere:
        frm.Cursor = savedCursor
        Exit Function

Failed:
        frm.LogMessage(I18N.ResStringFormatted("errExportError", Err.Number, Err.Description), False)
        ' Any error raised later by Save or by the cursor reset is skipped, rather than ending the
        ' function.
        On Error Resume Next
        Err.Clear()
        GoTo SaveChanges

    End Function

    ''' <summary>
    ''' Only raises the flag; the loop checks it after DoEvents and stops before its next record.
    ''' </summary>
    Public Function OnStop(ByVal frm As frmProgress)
        mvarCancel = True
    End Function

End Class

Public Class ClearQuestImporter

    Private mvarProjectProxy As ProjectProxy
    Private mvarProject As MSProject.Project
    ''' <summary>
    ''' Keyed by the linked record's display name and filled once in Act. Tasks created during this
    ''' run are therefore not in it.
    ''' </summary>
    Private mvarLinkedTasks As Hashtable
    ''' <summary>
    ''' Indexed from 0, as the loop in OnStart reads it.
    ''' </summary>
    Private mvarSelectedEntities As CCINTSVRLib.AssociatedEntities

    Private mvarCancel As Boolean = False

    Public Sub New(ByVal prxy As ProjectProxy)
        MyBase.New()

        Me.ProjectProxy = prxy
        ' Cached once at construction, unlike the exporter, which reads Project through the proxy
        ' each time.
        Project = prxy.Project
    End Sub

    Public Property ProjectProxy() As ProjectProxy
        Get
            Return mvarProjectProxy
        End Get
        Set(ByVal Value As ProjectProxy)
            mvarProjectProxy = Value
        End Set
    End Property

    Public Property Project() As MSProject.Project
        Get
            Project = mvarProject
        End Get
        Set(ByVal Value As MSProject.Project)
            mvarProject = Value
        End Set
    End Property

    Public Sub Act()
        Dim txt As String

        mvarLinkedTasks = mvarProjectProxy.FindLinkedTasks(False)

        mvarSelectedEntities = ClearQuestInterface.GetEntitiesForImport(mvarProjectProxy.CQSession)
        ' Nothing ends Act without a message; an empty selection shows a warning.
        If mvarSelectedEntities Is Nothing Then Exit Sub

        If mvarSelectedEntities.Count = 0 Then
            txt = I18N.ResStringFormatted("strNoRecordsSelected")
            MsgBox(txt, MsgBoxStyle.Exclamation, I18N.ResString("strAppName"))
            Exit Sub
        End If

        Dim frm As frmProgress

        frm = New frmProgress()
        frm.Text = I18N.ResString("strImportMenu")
        frm.Actor = Me
        frm.cbxVerbose.Visible = True
        frm.rbtnBoth.Visible = False
        frm.rbtnCQOnly.Visible = False
        frm.rbtnMSPOnly.Visible = False
        frm.ShowDialog()

    End Sub

    Public Function OnStart(ByVal frm As frmProgress)
        Dim i As Integer
        Dim savedCursor As Cursor

        Dim picked As ClearQuestOleServer.OAdEntity
        Dim entity As ClearQuestOleServer.OAdEntity

        Dim TP As TaskProxy
        Dim session As ClearQuestOleServer.Session

        session = mvarProjectProxy.Session
        Dim changesMade As Boolean = False

        mvarCancel = False
        savedCursor = frm.Cursor
        frm.Cursor = Cursors.WaitCursor

        frm.progress.Minimum = 0
        frm.progress.Maximum = mvarSelectedEntities.Count

        ' Any error ends the whole run at Failed, so the records after it are not imported.
        On Error GoTo Failed

        ' The selection is 0-based, so the bar shows i + 1.
        For i = 0 To mvarSelectedEntities.Count - 1
            System.Windows.Forms.Application.DoEvents()
            If mvarCancel Then Exit For

            frm.progress.Value = i + 1

            picked = mvarSelectedEntities.Item(i)
            ' Fetches each picked record again from the session, by entity type and display name,
            ' before it is used.
            entity = session.GetEntity(picked.GetEntityDefName, picked.GetDisplayName)

            ' A record already tied to a task is logged with that task's name and skipped. No
            ' second task is created for it.
            If mvarLinkedTasks.ContainsKey(entity.GetDisplayName) Then
                frm.LogMessage(I18N.ResStringFormatted("strImportRecordAlreadyLinked", _
                    entity.GetDisplayName, mvarLinkedTasks.Item(entity.GetDisplayName).Name), False)
            Else
                TP = New TaskProxy
                TP.Init(mvarProjectProxy, entity.GetEntityDefName)
                Import(frm, entity, TP)
                ' Set whether or not Import created a task, because Import reports no result here.
                changesMade = True
            End If
        Next

        ' Parents are applied after the loop, so a child finds its parent's task whichever was
        ' imported first.
        mvarProjectProxy.ApplyParentChildRelationships()

        If changesMade Then mvarProjectProxy.Save("strSave", "strImportSave")

GoHere:
        frm.Cursor = savedCursor
        Exit Function

Failed:
        ' Logged before On Error Resume Next, which clears Err.
        frm.LogMessage(I18N.ResStringFormatted("errImportError", Err.Number, Err.Description), False)
        On Error Resume Next
        Err.Clear()
        ' Unlike the exporter, this jumps past ApplyParentChildRelationships and Save. Tasks
        ' created before the error are therefore not saved by this run.
        GoTo GoHere

    End Function

    Public Function OnStop(ByVal frm As frmProgress)
        mvarCancel = True
    End Function

    ''' <summary>
    ''' Works only when CreateTaskForEntity succeeds. It prepares the task, moves it to the top
    ''' outline level, pulls the record's fields, then packs the data.
    ''' </summary>
    Public Function Import(ByVal frm As frmProgress, ByVal entity As ClearQuestOleServer.OAdEntity, ByVal TP As TaskProxy)

        If TP.CreateTaskForEntity(entity) Then
            TP.PrepareForDataExchange()
            ' Outdents one level at a time until the level is 1. For example, a task created at
            ' level 3 takes two outdents.
            While TP.Task.OutlineLevel > 1
                TP.Task.OutlineOutdent()
            End While

            TP.PullFromCQ(frm)
            TP.PackCQData(True)
        End If
    End Function

End Class
