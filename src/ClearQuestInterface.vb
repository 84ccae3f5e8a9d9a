Imports Microsoft.VisualBasic
Imports ClearQuestOleServer
Imports CCINTSVRLib

Module ClearQuestInterface
    
    Public cqint_session As CCINTSVRLib.CQApplication
    
    Public Const DTYPE_STRING As Integer = 1
    Public Const DTYPE_INT As Integer = 3
    Public Const DTYPE_DATE_TIME As Integer = 4
    Public Const DTYPE_PERCENTAGE As Integer = 5
    Public Const DTYPE_CURRENCY As Integer = 1
    Public Const DTYPE_SPECIAL As Integer = 20
    Public Const CURRENT_FILE_FORMAT_VERSION As Integer = 2

    Public Function ConnectToClearQuestServer() As CCINTSVRLib.CQApplication
        ' The application object is cached, so later calls reuse it until
        ' DisconnectFromClearQuestServer clears it.
        If cqint_session Is Nothing Then
            On Error Resume Next
            
            ' try to connect to a running ClearQuest server first
            cqint_session = GetObject(, "ClearQuest.Application2")
            
            ' GetObject failed under Resume Next, so a new instance is created instead.
            If cqint_session Is Nothing Then
                cqint_session = New CCINTSVRLib.CQApplication
                If cqint_session Is Nothing Then
                    MsgBox(I18N.ResString("errUnableToConnect"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
                    ' Returns Nothing after the message, so callers must check the result.
                    Exit Function
                End If
            End If
            On Error GoTo 0
        End If

        Return cqint_session
    End Function


    Public Function DisconnectFromClearQuestServer()
        Dim session As CCINTSVRLib.CQSession

        On Error Resume Next

        If cqint_session Is Nothing Then Exit Function

        ' A failed Logoff is ignored so the remaining sessions are still logged off.
        If ((CType(cqint_session, ICQApplication).Sessions()).Count > 0) Then
            For Each session In CType(cqint_session, ICQApplication).Sessions()
                On Error Resume Next
                CType(session, ICQSession).Logoff()
                On Error GoTo 0
            Next session
        End If

        ' Cleared so the next connect attaches or creates again.
        cqint_session = Nothing
    End Function

    ' Perform initial linkage
    Public Function LinkToClearQuest(ByVal lateBoundApp As Object, ByVal proxy As ProjectProxy)
        ' Checked before the plain HasLinkData test: a connected, linked project gets a message,
        ' while one that is linked but not connected exits silently.
        If proxy.Connected() And proxy.HasLinkData() Then
            MsgBox(I18N.ResStringFormatted("errAlreadyLinked", proxy.Project.Name, proxy.CQDatabaseName), MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
            Exit Function
        End If
        If proxy.HasLinkData() Then
            Exit Function
        End If
        ' The session name is the project name plus the current time.
        If Not proxy.ConnectToClearQuest(proxy.Project.Name & " " & Format(Now, "General Date"), proxy.CQDatabaseName) Then
            Exit Function
        End If
        Dim sess As ClearQuestOleServer.Session = proxy.Session
        sess.SetBasicReturnStringMode(2)

        Dim countrecordtypes As Integer
        Dim queriedOK As Boolean
        Dim validrecordtypes As Object
        validrecordtypes = GetValidEntityDefNames(sess, countrecordtypes, queriedOK)
        If Not queriedOK Then
            MsgBox(I18N.ResStringFormatted("errUnableToQuery"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
            Exit Function
        End If
        If countrecordtypes < 1 Then
            MsgBox(I18N.ResString("errNoValidRecordTypes"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
            Exit Function
        End If

        ' Get column info from user
        Dim fieldSelector As New frmSelectTaskColumns(lateBoundApp)
        fieldSelector.ShowDialog()
        ' Cancelling the dialog leaves no fields, and nothing in the project is changed.
        If Not fieldSelector.HasFields() Then Exit Function
        
        Dim projapp As MSProject.Application = lateBoundApp

        ' User wants these column properties
        If fieldSelector.taskCQID <> proxy.TaskCQEntityIDField Then
            ' Remove old column name if we added it
            If proxy.TaskCQEntityIDField <> 0 Then
                projapp.CustomFieldRename(proxy.TaskCQEntityIDField)
            End If
            projapp.CustomFieldRename(fieldSelector.taskCQID)
        End If
        If fieldSelector.taskCQData <> proxy.TaskCQDataField Then
            ' Remove old column name if we added it
            If proxy.TaskCQDataField <> 0 Then
                projapp.CustomFieldRename(proxy.TaskCQDataField)
            End If
            projapp.CustomFieldRename(fieldSelector.taskCQData)
        End If
        If fieldSelector.taskCQData2 <> proxy.TaskCQDataField2 Then
            ' Remove old column name if we added it
            If proxy.TaskCQDataField2 <> 0 Then
                projapp.CustomFieldRename(proxy.TaskCQDataField2)
            End If
            projapp.CustomFieldRename(fieldSelector.taskCQData2)
        End If
        If fieldSelector.taskCQData3 <> proxy.TaskCQDataField3 Then
            ' Remove old column name if we added it
            If proxy.TaskCQDataField3 <> 0 Then
                projapp.CustomFieldRename(proxy.TaskCQDataField3)
            End If
            projapp.CustomFieldRename(fieldSelector.taskCQData3)
        End If
        If fieldSelector.taskCQType <> proxy.TaskCQEntityDefField Then
            ' Remove old column name if we added it
            If proxy.TaskCQEntityDefField <> 0 Then
                projapp.CustomFieldRename(proxy.TaskCQEntityDefField)
            End If
            projapp.CustomFieldRename(fieldSelector.taskCQType)
        End If

        ' fix our column names back to the default
        ' Doing this AFTER setting the other field
        ' (the rename operations above) means we helpfully
        ' get the original name back if you map one field to
        ' a new column, the one it was mapped to before
        If fieldSelector.taskCQID <> proxy.TaskCQEntityIDField Then
            projapp.CustomFieldRename(fieldSelector.taskCQID, I18N.ResString("strRecordID"))
            ' turn off the summation on this
            ' because otherwise MSProject converts to a string!!
            projapp.CustomFieldProperties(fieldSelector.taskCQID, , 10)

        End If
        If fieldSelector.taskCQData <> proxy.TaskCQDataField Then
            projapp.CustomFieldRename(fieldSelector.taskCQData, I18N.ResString("strData"))
            ' Same summation setting as the record ID column.
            projapp.CustomFieldProperties(fieldSelector.taskCQData, , 10)
        End If
        If fieldSelector.taskCQData2 <> proxy.TaskCQDataField2 Then
            projapp.CustomFieldRename(fieldSelector.taskCQData2, I18N.ResString("strData2"))
            projapp.CustomFieldProperties(fieldSelector.taskCQData2, , 10)
        End If
        If fieldSelector.taskCQData3 <> proxy.TaskCQDataField3 Then
            projapp.CustomFieldRename(fieldSelector.taskCQData3, I18N.ResString("strData3"))
            projapp.CustomFieldProperties(fieldSelector.taskCQData3, , 10)
        End If
        If fieldSelector.taskCQType <> proxy.TaskCQEntityDefField Then
            projapp.CustomFieldRename(fieldSelector.taskCQType, I18N.ResString("strRecordType"))
            If queriedOK Then
                ' This is the point at which we enable the lookup table, now the field has been renamed
                UpdateRecordTypeList(proxy, validrecordtypes, fieldSelector.taskCQType)
            Else
                ' No lookup table for record types
                projapp.CustomFieldProperties(fieldSelector.taskCQType, , 10)
            End If
        End If

        ' Default mappings and the format version are set before the link data is recorded.
        proxy.CreateDefaultTaskFieldMappings()
        proxy.FileFormatVersion = CURRENT_FILE_FORMAT_VERSION

        proxy.RecordLinkData(fieldSelector.taskCQID, _
         fieldSelector.taskCQType, _
         fieldSelector.taskCQData, _
         fieldSelector.taskCQData2, _
         fieldSelector.taskCQData3, _
         proxy.CQCallerID, proxy.CQDatabaseName)

        MsgBox(I18N.ResStringFormatted("strAddColumns", proxy.CQDatabaseName), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))

    End Function

    Public Function UpdateRecordTypesFromClearQuest(ByVal lateBoundApp As Object, ByVal proxy As ProjectProxy)
        If Not proxy.Connected() Then
            ' first link to ClearQuest so we can query allowed entity types
            If Not proxy.HasLinkData() Then
                ' Linking also fills the record type list. A project that is linked but not
                ' connected is left unchanged.
                LinkToClearQuest(lateBoundApp, proxy)
            End If
        Else
            Dim sess As ClearQuestOleServer.Session = proxy.Session
            Dim countrecordtypes As Integer
            Dim queriedOK As Boolean
            Dim validrecordtypes As Object
            validrecordtypes = GetValidEntityDefNames(sess, countrecordtypes, queriedOK)
            If queriedOK And countrecordtypes < 1 Then
                MsgBox(I18N.ResString("errNoValidRecordTypes"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
            ElseIf queriedOK Then
                UpdateRecordTypeList(proxy, validrecordtypes)
                MsgBox(I18N.ResString("strUpdatedRecordTypes"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
            Else
                MsgBox(I18N.ResStringFormatted("errUnableToQuery"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
            End If


        End If
    End Function

    ' Parameter structure allows recycling where possible
    Public Function UpdateRecordTypeList(ByRef proxy As ProjectProxy, ByVal entitydefnames As Object, Optional ByVal taskCQType As Integer = -1) As Integer
        Dim i As Integer = 0
        Dim projapp As MSProject.Application = proxy.Project.Application 'added 111404 -v2.2
        Dim result As Boolean
        Dim besteffortcqtypes As ArrayList = proxy.CQRecordTypes
        ' -1 means "not given": it falls back to the field stored on the proxy, so passing -1 is
        ' the same as omitting it.
        If taskCQType = -1 Then
            taskCQType = proxy.TaskCQEntityDefField
        End If
        Dim recordTypeAdded As Boolean

        'Fix BUG1722 Delete and add the list values, one at a time...
        proxy.ClearCQRecordTypes()
        '**************************
        'THIS CODE WIPES OUT THE CUSTOM VALUE LIST AND RECREATES IT WITH ALL THE CQ RECORD TYPES IN IT.

        'Delete the values in the Custom Value List for cq.recType until none are left
        On Error GoTo ProcError

DelLoop:

        ' The label loop always deletes entry 0 and has no exit of its own; it ends only when a
        ' delete raises an error and control jumps to ProcError.
        result = projapp.CustomFieldValueListDelete(taskCQType, 0)

        GoTo DelLoop

ProcError:
        ' Error 1101 is cleared without a message. Any other error is shown, but the list is still
        ' rebuilt below.
        If Err.Number = 1101 Then
            Err.Clear()
        ElseIf Err.Number > 0 Then
            MsgBox(I18N.ResStringFormatted("errGeneral", Err.Number, Err.Description), MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
        End If

        '**************************
        projapp.CustomFieldProperties(taskCQType, MSProject.PjCustomFieldAttribute.pjFieldAttributeFormula, 10) 'v7_040121 
        projapp.CustomFieldValueList(taskCQType, False, "", False, True, True)
        For Each entitydefname In entitydefnames
            ' The type is added to the proxy even when the Project list rejects it, so the two
            ' lists can differ.
            proxy.AddCQRecordType(entitydefname)
            result = projapp.CustomFieldValueListAdd(taskCQType, entitydefname)

            'v11_041006
            If result = True Then

                ' The count covers only entries Project accepted, so the return value can be lower
                ' than the number of names passed in.
                i = i + 1

                recordTypeAdded = True

                ' Compared as strings. Default mappings are created only for names not found in
                ' besteffortcqtypes.
                For Each besteffortname In besteffortcqtypes
                    If (CStr(besteffortname) = CStr(entitydefname)) Then
                        recordTypeAdded = False
                    End If
                Next
                If (recordTypeAdded) Then
                    proxy.CreateDefaultTaskFieldMappings(entitydefname)
                End If
            End If
        Next
        Return i


    End Function

    ' Return valid AMWorkActivitySchedule entitydefnames after a successful query 
    ' Send 0 for count, false for success (last two of which will be overwritten with "out" values
    Public Function GetValidEntityDefNames(ByVal sess As ClearQuestOleServer.Session, ByRef count As Integer, ByRef success As Boolean) As Object
        success = False

        Dim validTypes() As String
        Dim eachdefname As Object
        Dim entitydefnames As Object = GetPackageEntityDefNames(sess, "AMWorkActivitySchedule", count, success)
        ' With no names, this returns Nothing and leaves success as the package query set it.
        ' Callers must check count before walking the result.
        If count = 0 Then
            ' No need
            Exit Function
        End If
        ' Reset and recounted while copying, so it ends equal to the number of names returned.
        count = 0
        For Each eachdefname In entitydefnames
            ' Hole-y array mapping, keep it dynamic
            validTypes = GrowStringArray(validTypes)
            ' Each name goes into the slot just added at the end.
            validTypes(UBound(validTypes)) = eachdefname
            count = count + 1
        Next eachdefname
        Return validTypes
    End Function
    Private Function GetPackageEntityDefNames(ByVal sess As ClearQuestOleServer.Session, ByVal pkgName As String, ByRef entitydefcount As Integer, ByRef querysucceeded As Boolean) As Object
        Dim revString As String
        Dim currPackage As String
        Dim revs As Object 'List of revisions for this package
        Dim pkgs As Object 'Package
        Dim entityDefNames() As String
        Dim entityDefs As Object
        Dim entityDef As Object
        revs = sess.GetEnabledPackageRevs()
        entitydefcount = 0
        For Each pkgs In revs
            currPackage = pkgs.PackageName
            If currPackage = pkgName Then
                revString = pkgs.RevString
                On Error GoTo EntDefErr
                entityDefs = sess.GetEnabledEntityDefs(currPackage, revString)
                On Error GoTo 0
                For Each entityDef In entityDefs
                    entityDefNames = GrowStringArray(entityDefNames)
                    entityDefNames(UBound(entityDefNames)) = entityDef.GetName
                    entitydefcount = entitydefcount + 1
                Next entityDef
                ' Only the first enabled revision whose name matches is read.
                Exit For
            End If
         Next pkgs
        ' Reached only if GetEnabledEntityDefs did not fail; an error jumps past it and leaves the
        ' flag unchanged. A missing package still counts as success, with a count of 0.
        querysucceeded = True

        EntDefErr:
        Return entityDefNames
    End Function

    ' This sets the selection range
    Public Function GetEntitiesForImport(ByVal sess As CCINTSVRLib.CQSession) As CCINTSVRLib.AssociatedEntities
        Dim schedulefamilyname As String
        ' need the family (it is not obtained here, but appears in the SELECT statement passed to the next obj)
        schedulefamilyname = I18N.ResString("strAMScheduleFamilyName")

        Dim cqebrowser As CQEntityBrowser
        cqebrowser = sess.GetCQEntityBrowser()

        'Set the way 1=Multi select
        cqebrowser.SelectionMode = 1 '0 for selecting a user from a list of users.
        ' 0 keeps the Cancel button, so the response above can be a cancel.
        cqebrowser.bMustReturnSelection = 0 '0=Cancel btn ON otherwise OFF
        cqebrowser.HelpFilePath = "CQ.hlp"
        cqebrowser.HelpID = 140373
        Dim cqebresponse As CQEntityBrowserResponse
        cqebresponse = cqebrowser.DisplayBrowser(I18N.ResString("strSelectRecordsToImport"), schedulefamilyname, "", sess.OAdSession)
        ' Returns Nothing on Cancel; otherwise the entities the user selected.
        If cqebresponse = CQEntityBrowserResponse.BrowserResponseCancel Then
            Return Nothing
        Else
            Dim associatedents As AssociatedEntities
            associatedents = cqebrowser.GetSelectedEntities()
            Return associatedents
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the field has no value, holds an empty string, or any call raises an
    ''' error.
    ''' </summary>
    Public Function GetEntityFieldString(ByVal ent As ClearQuestOleServer.OAdEntity, ByVal name As String) As String
        On Error GoTo ErrHandler

        Dim fieldInfo As ClearQuestOleServer.OAdFieldInfo
        Dim fieldString As String

        fieldInfo = ent.GetFieldValue(name)
        ' 2 = the field has a value
        If fieldInfo.GetValueStatus <> 2 Then Exit Function
        fieldString = fieldInfo.GetValue
        If fieldString = "" Then
            Exit Function
        End If
        Return fieldString
ErrHandler:
    End Function

    ''' <summary>
    ''' Called on Nothing, UBound fails, upbound stays -1 and the result has one slot (0 To 0). A
    ''' 3-element array becomes (0 To 3) with its contents kept.
    ''' </summary>
    Private Function GrowStringArray(ByVal arr() As String) As String()
        Dim upbound As Long = -1
        On Error Resume Next
        upbound = UBound(arr)
        ReDim Preserve arr(0 To upbound + 1)
        Return arr
    End Function


End Module
