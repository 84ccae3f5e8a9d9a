' Links one MSProject task to one ClearQuest record and moves the owner, the parent link and each
' mapped field between them. The two-argument constructor (or the ProjectProxy property) binds the
' task to the project's custom fields, and Init builds one FieldProxy per mapping for the record
' type. PrepareForDataExchange reloads the record and restores the saved checksums. PullFromCQ,
' PushToCQ and Synchronize then handle the owner first, the parent next, and finally the fields in
' the project's mapping sequence. Checksums of the owner, the parent and every field are packed
' into three task text fields, so a bidirectional sync can tell which side changed since the last
' exchange.
Imports MSProject
Imports ClearQuestOleServer

Public Class TaskProxy

    ''' <summary>
    ''' Direction codes for Synchronize, SynchronizeOwner and SynchronizeParent. 0 decides per item:
    ''' for owner and parent by comparing against the stored checksum, for fields inside
    ''' FieldProxy.Synchronize. 1 always writes MSP values to the record, and 2 always reads record
    ''' values into the task.
    ''' </summary>
    Public Const SYNCH_BIDIRECTIONAL As Integer = 0
    Public Const SYNCH_TO_CLEARQUEST As Integer = 1
    Public Const SYNCH_TO_MSPROJECT As Integer = 2

    Private mvarTask As MSProject.Task
    Private mvarEntity As OAdEntity
    Private mvarCQEntityIDField As PjField
    Private mvarCQEntityDefField As PjField
    Private mvarProjectProxy As ProjectProxy
    ''' <summary>
    ''' FieldProxy objects keyed by the integer value of their MSP field ID. A Hashtable lookup with
    ''' an absent key yields Nothing, which the callers below test for and skip.
    ''' </summary>
    Private mvarFieldProxies As New Hashtable
    Private mvarOwner As String
    ''' <summary>
    ''' GenCrc32 checksums of the owner name and the parent ID as of the last exchange, read back by
    ''' UnpackCQData and written out by PackCQData. Bidirectional sync compares the current
    ''' ClearQuest value against them to see which side moved.
    ''' </summary>
    Private mvarOwnerCRC As Integer
    Private mvarParentCRC As Integer
    ''' <summary>
    ''' Raised by PullOwnerFromCQ and PushOwnerToCQ once they find the owners differ, and by
    ''' PushParentToCQ after a successful write. Within this class it is lowered again only when the
    ''' resource dialog is cancelled.
    ''' </summary>
    Public CQChanged As Boolean = False

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only stores the task. The custom-field IDs stay unset until ProjectProxy is assigned, so
    ''' CQEntityID, CQEntityDef and CQData cannot be used before that.
    ''' </summary>
    Public Sub New(ByVal Task As MSProject.Task)
        mvarTask = Task
    End Sub

    ''' <summary>
    ''' Going through the properties makes the ProjectProxy setter copy the ID and record-type field
    ''' IDs, leaving the proxy ready for CQEntityID and Parent. IsParentChildCyclic relies on this
    ''' to read another task's record.
    ''' </summary>
    Public Sub New(ByVal Task As MSProject.Task, ByVal proxy As ProjectProxy)
        Me.Task = Task
        Me.ProjectProxy = proxy
    End Sub

    Public Property Task() As MSProject.Task
    Get
        Task = mvarTask
    End Get
    Set(ByVal Value As MSProject.Task)
        mvarTask = Value
    End Set
    End Property

    Public Property CQEntityIDField() As PjField
        Get
            CQEntityIDField = mvarCQEntityIDField
        End Get
        Set(ByVal Value As PjField)
            mvarCQEntityIDField = Value
        End Set
    End Property

    Public Property CQEntityDefField() As PjField
        Get
            CQEntityDefField = mvarCQEntityDefField
        End Get
        Set(ByVal Value As PjField)
            mvarCQEntityDefField = Value
        End Set
    End Property

    ''' <summary>
    ''' The record's display name, as written by CreateTaskForEntity, kept in the task field chosen
    ''' by CQEntityIDField. Both accessors need mvarTask and that field set first.
    ''' </summary>
    Public Property CQEntityID() As String

        Get
            CQEntityID = mvarTask.GetField(mvarCQEntityIDField)
        End Get
        Set(ByVal Value As String)
            mvarTask.SetField(mvarCQEntityIDField, Value)
        End Set

    End Property

    Public Property CQEntityDef() As String
        Get
            CQEntityDef = mvarTask.GetField(mvarCQEntityDefField)
        End Get
        Set(ByVal Value As String)
            mvarTask.SetField(mvarCQEntityDefField, Value)
        End Set
    End Property

    ''' <summary>
    ''' The checksum text is cut into 255-character chunks stored in three task fields, and the
    ''' getter joins them back in order.
    ''' </summary>
    Public Property CQData() As String
        Get
            CQData = _
            mvarTask.GetField(mvarProjectProxy.TaskCQDataField) & _
                mvarTask.GetField(mvarProjectProxy.TaskCQDataField2) & _
                mvarTask.GetField(mvarProjectProxy.TaskCQDataField3)
        End Get
        Set(ByVal Value As String)
            ' All three fields are cleared first so that a shorter value leaves no tail from an
            ' earlier, longer one in fields 2 and 3.
            mvarTask.SetField(mvarProjectProxy.TaskCQDataField, "")
            mvarTask.SetField(mvarProjectProxy.TaskCQDataField2, "")
            mvarTask.SetField(mvarProjectProxy.TaskCQDataField3, "")
            mvarTask.SetField(mvarProjectProxy.TaskCQDataField, Left(Value, 255))
            ' Chunks cover characters 1-255, 256-510 and 511-765. For example, a 600-character
            ' value fills field 1 fully, field 2 with 255 characters and field 3 with the last 90.
            ' Anything beyond 765 characters is not stored.
            If Value.Length >= 256 Then
                mvarTask.SetField(mvarProjectProxy.TaskCQDataField2, Mid(Value, 256, 255))
                If Value.Length >= 511 Then
                    mvarTask.SetField(mvarProjectProxy.TaskCQDataField3, Mid(Value, 511, 255))
                End If
            End If
        End Set
    End Property

    Public Property ProjectProxy() As ProjectProxy
        Get
            ProjectProxy = mvarProjectProxy
        End Get
        Set(ByVal Value As ProjectProxy)
            mvarProjectProxy = Value
            ' Assigning a project proxy also adopts its task fields for the record ID and record
            ' type, replacing anything set earlier through CQEntityIDField or CQEntityDefField.
            mvarCQEntityIDField = Value.TaskCQEntityIDField
            mvarCQEntityDefField = Value.TaskCQEntityDefField

        End Set
    End Property

    Public Property Entity() As OAdEntity
        Get
            Entity = mvarEntity
        End Get
        Set(ByVal Value As OAdEntity)
            mvarEntity = Value
        End Set
    End Property

    ''' <summary>
    ''' Record ID of the outline parent task. It is empty when the task is top level or when its
    ''' parent holds a record of a different type, so parent links only form between records of the
    ''' same type.
    ''' </summary>
    Public ReadOnly Property Parent() As String
        Get

            Dim TaskInst As MSProject.Task
            TaskInst = mvarTask.OutlineParent
            If TaskInst Is Nothing Then
                Parent = ""
                Exit Property
            End If
            If TaskInst.GetField(CQEntityDefField) <> _
                CQEntityDef Then
                Parent = ""
            Else
                Parent = TaskInst.GetField(CQEntityIDField)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Builds one FieldProxy for each project mapping whose CQRecordType matches EntityDef, which
    ''' defaults to the task's stored record type. The error handler is armed only when EntityDef
    ''' was empty. Once armed, any failure, including a repeated MSP field rejected by
    ''' Hashtable.Add, ends the method silently at HandleErr and keeps the proxies built so far.
    ''' </summary>
    Public Function Init(Optional ByVal proxy As ProjectProxy = Nothing, Optional ByVal EntityDef As String = "")


        If Not proxy Is Nothing Then
            Me.ProjectProxy = proxy
        End If

        If EntityDef = "" Then
            On Error GoTo HandleErr
            EntityDef = Me.CQEntityDef
        End If

        Dim enu As System.Collections.IEnumerator
        Dim mapping As FieldMapping
        Dim VarType As VariantType
        enu = mvarProjectProxy.TaskFieldMappings.Values.GetEnumerator()
        While enu.MoveNext()
            mapping = enu.Current
            ' Data type codes map to variant types. Percentages become UserDefinedType, and any
            ' unrecognised code falls back to String.
            If mapping.CQRecordType = EntityDef Then
                If mapping.DataType = DTYPE_STRING Then
                    VarType = VariantType.String
                ElseIf mapping.DataType = DTYPE_INT Then
                    VarType = VariantType.Integer
                ElseIf mapping.DataType = DTYPE_PERCENTAGE Then
                    VarType = VariantType.UserDefinedType
                ElseIf mapping.DataType = DTYPE_DATE_TIME Then
                    VarType = VariantType.Date
                Else
                    VarType = VariantType.String
                End If
                CreateFieldProxy(mapping.MSPField, mapping.CQField, _
                    VarType, mapping.Precedence)
            End If
        End While
        ' The enumerator is disposed when it implements IDisposable, as For Each would do
        ' automatically.
        If TypeOf enu Is IDisposable Then
            TryCast(enu, IDisposable).Dispose()
        End If


' Reached both after a normal finish and after any error once the handler is set; the function
' result is left unset either way.
HandleErr:
    End Function

    ''' <summary>
    ''' Each proxy is keyed by CInt(MSPField), the same integer form that PackCQData writes and
    ''' UnpackCQData parses back, so keys in the packed text find their proxies again.
    ''' </summary>
    Private Function CreateFieldProxy(ByVal MSPField As MSProject.PjField, _
        ByVal CQField As String, ByVal DataType As VariantType, _
        ByVal Precedence As Integer)
        Dim fp As New FieldProxy(Me)
        fp.MSPFieldID = MSPField
        fp.CQFieldID = CQField
        fp.DataType = DataType
        fp.Precedence = Precedence
        fp.ProjectProxy = mvarProjectProxy
        mvarFieldProxies.Add(CInt(MSPField), fp)

    End Function

    ''' <summary>
    ''' Creates a new MSP task for a ClearQuest record. It stores the record's display name and type
    ''' in the task's ID and type fields and clears the checksum text, so the task starts with no
    ''' stored checksums. It returns False without touching the project when the record or the
    ''' project proxy is missing.
    ''' </summary>
    Public Function CreateTaskForEntity(ByVal ent As OAdEntity) As Boolean

        If ent Is Nothing Or mvarProjectProxy Is Nothing Then
            Return False
        End If
        ' Tasks.Add appends a task to the project, and the new task replaces whatever task this
        ' proxy held.
        mvarTask = Me.ProjectProxy.Project.Tasks.Add
        mvarEntity = ent
        Me.CQEntityID = ent.GetDisplayName
        Me.CQEntityDef = ent.GetEntityDefName
        Me.CQData = ""
        Return True

    End Function

    Public Function PrepareForDataExchange() As Boolean
        Dim fpx As FieldProxy

        'can't revert because changes could have been made to the entity
        'within this same session.  if we revert it here, those changes would
        'be lost.  the entity will be reverted upon entering edit mode, and
        'any canceling of the edit mode.  As well, reverting here would cause a reload
        'of the current CQ record from CQ and would result in a screen flicker.
        'believe it or not, the following If..End If statement is very necessary.  
        'if the Entity is currently being edited (i.e. retained in edit mode), then
        'GetEntity calls within the FieldProxy.ExtractValueFromEntity will encounter 
        'problems. so reload the entity -- this will cause the entity to be committed
        'if it is in edit mode.  this does not effect the entity state if it is not
        'in edit mode.

        If Not Entity Is Nothing Then
            ReloadEntity()
        End If
        ' This loop runs even when no record is attached, passing Nothing to each FieldProxy.
        For Each fpx In mvarFieldProxies.Values

            fpx.PrepareForDataExchange(mvarEntity)

        Next

        ' Checksums are restored only when a record is attached. Without one, mvarOwnerCRC,
        ' mvarParentCRC and the field checksums keep their current values.
        If Not mvarEntity Is Nothing Then
            UnpackCQData()
            'can't revert because changes could have been made to the entity
            'within this same session.  if we revert it here, those changes would
            'be lost.
        End If


    End Function

    ''' <summary>
    ''' Parses the packed text back into checksums. The text is space-separated key=value tokens:
    ''' owner and parent set the two CRC fields, and a numeric key sets Checksum on the FieldProxy
    ''' stored under that key.
    ''' </summary>
    Public Function UnpackCQData()
        Dim rsCQData As String
        rsCQData = Me.CQData
        Dim sBuf As String
        Dim lStart As Integer
        Dim lPosSpace As Integer
        Dim AllDone As Boolean
        Dim fldid As String
        Dim chksum As String
        Dim thisseg As String
        Dim pairpos As Integer

        lStart = 1
        AllDone = False

        ' An empty or unset CQData string, as left by CreateTaskForEntity, leaves every checksum
        ' untouched.
        If rsCQData = Nothing Then
            Exit Function
        End If
        While Not AllDone

            ' Trace for "owner=5 parent=7 20=9". The first search finds the space at 8, giving
            ' "owner=5". lStart moves to 9, the next space is at 17, giving "parent=7". With no
            ' further space, the last token runs to the end and AllDone stops the loop.
            lPosSpace = InStr(lStart + 1, rsCQData, " ", CompareMethod.Text)
            If lPosSpace = 0 Then
                lPosSpace = rsCQData.Length + 1
                AllDone = True
            End If
            thisseg = Mid(rsCQData, lStart, lPosSpace - lStart)

            pairpos = InStr(1, thisseg, "=", CompareMethod.Text)

            If pairpos > 0 Then
                fldid = Mid(thisseg, 1, pairpos - 1)
            Else
                fldid = Nothing
            End If

            ' A token without '=' has pairpos 0, so chksum becomes the whole token while fldid is
            ' Nothing; the check below then skips it.
            chksum = Mid(thisseg, pairpos + 1)

            If fldid = "owner" Then
                mvarOwnerCRC = chksum
            ElseIf fldid = "parent" Then
                mvarParentCRC = chksum
            Else
                If (fldid = Nothing) Or (chksum = Nothing) Then
                Else
                    Dim tempFieldProxy As FieldProxy
                    ' Keys in the text are converted with CInt to match the Integer keys used by
                    ' CreateFieldProxy. An unknown field ID gives Nothing and is ignored.
                    tempFieldProxy = mvarFieldProxies(CInt(fldid))

                    If Not tempFieldProxy Is Nothing Then
                        mvarFieldProxies(CInt(fldid)).Checksum = CInt(chksum)
                    End If
                End If
            End If

            lStart = lPosSpace + 1
        End While

    End Function

    ''' <summary>
    ''' Writes the current checksums back into the task. The output looks like "owner=5 parent=7
    ''' 20=9 31=4": owner and parent come first, then one key=value pair per field proxy in the
    ''' Hashtable's own key order. IsImport selects each proxy's CQChecksum instead of its
    ''' MSPChecksum.
    ''' </summary>
    Public Function PackCQData(Optional ByVal IsImport As Boolean = False)
        Dim rsCQData As String
        Dim FieldProxy As FieldProxy
        Dim KeyID As PjField
        Dim enu As System.Collections.IEnumerator


        enu = mvarFieldProxies.Keys.GetEnumerator()

        While enu.MoveNext()
            KeyID = enu.Current
            FieldProxy = mvarFieldProxies(CInt(KeyID))
            If Not FieldProxy Is Nothing Then
                ' rsCQData starts as Nothing, which VB concatenation treats as empty, so each
                ' field adds a leading space. Prefixing owner and parent below therefore needs no
                ' extra separator.
                rsCQData = rsCQData & " " & CInt(KeyID)
                If IsImport Then
                    rsCQData = rsCQData & "=" & FieldProxy.CQChecksum
                Else
                    rsCQData = rsCQData & "=" & FieldProxy.MSPChecksum
                End If
            End If
        End While
        rsCQData = "owner=" & mvarOwnerCRC & " parent=" & mvarParentCRC & rsCQData

        ' Goes through the CQData setter, so text longer than 765 characters loses its tail.
        CQData = rsCQData

    End Function


    ''' <summary>
    ''' Imports the record into the task: the owner first, then the parent link when parent-child
    ''' mapping is enabled, then each field in TaskFieldMappingSequence order. A failed owner or
    ''' parent step logs a message and skips every field for this record.
    ''' </summary>
    Public Function PullFromCQ(ByVal frm As frmProgress)
        Dim FieldProxy As FieldProxy
        Dim index As Integer
        frm.LogMessage(I18N.ResStringFormatted("strImportingRecord", mvarEntity.GetDisplayName, ClearQuestInterface.GetEntityFieldString(mvarEntity, "Headline")), False)
        If Not PullOwnerFromCQ(frm) Then

            'the function will display an error message
            frm.LogMessage(I18N.ResStringFormatted("errUnableToPullOwner"), False)

        ElseIf mvarProjectProxy.ParentChildMappingEnabled AndAlso _
            Not PullParentFromCQ(frm) Then


            'the function will display an error message
            frm.LogMessage(I18N.ResStringFormatted("errUnableToPullParent"), False)

        Else

            ' Sequence entries are used directly as mvarFieldProxies keys. Entries without a proxy
            ' for this record type look up Nothing and are skipped.
            With mvarProjectProxy.TaskFieldMappingSequence
                For index = 0 To .Count - 1
                    FieldProxy = mvarFieldProxies(.Item(index))
                    If Not FieldProxy Is Nothing Then
                        FieldProxy.PullFromCQ(frm)
                    End If
                Next index
            End With
        End If


    End Function
    ''' <summary>
    ''' Export counterpart of PullFromCQ, with the same order and the same rule that an owner or
    ''' parent failure skips all fields. Field-level results are not checked.
    ''' </summary>
    Public Function PushToCQ(ByVal frm As frmProgress)
        Dim FieldProxy As FieldProxy
        Dim index As Integer

        If Not PushOwnerToCQ(frm) Then
            'the function will display an error message
            frm.LogMessage(I18N.ResStringFormatted("errUnableToPushOwner"), False)
        ElseIf mvarProjectProxy.ParentChildMappingEnabled AndAlso _
            Not PushParentToCQ(frm) Then
            frm.LogMessage(I18N.ResStringFormatted("errUnableToPushParent"), False)
        Else
            With mvarProjectProxy.TaskFieldMappingSequence
                For index = 0 To .Count - 1
                    FieldProxy = mvarFieldProxies(.Item(index))
                    If Not FieldProxy Is Nothing Then
                        FieldProxy.PushToCQ(frm)
                    End If
                Next index
            End With
        End If


    End Function

    ''' <summary>
    ''' Returns False when owner or parent synchronization fails, or when any field's bidirectional
    ''' Synchronize fails; fields after a failed one are not processed. An unknown SynchType makes
    ''' it return False at the first field proxy, after owner and parent have already been pulled.
    ''' One-way modes ignore per-field results.
    ''' </summary>
    Public Function Synchronize(ByVal frm As frmProgress, Optional ByVal SynchType As Integer = SYNCH_BIDIRECTIONAL) As Boolean
        Dim FieldProxy As FieldProxy
        Dim index As Integer
        frm.LogMessage(I18N.ResStringFormatted("strSynchronizingRecord", mvarEntity.GetDisplayName, ClearQuestInterface.GetEntityFieldString(mvarEntity, "Headline")), False)
        If Not SynchronizeOwner(frm, SynchType) Then
            Return False
        ElseIf mvarProjectProxy.ParentChildMappingEnabled AndAlso _
            Not SynchronizeParent(frm, SynchType) Then
            'the function will display an error message
            Return False
        End If

        With mvarProjectProxy.TaskFieldMappingSequence

            For index = 0 To .Count - 1
                FieldProxy = mvarFieldProxies(.Item(index))
                If Not FieldProxy Is Nothing Then
                    If SynchType = SYNCH_BIDIRECTIONAL Then
                        If Not FieldProxy.Synchronize(frm) Then
                            Synchronize = False
                            Exit Function
                        End If
                    ElseIf SynchType = SYNCH_TO_CLEARQUEST Then
                        FieldProxy.PushToCQ(frm)
                    ElseIf SynchType = SYNCH_TO_MSPROJECT Then
                        FieldProxy.PullFromCQ(frm)
                    Else
                        Synchronize = False
                        Exit Function
                    End If
                End If
            Next index
        End With

        Synchronize = True

    End Function

    ''' <summary>
    ''' Creates a new record of the task's stored type. CQMSPIntRO is set on the session before the
    ''' build and cleared here only if the build fails; RevertEntity and PerformCQDeleteEntity also
    ''' clear it.
    ''' </summary>
    Public Function BuildEntity() As Boolean

        On Error Resume Next
        mvarProjectProxy.Session.NameValue("CQMSPIntRO") = True
        ' Under On Error Resume Next, a failed BuildEntity would leave the previous record in
        ' place. Clearing it first makes the Nothing test below reliable.
        mvarEntity = Nothing
        mvarEntity = mvarProjectProxy.Session.BuildEntity(CQEntityDef)
        If mvarEntity Is Nothing Then
            mvarProjectProxy.Session.NameValue("CQMSPIntRO") = Nothing
            Return False
        End If
        Return True

    End Function
    ''' <summary>
    ''' Puts the current record into edit mode through the first action of type code 2 on its record
    ''' type. Its result is PerformCQEditEntity's Boolean.
    ''' </summary>
    Public Function EditEntity()
        Dim EntityDefObj As Object
        Dim actiontypename As String
        EntityDefObj = mvarProjectProxy.Session.GetEntityDef(CQEntityDef)
        actiontypename = getModifyActionTypeName(EntityDefObj)
        EditEntity = PerformCQEditEntity(actiontypename)

    End Function

    ''' <summary>
    ''' Validates and commits the record; Valid holds the validation message, which is empty when
    ''' the record passes. On export, the user is asked once per record type whether to fill in
    ''' required fields in a ClearQuest form or to skip records of that type. Skipped or cancelled
    ''' records are deleted.
    ''' </summary>
    Public Function CommitEntity(ByVal frm As frmProgress, Optional ByVal IsExport As Boolean = False) As Boolean
        Dim EntityDefName As String
        Dim Valid As String
        Dim bRetryCommit As Boolean
        bRetryCommit = False
        On Error GoTo errorcond

        EntityDefName = mvarEntity.GetEntityDefName


        Valid = mvarEntity.Validate()
        If Valid <> "" Then
            Dim response As MsgBoxResult
            If IsExport Then
                ' The cache stores the type name itself for "complete" and an empty string for
                ' "skip". The next test reads that decision for every later record of this type.
                If mvarProjectProxy.EntityTypesToComplete.Item(EntityDefName) Is Nothing Then
                    response = MsgBox(I18N.ResStringFormatted("strEntityHasRequiredFields", EntityDefName), MsgBoxStyle.YesNo, I18N.ResString("strAppName"))
                    If response = MsgBoxResult.Yes Then
                        mvarProjectProxy.EntityTypesToComplete.Add(EntityDefName, EntityDefName)
                    Else
                        mvarProjectProxy.EntityTypesToComplete.Add(EntityDefName, "")
                    End If
                End If

                If mvarProjectProxy.EntityTypesToComplete.Item(EntityDefName) = EntityDefName Then

                    bRetryCommit = UserEntersRequiredData(frm)
                    If Not bRetryCommit Then

                        PerformCQDeleteEntity(getDeleteActionTypeName(mvarProjectProxy.Session.GetEntityDef(mvarEntity.GetEntityDefName)))
                        frm.LogMessage(I18N.ResStringFormatted("strExportCancelled", Task.Name), False)
                        Return False
                    Else
                        ' Success returns here without reaching mvarEntity.Commit below, because
                        ' UserEntersRequiredData has already replaced mvarEntity with the record
                        ' saved through the form.
                        Return True
                    End If

                Else
                    PerformCQDeleteEntity(getDeleteActionTypeName(mvarProjectProxy.Session.GetEntityDef(mvarEntity.GetEntityDefName)))
                    frm.LogMessage(I18N.ResStringFormatted("strExportSkipped", Task.Name, Entity.GetEntityDefName), False)
                    Return False
                End If
            Else
                ' Outside export, the edits are reverted and validation runs again. If the
                ' reverted record passes, execution falls through to Commit below.
                RevertEntity()
                frm.LogMessage(I18N.ResStringFormatted("strExportCancelled", Task.Name), False)
                frm.LogMessage(vbCrLf & Valid & vbCrLf, False)

                Valid = mvarEntity.Validate()
                If Valid <> "" Then
                    MsgBox(Valid, MsgBoxStyle.Exclamation, I18N.ResString("strAppName"))
                    frm.LogMessage(I18N.ResStringFormatted("errInvalidChanges", mvarEntity.GetDisplayName), False)
                    If IsExport Then
                        PerformCQDeleteEntity(getDeleteActionTypeName(mvarProjectProxy.Session.GetEntityDef(mvarEntity.GetEntityDefName)))
                    Else
                        RevertEntity()
                    End If

                    Return False
                End If
            End If
        End If

        mvarEntity.Commit()

        Return True
' Any runtime error from validation onward lands here. An export record is deleted, any other
' record is reverted, and the error number and text are logged.
errorcond:
        If IsExport Then
            PerformCQDeleteEntity(getDeleteActionTypeName(mvarProjectProxy.Session.GetEntityDef(mvarEntity.GetEntityDefName)))
        Else
            RevertEntity()
        End If
        frm.LogMessage(I18N.ResStringFormatted("errCommit", Err.Number, Err.Description), False)
        Err.Clear()

        Return False

    End Function

    ''' <summary>
    ''' Lets the user complete an invalid record in a ClearQuest form. The in-memory record is
    ''' reverted, and the form is seeded from every field proxy's MSP value plus the saved owner and
    ''' the MSP parent. After submission, the saved record is fetched back and changed field values
    ''' are pulled into the task. Returns False on cancel or any error.
    ''' </summary>
    Private Function UserEntersRequiredData(ByVal frm As frmProgress) As Boolean


        Dim entdefname As String
        Dim cqform As CCINTSVRLib.CQForm
        Dim fpx As FieldProxy
        Dim myactrecid As Long
        Dim cqrecord As String
        Dim myowner As String
        Dim frmPullLog As frmProgress


        On Error GoTo CleanUp

        entdefname = mvarEntity.GetEntityDefName()
        myowner = ClearQuestInterface.GetEntityFieldString(mvarEntity, "Owner")


        'Note, its possible that the user modified Submitter or Owner at this point,
        'but the changes would be discarded and the export wouldn't be saved unless
        'the user enters all the required data.
        mvarEntity.Revert()

        cqform = mvarProjectProxy.CQSession.CreateForm(entdefname)
        For Each fpx In mvarFieldProxies.Values
            ' Dates are passed as text in "General Date" format; other values are passed as they
            ' are.
            If (fpx.DataType = VariantType.Date) Then
                cqform.SetFieldValue(fpx.CQFieldID, Format(fpx.MSPValue, "General Date"))
            Else
                cqform.SetFieldValue(fpx.CQFieldID, fpx.MSPValue)
            End If
        Next

        'restore owner
        cqform.SetFieldValue("Owner", myowner)
        ' The parent reference field is seeded from the MSP outline parent, so the form shows the
        ' hierarchy as it stands in the task list.
        cqform.SetFieldValue(mvarProjectProxy.CQParentReferenceField, Parent)

        ' StartForm returns the ID of the saved record, or 0 when none was saved; the next test
        ' treats 0 as cancellation.
        myactrecid = cqform.StartForm(True)

        cqform = Nothing

        If myactrecid = 0 Then
            Return False
        End If

        ' Get the record back from CQ
        cqrecord = CType(myactrecid, String)

        ' The record is read again by the returned ID converted to text, and it replaces
        ' mvarEntity so later steps see the saved record.
        mvarEntity = mvarProjectProxy.Session.GetEntity(entdefname, cqrecord)
        Dim tempstr As String

        ' A separate progress window collects the log of these pulls; the caller's frm receives
        ' nothing here.
        frmPullLog = New frmProgress
        For Each fpx In mvarFieldProxies.Values

            tempstr = ClearQuestInterface.GetEntityFieldString(mvarEntity, fpx.CQFieldID)

            ' Only fields whose ClearQuest value changed in the form are copied into the task.
            If fpx.CQValue <> tempstr Then

                fpx.CQValue = tempstr
                fpx.PullFromCQ(frmPullLog)

            End If
        Next

        ' A differing owner goes through PullOwnerFromCQ. Its False result, for example from a
        ' cancelled resource dialog, fails the whole method.
        If mvarOwner <> ClearQuestInterface.GetEntityFieldString(mvarEntity, "Owner") Then
            If Not PullOwnerFromCQ(frmPullLog) Then
                Return False
            End If
        End If

        Return True

CleanUp:

        Err.Clear()

        Return False

    End Function

    ''' <summary>
    ''' Opens the record for editing with the given action and sets CQMSPIntRO before the edit. An
    ''' empty action name or a failure returns False.
    ''' </summary>
    Public Function PerformCQEditEntity(ByVal ModifyActionName As String) As Boolean
        On Error GoTo errout
        If ModifyActionName = "" Then
            Exit Function
        End If
        mvarProjectProxy.Session.NameValue("CQMSPIntRO") = True
        mvarProjectProxy.Session.EditEntity(mvarEntity, ModifyActionName)
        Return True
errout:
    End Function
    ''' <summary>
    ''' Deletes the record with the given action and clears CQMSPIntRO. An empty name or a failure
    ''' returns False, and a failing delete jumps past the clearing.
    ''' </summary>
    Public Function PerformCQDeleteEntity(ByVal DeleteActionName As String) As Boolean
        On Error GoTo errout
        If DeleteActionName = "" Then
            Exit Function
        End If
        mvarProjectProxy.Session.DeleteEntity(mvarEntity, DeleteActionName)
        mvarProjectProxy.Session.NameValue("CQMSPIntRO") = Nothing
        Return True
errout:
    End Function

    ''' <summary>
    ''' Returns the name of the first action on the record type whose type code is 2, logging it to
    ''' the session's debug output. Returns an empty string when there is none.
    ''' </summary>
    Public Function getModifyActionTypeName(ByVal entitydefobj As OAdEntityDef) As String
        Dim key As Object
        Dim actiondefname As String
        Dim actiondeftype As String
        Dim actiondefarray As Object
        Dim modifiedactiondefname As String

        modifiedactiondefname = ""
        actiondefarray = entitydefobj.GetActionDefNames
        For Each key In actiondefarray
            actiondeftype = entitydefobj.GetActionDefType(key)
            If actiondeftype = 2 Then
                mvarProjectProxy.Session.OutputDebugString(key)
                modifiedactiondefname = key
                Exit For
            End If
        Next key

        getModifyActionTypeName = modifiedactiondefname

    End Function

    ''' <summary>
    ''' Same search as getModifyActionTypeName, but for type code 7. An empty result makes
    ''' PerformCQDeleteEntity return False without deleting.
    ''' </summary>
    Public Function getDeleteActionTypeName(ByVal entitydefobj As OAdEntityDef) As String
        Dim key As Object
        Dim actiondefname As String
        Dim actiondeftype As String
        Dim actiondefarray As Object
        Dim deleteactiondefname As String

        deleteactiondefname = ""
        actiondefarray = entitydefobj.GetActionDefNames
        For Each key In actiondefarray
            actiondeftype = entitydefobj.GetActionDefType(key)
            If actiondeftype = 7 Then
                mvarProjectProxy.Session.OutputDebugString(key)
                deleteactiondefname = key
                Exit For
            End If
        Next key

        getDeleteActionTypeName = deleteactiondefname

    End Function

    ''' <summary>
    ''' Imports the ClearQuest owner as the task's single resource assignment. If the owner's
    ''' checksum equals mvarOwnerCRC, the owner has not changed on the ClearQuest side since the
    ''' last exchange. The task is then left alone, even if its MSP resource differs.
    ''' </summary>
    Public Function PullOwnerFromCQ(ByVal frm As frmProgress) As Boolean


        Dim currowner As String
        Dim currcrc As Integer
        Dim assignment As MSProject.Assignment
        Dim currmspowner As String
        currowner = ClearQuestInterface.GetEntityFieldString(mvarEntity, "Owner")
        currcrc = GenCrc32(currowner)
        If currcrc = mvarOwnerCRC Then
            frm.LogMessage(I18N.ResStringFormatted("strImportFieldHasNotChanged", "Owner"), True)
            Return True
        Else
            ' The current MSP resource name is kept only for the log message.
            If mvarTask.Resources.Count > 0 Then
                currmspowner = mvarTask.Resources.Item(1).Name
            End If
            CQChanged = True
            ' All assignments are removed before a resource is chosen. A cancelled choice below
            ' therefore leaves the task with none.
            ' The first one is deleted until none is left, since deleting while walking the
            ' collection would skip every other one.
            Do While mvarTask.Assignments.Count > 0
                mvarTask.Assignments(1).Delete()
            Loop


            ' An empty ClearQuest owner leaves the task with no assignment, and mvarOwnerCRC is
            ' not updated on this path.
            If currowner = "" Then
                frm.LogMessage(I18N.ResStringFormatted("strImportCQChanged", "Owner", mvarProjectProxy.GetFieldName(PjField.pjTaskName), currmspowner, currowner), True)
                Return True
            Else
                ' A project with no resources switches on create-all mode, so every unmatched
                ' owner gets a new resource without asking.
                If mvarProjectProxy.Project.Resources.Count < 1 Then
                    mvarProjectProxy.CreateAllResources = True
                End If

                Dim res As MSProject.Resource
                res = mvarProjectProxy.GetMatchingMSPResource(currowner)

                ' When no MSP resource matches, the dialog offers four choices: create all, create
                ' this one, map an existing resource (renamed to the ClearQuest owner), or cancel.
                If res Is Nothing Then
                    If mvarProjectProxy.CreateAllResources Then
                        res = mvarProjectProxy.CreateMSPResourceForCQUser(currowner)
                    Else
                        Dim frmselres As New frmSelectResource(mvarProjectProxy, currowner)
                        frmselres.ShowDialog()
                        If frmselres.CreateAllResources Then
                            mvarProjectProxy.CreateAllResources = True
                        End If
                        If mvarProjectProxy.CreateAllResources Or frmselres.CreateNewResource Then
                            res = mvarProjectProxy.CreateMSPResourceForCQUser(currowner)
                        ElseIf frmselres.MapResource Then
                            res = frmselres.ResourceToMap
                            ' Renaming changes the resource itself, so every task assigned to it
                            ' shows the new name.
                            res.Name = currowner
                        Else
                            ' Cancel resets CQChanged and returns False, with the assignments
                            ' already removed.
                            CQChanged = False
                            Return False
                        End If
                    End If
                End If
                frm.LogMessage(I18N.ResStringFormatted("strImportCQChanged", "Owner", mvarProjectProxy.GetFieldName(PjField.pjTaskName), currmspowner, currowner), True)
                mvarOwnerCRC = GenCrc32(currowner)
                ' Adding an assignment with only a resource ID assigns that resource to this task.
                mvarTask.Assignments.Add(, res.ID)
                Return True
            End If
        End If

    End Function
    ''' <summary>
    ''' Exports the task's first resource as the ClearQuest owner. Extra assignments are deleted
    ''' first, and an empty owner is written when the task has none. A resource that is not a valid
    ''' ClearQuest user triggers a dialog to pick one. Returns False on cancel or when SetFieldValue
    ''' reports an error.
    ''' </summary>
    Public Function PushOwnerToCQ(ByVal frm As frmProgress) As Boolean

        Dim assignment As MSProject.Assignment
        Dim firstone As Boolean
        firstone = True

        If mvarTask.Assignments.Count > 1 Then
            For Each assignment In mvarTask.Assignments
                If firstone Then
                    firstone = False
                Else
                    assignment.Delete()
                End If
            Next
        End If

        Dim mspowner As String
        Dim res As MSProject.Resource
        If mvarTask.Assignments.Count > 0 Then
            res = mvarTask.Resources.Item(1)
            mspowner = res.Name
        Else
            mspowner = ""
        End If
        Dim cqowner As String
        cqowner = ClearQuestInterface.GetEntityFieldString(mvarEntity, "Owner")

        ' Matching names mean nothing to export, and neither the checksum nor CQChanged is
        ' touched.
        If mspowner = cqowner Then
            frm.LogMessage(I18N.ResStringFormatted("strExportFieldHasNotChanged", "Owner"), True)
            Return True
        End If

        Dim errstr As String

        CQChanged = True

        ' Clearing the owner leaves mvarOwnerCRC as it was, unlike the two paths below.
        If mspowner = "" Then
            errstr = mvarEntity.SetFieldValue("Owner", mspowner)

            If errstr <> "" Then
                Return False
            Else
                frm.LogMessage(I18N.ResStringFormatted("strExportMSPChanged", "Resources", cqowner, mspowner, "Owner"), True)
                Return True
            End If

        Else
            If mvarProjectProxy.MSPResourceIsValidCQUser(res) Then
                errstr = mvarEntity.SetFieldValue("Owner", mspowner)
                If errstr <> "" Then
                    Return False
                Else
                    frm.LogMessage(I18N.ResStringFormatted("strExportMSPChanged", "Resources", cqowner, mspowner, "Owner"), True)
                    mvarOwnerCRC = GenCrc32(mspowner)
                    Return True
                End If
            Else
                Dim frmseluser As New frmSelectUser(mvarProjectProxy, res)
                frmseluser.ShowDialog()
                If frmseluser.Cancelled Then
                    Return False
                End If
                ' The chosen user name is written to both the MSP resource and the record, so the
                ' two sides compare equal afterwards.
                res.Name = frmseluser.CQUser
                mspowner = res.Name
                errstr = mvarEntity.SetFieldValue("Owner", res.Name)
                If errstr <> "" Then
                    Return False
                Else
                    frm.LogMessage(I18N.ResStringFormatted("strExportMSPChanged", "Resources", cqowner, mspowner, "Owner"), True)
                    mvarOwnerCRC = GenCrc32(mspowner)
                    Return True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Decides the owner direction. Suppose mvarOwnerCRC is the checksum of "ownerA", the record
    ''' now says "ownerB" and the task "ownerC". The record's checksum differs, so ClearQuest
    ''' changed and ownerB is pulled. Had the record still said "ownerA", ownerC would be pushed.
    ''' Any SynchType other than 0 or 1 pulls.
    ''' </summary>
    Public Function SynchronizeOwner(ByVal frm As frmProgress, ByVal SynchType As Integer) As Boolean


        Dim res As MSProject.Resource
        Dim mspowner As String
        If mvarTask.Assignments.Count > 0 Then
            res = mvarTask.Resources.Item(1)
            mspowner = res.Name
        Else
            mspowner = ""
        End If

        Dim cqowner As String
        cqowner = ClearQuestInterface.GetEntityFieldString(mvarEntity, "Owner")

        ' Equal names end here, whatever SynchType asks for.
        If mspowner = cqowner Then
            frm.LogMessage(I18N.ResStringFormatted("strExportFieldHasNotChanged", "Owner"), True)
            Return True
        End If

        Dim cqcrc As Integer
        Dim mspcrc As Integer
        cqcrc = GenCrc32(cqowner)
        mspcrc = GenCrc32(mspowner)

        If SynchType = SYNCH_BIDIRECTIONAL Then
            If cqcrc <> mvarOwnerCRC Then
                Return PullOwnerFromCQ(frm)
            Else
                Return PushOwnerToCQ(frm)
            End If
        ElseIf SynchType = SYNCH_TO_CLEARQUEST Then
            Return PushOwnerToCQ(frm)
        Else
            Return PullOwnerFromCQ(frm)
        End If



    End Function

    ''' <summary>
    ''' Reloads the record from ClearQuest, discarding any error.
    ''' </summary>
    Public Function ReloadEntity()

        On Error GoTo CleanUp

        If Not mvarEntity Is Nothing Then
            mvarEntity.Reload()
        End If
        Exit Function

CleanUp:
        Err.Clear()
    End Function

    ''' <summary>
    ''' Writes the MSP outline parent's record ID into the record's parent reference field. A
    ''' detected cycle is logged but returns True, so the export goes on with the parent unchanged.
    ''' Any runtime error returns False.
    ''' </summary>
    Public Function PushParentToCQ(ByVal frm As frmProgress) As Boolean
        Dim mspparent As String
        Dim cqparent As String
        Dim errstr As String
        On Error GoTo CleanUp
        mspparent = Parent
        cqparent = ClearQuestInterface.GetEntityFieldString(mvarEntity, Me.ProjectProxy.CQParentReferenceField)

        If IsParentChildCyclic(mspparent, cqparent) Then
            frm.LogMessage(I18N.ResStringFormatted("strCyclicRelationship"), False)
            Return True
        End If

        If mspparent = cqparent Then
            frm.LogMessage(I18N.ResStringFormatted("strExportFieldHasNotChanged", "Parent"), True)
            Return True
        End If


        ' SetFieldValue returns an error message, which is empty on success.
        errstr = mvarEntity.SetFieldValue(Me.ProjectProxy.CQParentReferenceField, mspparent)
        If errstr <> "" Then
            Return False
        Else
            CQChanged = True
            mvarParentCRC = GenCrc32(mspparent)
            frm.LogMessage(I18N.ResStringFormatted("strExportMSPChanged", "Parent", cqparent, mspparent, Me.ProjectProxy.CQParentReferenceField), True)
            Return True
        End If
CleanUp:
        Return False
    End Function

    ''' <summary>
    ''' Moves the task under the task of the record named by the ClearQuest parent reference,
    ''' through ProjectProxy.SetCQParent. With no error handler here, errors reach the caller.
    ''' </summary>
    Public Function PullParentFromCQ(ByVal frm As frmProgress) As Boolean

        Dim mspparent As String
        Dim cqparent As String

        mspparent = Parent
        cqparent = ClearQuestInterface.GetEntityFieldString(mvarEntity, Me.ProjectProxy.CQParentReferenceField)

        If IsParentChildCyclic(mspparent, cqparent) Then
            frm.LogMessage(I18N.ResStringFormatted("strCyclicRelationship"), False)
            Return True
        End If

        If mspparent = cqparent Then
            frm.LogMessage(I18N.ResStringFormatted("strExportFieldHasNotChanged", "Parent"), True)
            Return True
        End If

        mvarProjectProxy.SetCQParent(CQEntityID, cqparent)
        mvarParentCRC = GenCrc32(cqparent)
        frm.LogMessage(I18N.ResStringFormatted("strImportCQChanged", Me.ProjectProxy.CQParentReferenceField, "Parent", mspparent, cqparent), True)
        Return True

    End Function
    ''' <summary>
    ''' Applies the same decision as SynchronizeOwner to the parent. A ClearQuest parent whose
    ''' checksum differs from mvarParentCRC is pulled; otherwise the MSP parent is pushed. The cycle
    ''' check happens inside those two methods.
    ''' </summary>
    Public Function SynchronizeParent(ByVal frm As frmProgress, ByVal SynchType As Integer)
        Dim mspparent As String
        Dim cqparent As String

        mspparent = Parent
        cqparent = ClearQuestInterface.GetEntityFieldString(mvarEntity, Me.ProjectProxy.CQParentReferenceField)

        If mspparent = cqparent Then
            frm.LogMessage(I18N.ResStringFormatted("strExportFieldHasNotChanged", "Parent"), True)
            Return True
        End If
        Dim cqcrc As Integer
        Dim mspcrc As Integer
        cqcrc = GenCrc32(cqparent)
        mspcrc = GenCrc32(mspparent)

        If SynchType = SYNCH_BIDIRECTIONAL Then
            If cqcrc <> mvarParentCRC Then
                Return PullParentFromCQ(frm)
            Else
                Return PushParentToCQ(frm)
            End If
        ElseIf SynchType = SYNCH_TO_CLEARQUEST Then
            Return PushParentToCQ(frm)
        Else
            Return PullParentFromCQ(frm)
        End If
    End Function

    ''' <summary>
    ''' Discards unsaved record edits and clears the CQMSPIntRO session value. If Revert fails, the
    ''' jump to CleanUp skips the clearing.
    ''' </summary>
    Public Function RevertEntity()
        On Error GoTo CleanUp

        If Not mvarEntity Is Nothing Then
            mvarEntity.Revert()
        End If

        'Clear the value set in buildentity:
        mvarProjectProxy.Session.NameValue("CQMSPIntRO") = Nothing
        Exit Function

CleanUp:
        Err.Clear()

    End Function

    ''' <summary>
    ''' Detects a parent loop between the two sides. With an MSP parent P, it reports a cycle when
    ''' P's ClearQuest parent is this task's record, e.g. task 20 under 10 in MSP while record 10
    ''' names 20 as parent. With only a ClearQuest parent Q, it reports a cycle when Q's task sits
    ''' directly under this task.
    ''' </summary>
    Public Function IsParentChildCyclic(ByVal mspparent As String, ByVal cqparent As String) As Boolean
        Dim CheckTask As MSProject.Task
        'If this task has a parent
        If mspparent <> "" Then
            'Get the parent
            CheckTask = ProjectProxy.FindAssociatedTask(mspparent)
            ' The two-argument constructor gives the temporary proxy the project's ID and type
            ' fields, so it can read the parent task's record ID and type.
            Dim TempTP As New TaskProxy(CheckTask, mvarProjectProxy)
            TempTP.Entity = mvarProjectProxy.Session.GetEntity(TempTP.CQEntityDef, TempTP.CQEntityID)

            'Get the parent of the parent
            Dim TempCQParent As String = ClearQuestInterface.GetEntityFieldString(TempTP.Entity, ProjectProxy.CQParentReferenceField)

            'If the parent of the parent is the same as the current task, then we have cyclic dependancy
            If TempCQParent <> "" And StrComp(TempCQParent, CQEntityID) = 0 Then
                Return True
            End If
        ElseIf cqparent <> "" Then
            CheckTask = ProjectProxy.FindAssociatedTask(cqparent)
            If CheckTask Is Nothing Then
                Return False
            ElseIf CheckTask.OutlineParent IsNot Nothing AndAlso Task.ID = CheckTask.OutlineParent.ID Then
                Return True
            End If
        End If
        Return False
    End Function
End Class
