' Synchronizes each project task linked to a ClearQuest record with that record, driven by a
' progress dialog. Act collects the linked tasks into a shared table and shows the dialog with
' direction and verbose options, passing itself as the dialog's Actor. OnStart walks that table,
' and OnStop sets a cancel flag that OnStart checks before each task. Act must run before OnStart,
' since OnStart reads the table and its count.
Option Explicit On
Imports System.Collections

''
'' Class to interpret the rules and execute the synchronization
''

Public Class ClearQuestSynchronizer

#Region " Member Declarations "
    Private mvarProjectProxy As ProjectProxy
    Private mvarProject As MSProject.Project
    Private mvarLinkedTasks As Hashtable
    Private mvarCancel As Boolean = False
#End Region

#Region " Constructor "
    Public Sub New(ByVal proxy As ProjectProxy)
        mvarProjectProxy = proxy
    End Sub
#End Region

#Region " Public Properties "
    Public Property ProjectProxy() As ProjectProxy
        Get
            ProjectProxy = mvarProjectProxy
        End Get
        Set(ByVal Value As ProjectProxy)
            mvarProjectProxy = Value
            ' Also copies the proxy's project, which the constructor does not do.
            Me.Project = Value.Project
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
#End Region

#Region " Interface - Public Sub Act "
    Public Function Act()
        ' Each Act rebuilds the table, so tasks linked since an earlier run are included.
        mvarLinkedTasks = mvarProjectProxy.FindLinkedTasks(True)
        Dim progress As New frmProgress

        progress.Text = I18N.ResString("strSynchronizeMenu")
        progress.Actor = Me

        progress.cbxVerbose.Visible = True
        progress.rbtnBoth.Visible = True
        progress.rbtnCQOnly.Visible = True
        progress.rbtnMSPOnly.Visible = True

        progress.ShowDialog()

    End Function
#End Region

#Region " Interface - Public Sub OnStart "
    Public Function OnStart(ByVal frm As frmProgress)
        Dim ordinal As Integer
        Dim task As MSProject.Task
        Dim taskproxy As TaskProxy = New TaskProxy
        Dim direction As Integer = CQMSPInt.TaskProxy.SYNCH_BIDIRECTIONAL
        Dim cursor As System.Windows.Forms.Cursor

        '
        ' Initialization
        '

        frm.rbtnBoth.Enabled = False
        ' The direction choices are locked for the rest of the run, so one direction applies to
        ' every task.
        frm.rbtnCQOnly.Enabled = False
        frm.rbtnMSPOnly.Enabled = False

        ' Cleared so that a stop from an earlier run does not end this one at once.
        mvarCancel = False

        cursor = frm.Cursor
        frm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        frm.progress.Minimum = 0
        ' Each processed task advances the bar by one, so the last task sets it to Count.
        frm.progress.Maximum = mvarLinkedTasks.Count

        ' Bidirectional unless one of the one-way options is checked.
        If frm.rbtnCQOnly.Checked Then
            direction = CQMSPInt.TaskProxy.SYNCH_TO_CLEARQUEST ' no data to MSP
        ElseIf frm.rbtnMSPOnly.Checked Then
            direction = CQMSPInt.TaskProxy.SYNCH_TO_MSPROJECT ' no data to ClearQuest
        End If


        For Each task In mvarLinkedTasks.Values
            Dim Query As Object
            Dim Filter As Object
            Dim RS As Object
            Dim r As Integer
            '
            ' Determine the task summary mode
            '

            System.Windows.Forms.Application.DoEvents()

            ' The DoEvents just before lets a stop click reach OnStop, so a cancel takes effect
            ' between tasks, never in the middle of one.
            If (mvarCancel = True) Then
                Exit For
            End If

            ordinal = ordinal + 1
            frm.progress.Value = ordinal

            taskproxy = New TaskProxy(task, mvarProjectProxy)

            ' From here on, an error in this task jumps to NextTask, where it is logged and the
            ' task is skipped.
            On Error GoTo NextTask
            '
            ' We don't create the task entity here
            ' Try to load it
            '
            Query = CType(mvarProjectProxy.Session, ClearQuestOleServer.IOAdSession).BuildQuery(taskproxy.CQEntityDef)

            ' The query checks that a record with this entity ID exists before GetEntity is
            ' called.
            Query.BuildField("id")
            Filter = Query.BuildFilterOperator(2)
            Filter.BuildFilter("id", 1, taskproxy.CQEntityID)
            RS = CType(mvarProjectProxy.Session, ClearQuestOleServer.IOAdSession).BuildResultSet(Query)
            RS.Execute()
            r = RS.MoveNext
            ' Unless MoveNext returns 1 the record is treated as not found, and the jump reaches
            ' NextTask with no error set, so nothing is reverted there.
            If r <> 1 Then
                'Not loaded - some sort of error condition has been reported earlier
                '  at the session level (could not find record).
                frm.LogMessage(I18N.ResStringFormatted( _
                    "errNotsyncronize", taskproxy.CQEntityID), False)
                GoTo NextTask
            End If

            taskproxy.Entity = CType(mvarProjectProxy.Session, ClearQuestOleServer.IOAdSession).GetEntity( _
                taskproxy.CQEntityDef, taskproxy.CQEntityID)

            taskproxy.Init(Nothing, "")

            '
            ' Just do it
            '

            taskproxy.PrepareForDataExchange()

            ' For any direction that can write to ClearQuest, the record must first open for edit;
            ' it is committed only if synchronizing succeeded and changed it, and is reverted
            ' otherwise, so no edit stays open.
            If direction <> CQMSPInt.TaskProxy.SYNCH_TO_MSPROJECT AndAlso taskproxy.EditEntity() Then
                If taskproxy.Synchronize(frm, direction) Then
                    If taskproxy.CQChanged Then
                        taskproxy.CommitEntity(frm, False)
                    Else
                        taskproxy.RevertEntity()
                    End If
                Else
                    taskproxy.RevertEntity()
                End If
                taskproxy.PackCQData(False)
            ElseIf direction = CQMSPInt.TaskProxy.SYNCH_TO_MSPROJECT Then
                ' Project-only runs synchronize without opening the record for edit.
                taskproxy.Synchronize(frm, direction)
                taskproxy.PackCQData(False)
            Else
                ' Reached when EditEntity fails for a direction that needs it.
                frm.LogMessage(I18N.ResStringFormatted("errUnableToEditRecord", _
                    taskproxy.Entity.GetDisplayName()), False)
                taskproxy.RevertEntity()
            End If

NextTask:
            ' An error that jumped here is logged, and a record it left open for edit is reverted.
            If Err.Number <> 0 Then
                frm.LogMessage(I18N.ResStringFormatted("errSynchronizeError", taskproxy.CQEntityID, Err.Number, Err.Description), False)
                taskproxy.RevertEntity()
            End If
            ' Clears an error that jumped here, so the handler also catches a later task's error.
            On Error GoTo -1
        Next

        'Apply parallel, and mark holders if tasks removed
        mvarProjectProxy.ApplyParentChildRelationships()

        ' Restored after the relationships pass, which runs even when the loop ended by cancel.
        frm.Cursor = cursor
    End Function
#End Region

#Region " Interface - Public Sub OnStop "
    Public Function OnStop(ByVal frm As frmProgress)
        ' Only sets the flag, so the task in progress still finishes.
        mvarCancel = True
    End Function
#End Region

End Class
