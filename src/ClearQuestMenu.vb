' Builds a ClearQuest popup under the host's Tools menu with Synchronize, Export and Import
' buttons and an Admin submenu holding Mapping, Update and Link, and routes their Click events to
' handlers here. CreateClearQuestMenu must run first, because it stores the application that
' CreateMenuButton and every handler use. DestroyClearQuestMenu drops those references at
' shutdown. Each action handler wraps the active project in a ProjectProxy, checks its file
' format, links to ClearQuest when there is no connection and no link data, and then runs the
' matching actor or dialog. A runtime error in any handler ends in ReportError.
Option Explicit On


Module ClearQuestMenu
    Private mvarApp As MSProject.Application
    ''' <summary>
    ''' The same host object as mvarApp, kept untyped for LinkToClearQuest and
    ''' UpdateRecordTypesFromClearQuest.
    ''' </summary>
    Private mvarLateBindingApp As Object

    ''' <summary>
    ''' WithEvents keeps each button's Click wired to its handler below for as long as the field
    ''' holds it, and setting a field to Nothing detaches it.
    ''' </summary>
    Private WithEvents btnSynchronize As Office.CommandBarButton
    Private WithEvents btnExport As Office.CommandBarButton
    Private WithEvents btnImport As Office.CommandBarButton
    Private WithEvents btnMapping As Office.CommandBarButton
    Private WithEvents btnUpdate As Office.CommandBarButton
    Private WithEvents btnLink As Office.CommandBarButton

    Public Function CreateClearQuestMenu(ByVal Application As Object, ByVal AddInInst As Object)
        On Error Resume Next

        ' Only the first call stores the application, and later calls keep the earlier one.
        If mvarApp Is Nothing Then
            mvarApp = CType(Application, MSProject.Application)
            mvarLateBindingApp = Application
        End If

        Dim bar As Office.CommandBar
        Dim popupNewButton As Office.CommandBarPopup
        Dim popupOldButton As Office.CommandBarPopup
        Dim popupAdminButton As Office.CommandBarPopup
        Dim prog As String

        On Error Resume Next
        '
        ' Delete the old CQ menu
        '

        bar = mvarApp.CommandBars.Item(I18N.ResString("strToolsMenu"))
        ' Falls back to the English bar name when the localized Tools bar name is not found.
        If bar Is Nothing Then bar = mvarApp.CommandBars.Item("Tools")
        ' Removing any earlier popup tagged ClearQuest keeps repeated calls from stacking
        ' duplicate menus.
        popupOldButton = CType(bar.FindControl(, , "ClearQuest"), Office.CommandBarPopup)
        If Not popupOldButton Is Nothing Then
            popupOldButton.Delete()
        End If

        '
        ' Attach a new menu for ClearQuest
        '

        popupNewButton = CType(bar.Controls.Add( _
            Office.MsoControlType.msoControlPopup, , , , True), Office.CommandBarPopup)

        ' The popup was added with Temporary set to True, so the host does not keep it after it
        ' closes.
        popupNewButton.Caption = I18N.ResString("strClearQuestMenu")
        popupNewButton.Tag = "ClearQuest"
        ' Used as each button's OnAction, in the !<ProgId> form that names this add-in.
        prog = "!<" & AddInInst.ProgId & ">"

        btnSynchronize = CreateMenuButton(popupNewButton, _
            I18N.ResString("strSynchronizeMenu"), prog, "ClearQuestSynchronize")

        btnExport = CreateMenuButton(popupNewButton, _
            I18N.ResString("strExportMenu"), prog, "ClearQuestExport")

        btnImport = CreateMenuButton(popupNewButton, _
            I18N.ResString("strImportMenu"), prog, "ClearQuestImport")

        ' Looked up by tag in the new popup's bar, and normally absent because the popup was just
        ' created, so the submenu is added.
        popupAdminButton = CType(popupNewButton.CommandBar.FindControl( _
            Office.MsoControlType.msoControlPopup, , "ClearQuestAdmin"), Office.CommandBarPopup)
        If popupAdminButton Is Nothing Then
            popupAdminButton = CType(popupNewButton.CommandBar.Controls.Add( _
                Office.MsoControlType.msoControlPopup, , , , True), Office.CommandBarPopup)

            popupAdminButton.Caption = I18N.ResString("strAdminMenu")
            popupAdminButton.Tag = "ClearQuestAdmin"
        End If

        btnMapping = CreateMenuButton(popupAdminButton, _
            I18N.ResString("strMappingMenu"), prog, "ClearQuestMapping")

        btnUpdate = CreateMenuButton(popupAdminButton, _
            I18N.ResString("strUpdateMenu"), prog, "ClearQuestUpdate")

        btnLink = CreateMenuButton(popupAdminButton, _
            I18N.ResString("strLinkMenu"), prog, "ClearQuestLink")

    End Function

    Public Function DestroyClearQuestMenu(ByVal Application As Object, ByVal AddInInst As Object)
        ' Only references are released here, and the controls, added as temporary, are not
        ' deleted.
        btnSynchronize = Nothing
        btnImport = Nothing
        btnExport = Nothing
        btnLink = Nothing
        btnMapping = Nothing
        btnUpdate = Nothing

        mvarLateBindingApp = Nothing
        mvarApp = Nothing
    End Function

    Private Function GetMenuItem(ByVal T As String, ByVal C As String) As Office.CommandBarPopup
        On Error Resume Next
        ' Any failure, such as a missing bar or control, leaves the result Nothing because of
        ' Resume Next.
        GetMenuItem = CType(mvarApp.CommandBars(T).Controls(C), Office.CommandBarPopup)
    End Function

    Private Function CreateMenuButton(ByVal parent As Office.CommandBarPopup, _
        ByVal caption As String, ByVal action As String, ByVal tag As String) As _
        Office.CommandBarButton
        Dim ctrlList As Office.CommandBarControls
        Dim ctrlButton As Office.CommandBarButton

        ' FindControls searches every command bar for buttons with this tag, so a button left from
        ' an earlier run is reused where it sits instead of a second one being added under parent;
        ' both Nothing and an empty result lead to a new button.
        ctrlList = mvarApp.CommandBars.FindControls(Office.MsoControlType.msoControlButton, , tag)
        If ctrlList Is Nothing Then
            ctrlButton = CType(parent.Controls.Add(Office.MsoControlType.msoControlButton, , , , True), _
                Office.CommandBarButton)
        Else
            If ctrlList.Count = 0 Then
                ctrlButton = CType( _
                    parent.Controls.Add(Office.MsoControlType.msoControlButton, , , , True), _
                    Office.CommandBarButton)
            Else
                ' Takes the first match, since these collections are 1-based.
                ctrlButton = CType(ctrlList.Item(1), Office.CommandBarButton)
            End If
        End If
        ' Caption, action and tag are set even on a reused button, so it shows the current
        ' language and ProgId.
        ctrlButton.Caption = caption
        ctrlButton.OnAction = action
        ctrlButton.Tag = tag

        CreateMenuButton = ctrlButton
    End Function

    Private Sub btnSynchronize_Click(ByVal ctrl As Office.CommandBarButton, _
        ByRef CancelDefault As Boolean) Handles btnSynchronize.Click
        On Error GoTo ErrorHandler
        Dim ProjProxy As ProjectProxy
        Dim sync As ClearQuestSynchronizer
        ' ActiveProject is read on every click, so the handler works on whichever project is
        ' active now.
        ProjProxy = New ProjectProxy(mvarApp.ActiveProject)
        If ProjProxy.ValidateFileFormatVersion Then

            '
            ' Attach the project proxy to the actor
            '

            sync = New ClearQuestSynchronizer(ProjProxy)

            '
            ' Do the work
            '
            ' Reestablish CQ connect if necessary
            '
            If Not ProjProxy.Connected Then
                ' When the project is not connected but has link data, the handler stops silently;
                ' only a project without link data gets linked.
                If ProjProxy.HasLinkData Then
                    Exit Sub
                End If
                LinkToClearQuest(mvarLateBindingApp, ProjProxy)
                ' And evaluates both sides, and the actor runs only if linking left the proxy both
                ' connected and holding link data.
                If ProjProxy.Connected And ProjProxy.HasLinkData Then

                    '
                    ' Reattach the project proxy to the actor
                    '

                    sync.ProjectProxy = ProjProxy
                Else
                    'Not logged in or some other abnormal condition, so stop
                    'Don't give corrective advice in menu, since they may just want to edit in MSP
                    Exit Sub
                End If
            End If
            ' Reached when already connected, or after a successful link has handed the updated
            ' proxy to the actor.
            sync.Act()
        End If

        ' Exit Sub keeps the normal path from falling into ReportError.
        Exit Sub
ErrorHandler:
        ReportError()
    End Sub

    Private Sub btnExport_Click(ByVal ctrl As Office.CommandBarButton, _
        ByRef CancelDefault As Boolean) Handles btnExport.Click
        On Error GoTo ErrorHandler
        Dim ProjProxy As ProjectProxy
        Dim exporter As ClearQuestExporter

        ProjProxy = New ProjectProxy(mvarApp.ActiveProject)
        ' Export follows the same connect-or-link sequence as Synchronize before running the
        ' exporter.
        If ProjProxy.ValidateFileFormatVersion Then
            exporter = New ClearQuestExporter(ProjProxy)

            'Check for proper linkage, and offer to select ClearQuest repository
            ' if necessary
            If Not ProjProxy.Connected Then
                If ProjProxy.HasLinkData Then
                    Exit Sub
                End If
                LinkToClearQuest(mvarLateBindingApp, ProjProxy)
                If ProjProxy.Connected And ProjProxy.HasLinkData Then
                    exporter.ProjectProxy = ProjProxy
                Else
                    'Not logged in or some other abnormal condition, so stop
                    'Don't give corrective advice in menu, since they may just want to edit in MSP
                    Exit Sub
                End If
            End If
            exporter.Act()
        End If

        Exit Sub
ErrorHandler:
        ReportError()
    End Sub

    Private Sub btnImport_Click(ByVal ctrl As Office.CommandBarButton, _
        ByRef CancelDefault As Boolean) Handles btnImport.Click
        On Error GoTo ErrorHandler
        Dim ProjProxy As ProjectProxy
        Dim Importer As ClearQuestImporter

        ProjProxy = New ProjectProxy(mvarApp.ActiveProject)
        If ProjProxy.ValidateFileFormatVersion Then
            Importer = New ClearQuestImporter(ProjProxy)

            'Check for proper linkage, and offer to select ClearQuest repository
            ' if necessary
            If Not ProjProxy.Connected Then
                If ProjProxy.HasLinkData Then
                    Exit Sub
                End If
                LinkToClearQuest(mvarLateBindingApp, ProjProxy)
                If ProjProxy.Connected And ProjProxy.HasLinkData Then
                    Importer.ProjectProxy = ProjProxy
                Else
                    'Not logged in or some other abnormal condition, so stop
                    Exit Sub
                End If
            End If
            Importer.Act()
        End If

        Exit Sub
ErrorHandler:
        ReportError()
    End Sub

    Private Sub btnMapping_Click(ByVal ctrl As Office.CommandBarButton, _
        ByRef CancelDefault As Boolean) Handles btnMapping.Click
        On Error GoTo ErrorHandler
        Dim ProjProxy As ProjectProxy
        Dim FM As frmFieldMapping
        ProjProxy = New ProjectProxy(mvarApp.ActiveProject)
        If ProjProxy.ValidateFileFormatVersion Then
            ' The mapping form is built in both branches, since it needs the proxy whether or not
            ' a link was just made.
            If Not ProjProxy.Connected Then
                If ProjProxy.HasLinkData Then
                    Exit Sub
                End If
                LinkToClearQuest(mvarLateBindingApp, ProjProxy)
                If ProjProxy.Connected And ProjProxy.HasLinkData Then
                    FM = New frmFieldMapping(ProjProxy)
                Else
                    'Not logged in or some other abnormal condition, so stop
                    'Don't give corrective advice in menu, since they may just want to edit in MSP
                    Exit Sub
                End If
            Else
                FM = New frmFieldMapping(ProjProxy)
            End If
            ' ShowDialog blocks until the form closes, and the mappings are then written back
            ' however it was closed.
            FM.ShowDialog()

            '
            ' Update the mapping information
            '

            ProjProxy.WriteTaskFieldMappings()
        End If
        Exit Sub
ErrorHandler:
        ReportError()
    End Sub

    Private Sub btnUpdate_Click(ByVal ctrl As Office.CommandBarButton, _
        ByRef CancelDefault As Boolean) Handles btnUpdate.Click
        On Error GoTo ErrorHandler
        Dim proj As ProjectProxy
        ' Unlike the action handlers, it makes no file format or connection check before updating
        ' record types, and the properties are written afterwards.
        proj = New ProjectProxy(mvarApp.ActiveProject)
        UpdateRecordTypesFromClearQuest(mvarLateBindingApp, proj)
        proj.WriteProperties()
        Exit Sub
ErrorHandler:
        ReportError()
    End Sub

    Private Sub btnLink_Click(ByVal ctrl As Office.CommandBarButton, _
        ByRef CancelDefault As Boolean) Handles btnLink.Click
        On Error GoTo ErrorHandler
        Dim ProjProxy As ProjectProxy
        ProjProxy = New ProjectProxy(mvarApp.ActiveProject)
        ' Calls LinkToClearQuest without checking Connected or HasLinkData.
        LinkToClearQuest(mvarLateBindingApp, ProjProxy)
        Exit Sub
ErrorHandler:
        ReportError()
    End Sub

    Private Sub ReportError()
        ' Reads the pending Err, so it must be called from a handler before the error is cleared:
        ' 424 gives the no-project message, 0 gives nothing, and any unlisted number gives a
        ' general message with number and description.
        Select Case Err.Number
            Case 424
                MsgBox(I18N.ResString("errNoProjectFile"), , I18N.ResString("strAppName"))
            Case 0
                'Assume user selected Cancel in some way to exit task dialogs
            Case -2147467259 ' Field or Task record not found, suggesting incomplete task
                MsgBox(I18N.ResString("errIncompleteTask"), MsgBoxStyle.Critical, _
                    I18N.ResString("strAppName"))
            Case Else
                MsgBox(I18N.ResStringFormatted("errGeneral", _
                    Err.Number, Err.Description), , I18N.ResString("strAppName"))
        End Select
    End Sub
End Module
