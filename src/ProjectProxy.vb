''' <summary>
''' Links one Project document to a ClearQuest database. The link settings, field mappings and
''' record types live in the project's custom document properties. Setting Project loads them, and
''' when every link value is present it opens a session through ConnectToClearQuest, which the user,
''' field-definition and choice-list queries then depend on. Field mappings sit in a Hashtable keyed
''' by record type and ClearQuest field, alongside a list of Project field IDs in first-mapped
''' order. Parent links from ClearQuest are queued with SetCQParent and applied by
''' ApplyParentChildRelationships and SetParent, which move tasks by cloning them under the new
''' parent.
''' </summary>
Public Class ProjectProxy

    'contains references to the project and the ClearQuest DB the project is linked to

    Private Const PROJ_FILE_FORMAT_VERSION As String = "ClearQuestIntegrationData:FileFormatVersion"
    ''' <summary>
    ''' These names, together with PROJ_FILE_FORMAT_VERSION above, are the custom document property
    ''' keys that ReadProperties reads and WriteProperties writes. The mapping and record-type keys
    ''' also serve as stems: text past the first 255 characters goes to the same name with 2, 3, …
    ''' appended.
    ''' </summary>
    Private Const PROJ_CALLER_ID As String = "ClearQuestIntegrationData:CallerID"
    Private Const PROJ_DATABASE_NAME As String = "ClearQuestIntegrationData:DB"
    Private Const PROJ_TASK_ID As String = "ClearQuestIntegrationData:TID"
    Private Const PROJ_TASK_TYPE As String = "ClearQuestIntegrationData:Type"
    Private Const PROJ_TASK_DATA As String = "ClearQuestIntegrationData:Data"
    Private Const PROJ_TASK_DATA2 As String = "ClearQuestIntegrationData:Data2"
    Private Const PROJ_TASK_DATA3 As String = "ClearQuestIntegrationData:Data3"
    Private Const PROJ_TASK_FIELD_MAPPING As String = "ClearQuestIntegrationData:TaskFieldMapping"
    Private Const PROJ_PARENT_CHILD_MAPPING As String = "ClearQuestIntegrationData:ParentChildMapping"
    Private Const PROJ_CQ_RECORD_TYPES As String = "ClearQuestIntegrationData:CQRecordTypes"

    ''' <summary>
    ''' The linked project. Every property read or write and every task lookup goes through it, so
    ''' it must be set, through Project or the one-argument constructor, before any of those calls.
    ''' </summary>
    Private mvarProject As MSProject.Project
    ''' <summary>
    ''' ReadProperties raises any stored value below 2 to 1, which marks the old layout;
    ''' ValidateFileFormatVersion accepts values above 1 as current.
    ''' </summary>
    Private mvarFileFormatVersion As Integer
    ''' <summary>
    ''' Caller ID and database name saved with the link. ConnectToClearQuest replaces the name with
    ''' the one the session actually opened.
    ''' </summary>
    Private mvarCQCallerID As String
    Private mvarCQDatabaseName As String

    Private mvarTaskCQDataField As Integer 'field for storing data about the relationship to ClearQuest
    ''' <summary>
    ''' Like mvarTaskCQDataField, these hold Project custom field IDs rather than values, and 0
    ''' means not assigned. HasLinkData and ValidateFileFormatVersion test for that 0.
    ''' </summary>
    Private mvarTaskCQDataField2 As Integer
    Private mvarTaskCQDataField3 As Integer
    Private mvarTaskCQEntityDefField As Integer 'field containing the EntityDef a Task is linked to
    Private mvarTaskCQEntityIDField As Integer 'field containing the EntityID a Task is linked to
    ''' <summary>
    ''' Record type names, kept unique by AddCQRecordType and saved as one string in which each name
    ''' ends with a space.
    ''' </summary>
    Private mvarCQRecordTypes As New ArrayList
    ''' <summary>
    ''' The key is the record type, a dot and the ClearQuest field (e.g. "Defect.Headline"); the
    ''' value is a FieldMapping. AddTaskFieldMapping keeps both the ClearQuest field and the Project
    ''' field unique per record type.
    ''' </summary>
    Private mvarTaskFieldMappings As New Hashtable
    ''' <summary>
    ''' Project field IDs in the order they were first mapped, with no duplicates. The eleven
    ''' default fields enter only as one block, appended by AddDefaultTaskFieldMappingSequence.
    ''' </summary>
    Private mvarTaskFieldMappingSequence As New ArrayList
    ''' <summary>
    ''' The fixed order of the eleven default fields, filled by AddDefaultTaskFieldMappingSequence.
    ''' </summary>
    Private mvarDefaultTaskFieldMappingSequence As New ArrayList
    ''' <summary>
    ''' Name of the ClearQuest field that holds a record's parent. It is saved with the enabled flag
    ''' as "name,1" or "name,0".
    ''' </summary>
    Private mvarCQParentReferenceField As String
    Private mvarParentChildMappingEnabled As Boolean
    ''' <summary>
    ''' Maps a child ClearQuest ID to the wanted parent ID. SetCQParent fills it and
    ''' ApplyParentChildRelationships reads it; Add raises an error on a second entry for the same
    ''' child.
    ''' </summary>
    Private mvarCQParents As New Hashtable

    ''' <summary>
    ''' Two views of one connection: mvarCQSession is the CCINTSVRLib session and mvarSession is its
    ''' OAdSession. Both are set together at the end of a successful ConnectToClearQuest, and
    ''' Connected tests only mvarSession.
    ''' </summary>
    Private mvarSession As ClearQuestOleServer.Session
    Private mvarCQSession As CCINTSVRLib.CQSession
    Private mvarCreateAllResources As Boolean = False
    Public EntityTypesToComplete As New Hashtable

    ''' <summary>
    ''' Leaves the project unset. Project must be assigned before any property read or write, since
    ''' those all go through mvarProject.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigning through the property means construction also reads the saved settings and, if a
    ''' full link is found, connects at once.
    ''' </summary>
    Public Sub New(ByVal proj As MSProject.Project)
        Project = proj
    End Sub

    Public Property Project() As MSProject.Project
        Get
            Return mvarProject
        End Get
        Set(ByVal Value As MSProject.Project)
            'set a reference to the project.
            'if we find linkage data, try to connect to ClearQuest
            mvarProject = Value
            ' The field is assigned before this test, so a Nothing value clears the reference and
            ' then raises the error.
            If Not IsNothing(mvarProject) Then
                ' Loading comes first because HasLinkData and ConnectToClearQuest both depend on
                ' the field IDs, names and file format version that ReadProperties fills.
                ReadProperties()
                If HasLinkData() Then
                    ' A failed connection returns False, which is ignored here. The project stays
                    ' loaded, but Connected then reports False.
                    ConnectToClearQuest(mvarCQCallerID, mvarCQDatabaseName)
                End If
            Else
                Error 424
            End If
        End Set
    End Property
    Public ReadOnly Property CQDatabaseName() As String
        Get
            Return mvarCQDatabaseName
        End Get
    End Property
    Public ReadOnly Property CQCallerID() As String
        Get
            Return mvarCQCallerID
        End Get
    End Property
    Public ReadOnly Property CQSession() As CCINTSVRLib.CQSession
        Get
            Return mvarCQSession
        End Get
    End Property
    Public ReadOnly Property Session() As ClearQuestOleServer.Session
        Get
            Return mvarSession
        End Get
    End Property
    ''' <summary>
    ''' These setters change only this object. The values reach the project file when
    ''' WriteProperties or RecordLinkData runs.
    ''' </summary>
    Public Property TaskCQDataField() As Integer
        Get
            Return mvarTaskCQDataField
        End Get
        Set(ByVal Value As Integer)
            mvarTaskCQDataField = Value
        End Set
    End Property
    Public Property TaskCQDataField2() As Integer
        Get
            Return mvarTaskCQDataField2
        End Get
        Set(ByVal Value As Integer)
            mvarTaskCQDataField2 = Value
        End Set
    End Property
    Public Property TaskCQDataField3() As Integer
        Get
            Return mvarTaskCQDataField3
        End Get
        Set(ByVal Value As Integer)
            mvarTaskCQDataField3 = Value
        End Set
    End Property
    Public Property TaskCQEntityDefField() As Integer
        Get
            Return mvarTaskCQEntityDefField
        End Get
        Set(ByVal Value As Integer)
            mvarTaskCQEntityDefField = Value
        End Set
    End Property
    Public Property TaskCQEntityIDField() As Integer
        Get
            Return mvarTaskCQEntityIDField
        End Get
        Set(ByVal Value As Integer)
            mvarTaskCQEntityIDField = Value
        End Set
    End Property
    Public Property CreateAllResources() As Boolean
        Get
            Return mvarCreateAllResources
        End Get
        Set(ByVal Value As Boolean)
            mvarCreateAllResources = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live Hashtable, so a caller that adds or removes entries directly bypasses the
    ''' uniqueness checks in AddTaskFieldMapping and the sequence bookkeeping.
    ''' </summary>
    Public ReadOnly Property TaskFieldMappings() As Hashtable
        Get
            Return mvarTaskFieldMappings
        End Get
    End Property
    Public Property ParentChildMappingEnabled() As Boolean
        Get
            Return mvarParentChildMappingEnabled
        End Get
        Set(ByVal Value As Boolean)
            mvarParentChildMappingEnabled = Value
        End Set
    End Property
    Public Property CQParentReferenceField() As String
        Get
            Return mvarCQParentReferenceField
        End Get
        Set(ByVal Value As String)
            mvarCQParentReferenceField = Value
        End Set
    End Property
    Public Property FileFormatVersion() As Integer
        Get
            Return mvarFileFormatVersion
        End Get
        Set(ByVal Value As Integer)
            mvarFileFormatVersion = Value
        End Set
    End Property
    ''' <summary>
    ''' Live list of Project field IDs. AddTaskFieldMapping appends to it, but
    ''' RemoveTaskFieldMapping never removes entries from it.
    ''' </summary>
    Public ReadOnly Property TaskFieldMappingSequence() As ArrayList
        Get
            Return mvarTaskFieldMappingSequence
        End Get
    End Property
    Public ReadOnly Property DefaultTaskFieldMappingSequence() As ArrayList
        Get
            Return mvarDefaultTaskFieldMappingSequence
        End Get
    End Property
    ''' <summary>
    ''' Live list. ClearCQRecordTypes swaps in a new list, so a reference taken earlier no longer
    ''' follows the project's record types.
    ''' </summary>
    Public ReadOnly Property CQRecordTypes() As ArrayList
        Get
            Return mvarCQRecordTypes
        End Get
    End Property
    ''' <summary>
    ''' Connects through a series of gates: the file format check (which may run the conversion
    ''' dialog), the server application, the session for CallerID and Database, then the code-page
    ''' and database-name checks. The session fields, caller ID and database name are stored only
    ''' when every gate passes. Any runtime error on the way shows the unable-to-connect message and
    ''' returns False.
    ''' </summary>
    Public Function ConnectToClearQuest(ByVal CallerID As String, ByVal Database As String) As Boolean

        'connects to ClearQuest
        'if the specified database is not available the user will be presented with the list of
        'available databases, so it is possible that a database other than the database specified
        'will be connected to.

        On Error GoTo errclear
        ' Runs before any server call, so an old-layout project is converted, or the connection
        ' refused, while no session exists yet.
        If Not ValidateFileFormatVersion() Then Return False

        Dim cqapp As CCINTSVRLib.CQApplication
        Dim cqsess As CCINTSVRLib.CQSession

        cqapp = ClearQuestInterface.ConnectToClearQuestServer()
        ' Returns without a message. Only the session step and the steps after it can reach
        ' errclear's message box.
        If cqapp Is Nothing Then Return False

        ' The empty arguments leave the middle optional parameters of GetSession at their
        ' defaults.
        cqsess = cqapp.GetSession(CallerID, , , Database)

        ' A missing session counts as a connection failure and jumps to the shared error message.
        If cqsess Is Nothing Then GoTo errclear
        ' A non-empty ratl:codePageMismatch value on the new session blocks the link, and the
        ' server connection is dropped before returning.
        If Not cqsess.OAdSession.NameValue("ratl:codePageMismatch") = "" Then
            MsgBox(I18N.ResString("errCodePageMismatch"))
            ClearQuestInterface.DisconnectFromClearQuestServer()
            cqsess = Nothing
            Return False
        End If

        'validate database name
        If Not ValidateDBName(cqsess, Database) Then
            cqsess = Nothing
            Return False
        End If

        ' Stored only after all checks pass, so a failed attempt leaves any earlier session in
        ' place.
        mvarCQSession = cqsess
        mvarSession = cqsess.OAdSession
        mvarCQCallerID = CallerID
        ' Takes the name from the open session, not from the argument. A different database that
        ' the user accepted in ValidateDBName therefore becomes the saved one.
        mvarCQDatabaseName = mvarSession.GetSessionDatabase.GetDatabaseName()
        Return True

errclear:
        MsgBox(I18N.ResString("errUnableToConnect"), MsgBoxStyle.Critical, I18N.ResString("strAppName"))
        Return False
    End Function
    ''' <summary>
    ''' Returns True without asking when no database was requested or when the session's database
    ''' matches. When a specific name was requested and a different one opened, the first branch is
    ''' empty, so control falls through to the Yes/No prompt and its answer is the result. Example:
    ''' expected "A" and opened "B" shows the prompt; expected "" and opened "B" returns True.
    ''' </summary>
    Private Function ValidateDBName(ByVal cqsess As CCINTSVRLib.CQSession, ByVal ExpectedDatabase As String) As Boolean
        Dim database As ClearQuestOleServer.OAdDBDescription
        Dim sess As ClearQuestOleServer.Session

        sess = cqsess.OAdSession
        database = CType(sess.GetSessionDatabase(), ClearQuestOleServer.OAdDBDescription)

        'get the database name
        If database.GetDatabaseName() <> ExpectedDatabase And ExpectedDatabase <> "" Then
        ElseIf database.GetDatabaseName() <> ExpectedDatabase And ExpectedDatabase = "" Then
            Return True 'a ClearQuest session is now connected but we don't care which one
        Else
            'ok
            Return True
        End If


        ' Reached only through the empty first branch, that is, when a named database was
        ' requested and a different one is open.
        Return (MsgBox(I18N.ResStringFormatted("errWrongDatabase", ExpectedDatabase, database.GetDatabaseName()), MsgBoxStyle.YesNo, I18N.ResString("strAppName")) = MsgBoxResult.Yes)
    End Function
    ''' <summary>
    ''' Passes projects in the current format (version 2 or more) and projects with no link data at
    ''' all. Anything else is an old-layout link that has to go through frmConvertFileFormat first.
    ''' Declining the prompt or a failed conversion returns False, and ConnectToClearQuest then
    ''' refuses to connect.
    ''' </summary>
    Public Function ValidateFileFormatVersion() As Boolean
        If mvarFileFormatVersion > 1 Then Return True
        ' In Visual Basic a String compared with Nothing is also equal when it is "", so empty
        ' names count as unset here.
        If mvarTaskCQDataField = 0 And mvarTaskCQDataField2 = 0 And mvarTaskCQDataField3 = 0 And mvarTaskCQEntityDefField = 0 And mvarTaskCQEntityIDField = 0 And mvarCQCallerID = Nothing And mvarCQDatabaseName = Nothing Then Return True  'saving to a new file
        If MsgBox(I18N.ResString("strFileFormatIncorrect"), MsgBoxStyle.YesNo, I18N.ResString("strAppName")) = MsgBoxResult.Yes Then
            ' The form receives this proxy, and only its ConvertedSuccessfully flag decides the
            ' result.
            Dim frm As New frmConvertFileFormat(Me)
            frm.ShowDialog()
            If frm.ConvertedSuccessfully Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Tests only whether the OAd session reference is set.
    ''' </summary>
    Public Function Connected() As Boolean
        Return Not (mvarSession Is Nothing)
    End Function
    ''' <summary>
    ''' All seven values must be set: the five field IDs non-zero and both names non-empty, since
    ''' Visual Basic treats "" as equal to Nothing. A single missing value, such as DataField3 = 0
    ''' in an old-layout file, makes this False, and Project's setter then does not try to connect.
    ''' </summary>
    Public Function HasLinkData() As Boolean
        'returns true if the project contains the properties necessary
        'to indicate that the UIW is linked to a ClearQuest database

        If Not mvarTaskCQDataField = 0 And Not mvarTaskCQDataField2 = 0 And Not mvarTaskCQDataField3 = 0 And Not mvarTaskCQEntityDefField = 0 And Not mvarTaskCQEntityIDField = 0 And Not mvarCQCallerID = Nothing And Not mvarCQDatabaseName = Nothing Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Fills the scalar fields first, then the record types, the field mappings and the
    ''' parent-child setting. Missing integer properties read as 0 and missing strings as Nothing.
    ''' The collections are not cleared first; reading again adds only new entries, because
    ''' AddCQRecordType and AddTaskFieldMapping reject duplicates.
    ''' </summary>
    Public Function ReadProperties()
        'read the properties from the project and store their values in
        'class properties

        mvarFileFormatVersion = GetCustomInteger(PROJ_FILE_FORMAT_VERSION)
        mvarCQCallerID = GetCustomString(PROJ_CALLER_ID)
        mvarCQDatabaseName = GetCustomString(PROJ_DATABASE_NAME)

        mvarTaskCQDataField = GetCustomInteger(PROJ_TASK_DATA)
        mvarTaskCQDataField2 = GetCustomInteger(PROJ_TASK_DATA2)
        mvarTaskCQDataField3 = GetCustomInteger(PROJ_TASK_DATA3)
        mvarTaskCQEntityDefField = GetCustomInteger(PROJ_TASK_TYPE)
        mvarTaskCQEntityIDField = GetCustomInteger(PROJ_TASK_ID)

        ' A missing version property reads as 0. Both 0 and 1 become 1, the old layout that
        ' ValidateFileFormatVersion asks the user to convert.
        If mvarFileFormatVersion < 2 Then mvarFileFormatVersion = 1

        ReadCQRecordTypes()
        ReadTaskFieldMappings()
        ReadParentChildMappings()
    End Function
    ''' <summary>
    ''' Parses "field,flag". The text before the first comma is the parent reference field, and the
    ''' last character of the whole string is the flag. Example: "Parent,1" gives the field "Parent"
    ''' with mapping enabled; a missing property, or one with no comma, gives an empty field with
    ''' mapping disabled.
    ''' </summary>
    Public Function ReadParentChildMappings()
        Dim mappinginfo As String
        Dim mappingpos As Integer
        Dim CQParentReferenceField As String
        Dim childparent As String

        mappinginfo = GetCustomString(PROJ_PARENT_CHILD_MAPPING)
        ' InStr returns 0 when there is no comma or the property is missing, and that selects the
        ' defaults below.
        mappingpos = InStr(1, mappinginfo, ",", CompareMethod.Text)

        If mappingpos < 1 Then
            CQParentReferenceField = ""
            childparent = "0"
        Else
            CQParentReferenceField = Left$(mappinginfo, (mappingpos - 1))
            childparent = Right$(mappinginfo, 1)
        End If

        Me.CQParentReferenceField = CQParentReferenceField
        ' Any flag other than "1", including a longer value whose last character is something
        ' else, disables mapping.
        If childparent = "1" Then
            Me.ParentChildMappingEnabled = True
        Else
            Me.ParentChildMappingEnabled = False
        End If
    End Function
    ''' <summary>
    ''' Rebuilds the mapping table from the string WriteTaskFieldMappings produced: space-separated
    ''' entries of the form Type.Field=MSPField,Precedence,DataType, spread over numbered properties
    ''' when longer than 255 characters. Each parsed entry goes through AddTaskFieldMapping, so
    ''' duplicates and conflicts are dropped, and the field-order list is rebuilt as a side effect.
    ''' </summary>
    Public Function ReadTaskFieldMappings()
        Dim mappinginfo As String
        Dim nextmapping As String
        Dim endreadmappings As Boolean
        Dim nextpropnum As Integer

        Dim EntityDef As String
        Dim entrypos As Integer

        Dim MSPField As Integer
        Dim Master As Integer
        Dim CQEntityDef As String
        Dim CQField As String

        Dim fieldpos As Integer
        Dim entry As String
        Dim DataType As Integer

        mappinginfo = GetCustomString(PROJ_TASK_FIELD_MAPPING)

        ' Continuation chunks carry the suffixes 2, 3, and so on. Reading stops at the first
        ' missing or empty one, so a gap in the numbering loses everything after it.
        nextpropnum = 2
        endreadmappings = False

        Do While endreadmappings = False
            nextmapping = GetCustomString(PROJ_TASK_FIELD_MAPPING & nextpropnum)
            If nextmapping Is Nothing Then
                endreadmappings = True
            Else
                mappinginfo = mappinginfo & nextmapping
            End If
            nextpropnum = nextpropnum + 1
        Loop

        ' Both Nothing and "" compare equal to Nothing here, so an empty mapping string adds
        ' nothing.
        If Not mappinginfo = Nothing Then
            fieldpos = 1
            endreadmappings = False
            ' An error in a malformed entry jumps to nextentry, which skips just that entry's
            ' AddTaskFieldMapping.
            On Error GoTo nextentry
            Do Until endreadmappings = True
                'isolate an entity's data
                entrypos = InStr(fieldpos + 1, mappinginfo, " ", CompareMethod.Text)
                ' The space search starts at fieldpos + 1 and finds the end of the current entry;
                ' when none is left, the entry runs to the end of the string and this is the last
                ' pass. Example: in "Defect.Headline=5,1,1 Defect.Owner=7,1,1" the first entry is
                ' "Defect.Headline=5,1,1", and fieldpos then moves past the space to the second
                ' entry.
                If entrypos = 0 Then
                    entrypos = mappinginfo.Length + 1
                    endreadmappings = True
                End If
                entry = Mid(mappinginfo, fieldpos, entrypos - fieldpos)

                'split the entity name from the field list
                fieldpos = InStr(1, entry, "=", CompareMethod.Text)
                ' EntityDef is still the "Type.Field" pair at this point, e.g. "Defect.Headline".
                ' It is split at its first dot further down.
                EntityDef = Mid(entry, 1, fieldpos - 1)

                'split the fields from the entitydef's data
                entry = Mid(entry, fieldpos + 1)

                'read each field
                fieldpos = InStr(1, entry, ",", CompareMethod.Text)
                ' The three comma-separated numbers are the Project field ID, the precedence (held
                ' here as Master) and the data type; "5,1,1" gives 5, 1 and 1.
                MSPField = CType(Mid(entry, 1, fieldpos - 1), Integer)
                entry = Mid(entry, fieldpos + 1)

                fieldpos = InStr(1, entry, ",", CompareMethod.Text)
                Master = CType(Mid(entry, 1, fieldpos - 1), Integer)
                DataType = CType(Mid(entry, fieldpos + 1), Integer)

                'now get the CQ entitydef and field
                CQEntityDef = Left(EntityDef, InStr(1, EntityDef, ".", CompareMethod.Text) - 1)
                ' Everything after the first dot becomes the ClearQuest field, so a field name
                ' that itself contains dots stays whole.
                CQField = Right(EntityDef, EntityDef.Length - InStr(1, EntityDef, ".", CompareMethod.Text))

                ' An Integer equals Nothing only when it is 0, so entries whose Project field
                ' parsed as 0 are skipped.
                If Not (EntityDef = Nothing Or MSPField = Nothing) Then
                    AddTaskFieldMapping(CQEntityDef, CQField, MSPField, Master, DataType)
                End If
nextentry:
                ' Moves past the delimiting space. entrypos was computed at the start of this
                ' pass, so the error path also lands on the next entry.
                fieldpos = entrypos + 1
            Loop
        End If
    End Function
    ''' <summary>
    ''' Writes every saved value back as a custom property, each one replacing the previous property
    ''' of the same name. SetCustomProperty adds only String and Integer values, so a Nothing caller
    ''' ID or database name ends up deleting its property.
    ''' </summary>
    Public Function WriteProperties()
        'write the class properties to the project

        SetCustomProperty(PROJ_FILE_FORMAT_VERSION, mvarFileFormatVersion)
        SetCustomProperty(PROJ_CALLER_ID, mvarCQCallerID)
        SetCustomProperty(PROJ_DATABASE_NAME, mvarCQDatabaseName)

        SetCustomProperty(PROJ_TASK_DATA, mvarTaskCQDataField)
        SetCustomProperty(PROJ_TASK_DATA2, mvarTaskCQDataField2)
        SetCustomProperty(PROJ_TASK_DATA3, mvarTaskCQDataField3)
        SetCustomProperty(PROJ_TASK_TYPE, mvarTaskCQEntityDefField)
        SetCustomProperty(PROJ_TASK_ID, mvarTaskCQEntityIDField)

        WriteCQRecordTypes()
        WriteTaskFieldMappings()
        WriteParentChildMappings()
    End Function
    ''' <summary>
    ''' Writes the form that ReadParentChildMappings parses: the field "Parent" with mapping enabled
    ''' becomes "Parent,1". A Nothing field name concatenates as empty, giving ",1".
    ''' </summary>
    Public Function WriteParentChildMappings()
        Dim mappings As String = mvarCQParentReferenceField

        If Me.ParentChildMappingEnabled Then
            mappings &= ",1"
        Else
            mappings &= ",0"
        End If

        SetCustomProperty(PROJ_PARENT_CHILD_MAPPING, mappings)
    End Function
    ''' <summary>
    ''' Writes each FieldMapping as Type.Field=MSPField,Precedence,DataType, joined by single
    ''' spaces. The result is split into 255-character custom properties, and higher-numbered chunks
    ''' left over from an earlier, longer string are deleted. Entries come out in Hashtable
    ''' enumeration order, which need not match the order they were added; reading them back does
    ''' not depend on that order.
    ''' </summary>
    Public Function WriteTaskFieldMappings()
        Dim oProperties As Object
        Dim de As IDictionaryEnumerator
        Dim mappings As String
        Dim propindex As Integer

        'concatenate the field mappings into a single string delimited by spaces
        de = mvarTaskFieldMappings.GetEnumerator()
        If de.MoveNext() Then
            ' Members of the FieldMapping are reached late-bound. Precedence is the value that
            ' ReadTaskFieldMappings reads back as Master.
            mappings = de.Value.CQRecordType & "." & de.Value.CQField & "=" & de.Value.MSPField & "," & de.Value.Precedence & "," & de.Value.DataType
            Do While de.MoveNext()
                mappings = mappings & " " & de.Value.CQRecordType & "." & de.Value.CQField & "=" & de.Value.MSPField & "," & de.Value.Precedence & "," & de.Value.DataType
            Loop
        Else
            mappings = ""
        End If

        'save the string to the project's custom properties.
        'custom properties are limited to 255 characters, so if
        'the string is longer than 255 characters, spread it over
        'several properties.

        propindex = 2
        ' Example: a 600-character string goes to the base property (characters 1–255), suffix 2
        ' (256–510) and suffix 3 (511–600). The slice for suffix 4 is empty, which ends the loop
        ' with propindex = 4.
        If mappings.Length <= 255 Then
            SetCustomProperty(PROJ_TASK_FIELD_MAPPING, mappings)
        Else

            Dim done As Boolean = False

            SetCustomProperty(PROJ_TASK_FIELD_MAPPING, Left$(mappings, 255))

            Do Until done = True
                'get the next 255 characters
                Dim splitstring As String
                ' 255 * (propindex - 1) + 1 is the first character of chunk propindex: 256 for
                ' chunk 2, 511 for chunk 3.
                splitstring = Mid(mappings, (255 * (propindex - 1)) + 1, 255)
                If splitstring Is "" Then
                    done = True
                Else
                    SetCustomProperty(PROJ_TASK_FIELD_MAPPING & propindex, splitstring)
                    propindex = propindex + 1
                End If
            Loop
        End If

        'remove the properties left over from a longer mapping string
        On Error GoTo errclear
        ' propindex now names the first chunk that was not written, which is 2 when everything fit
        ' in one property. Deleting from there on removes stale chunks, and the first missing name
        ' raises the error that leaves this otherwise endless loop. Example: a string that used to
        ' need three chunks but now fits in one deletes suffixes 2 and 3, then fails on 4.
        oProperties = mvarProject.CustomDocumentProperties()
        Do
            oProperties(PROJ_TASK_FIELD_MAPPING & propindex).Delete()
            propindex = propindex + 1
        Loop

errclear:
    End Function
    ''' <summary>
    ''' Marks the project as linked by storing the five field IDs and both names, then saves all the
    ''' settings. The Long arguments are narrowed to the Integer fields on assignment.
    ''' </summary>
    Public Sub RecordLinkData(ByVal taskCQID As Long, ByVal taskCQType As Long, ByVal taskCQData As Long, ByVal taskCQData2 As Long, ByVal taskCQData3 As Long, ByVal CallerID As String, ByVal Database As String)
        'record the CQ EntityDef, user ID and DB name to indicate
        'that the project is now linked
        mvarTaskCQEntityIDField = taskCQID
        mvarTaskCQEntityDefField = taskCQType
        mvarTaskCQDataField = taskCQData
        mvarTaskCQDataField2 = taskCQData2
        mvarTaskCQDataField3 = taskCQData3
        mvarCQCallerID = CallerID
        mvarCQDatabaseName = Database
        ' Also writes the record types, the mappings and the parent-child setting, not just the
        ' values set above.
        WriteProperties()
    End Sub
    ''' <summary>
    ''' Walks the collection by 1-based index until a name equals propname. Running past the end
    ''' raises an error that lands on errclear and returns Nothing. A zero-length value also returns
    ''' Nothing, so an empty string property reads the same as a missing one; any other value comes
    ''' back converted to String.
    ''' </summary>
    Private Function GetCustomProperty(ByVal propname As String) As String
        'return the value of the custom property named propname
        'or Nothing if it does not exist

        Dim oCustomProperty As Object
        Dim oProperties As Object
        Dim x As Integer
        Dim strPropertyName As String

        On Error GoTo errclear

        oProperties = mvarProject.CustomDocumentProperties
        x = 1
        ' strPropertyName starts as Nothing, so the first item is always read before any
        ' comparison.
        Do Until strPropertyName = propname
            oCustomProperty = oProperties.Item(x)
            strPropertyName = oCustomProperty.Name
            x = x + 1
        Loop

        Dim objProp As Object
        objProp = oCustomProperty.Value

        If Len(objProp) Then
            Return CType(objProp, String)
        End If

errclear:
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes any property with this name, then adds a new one, choosing a string or a number
    ''' property from the value's runtime type. When the name does not exist, the delete step's
    ''' error jumps straight to the add step. A value of any other type, Nothing included, ends up
    ''' deleted and not added again.
    ''' </summary>
    Private Function SetCustomProperty(ByVal propname As String, ByVal value As Object)
        'add or modify the custom property propname
        'setting its value to value

        Dim oProperty As Object
        Dim oProperties As Object

        On Error GoTo errclear
        oProperties = mvarProject.CustomDocumentProperties
        oProperty = oProperties(propname)
        oProperty.Delete()
        oProperty = Nothing

errclear:

        ' From here on errors go to the caller, so a failing Add is not swallowed.
        On Error GoTo 0
        'new property
        If VarType(value) = VariantType.String Then
            oProperty = oProperties.Add(propname, False, Office.MsoDocProperties.msoPropertyTypeString, value)
        ElseIf VarType(value) = VariantType.Integer Then
            oProperty = oProperties.Add(propname, False, Office.MsoDocProperties.msoPropertyTypeNumber, value)
        End If
    End Function

    ''' <summary>
    ''' GetCustomProperty already returns a String or Nothing, so this passes the value through and
    ''' turns anything else into Nothing.
    ''' </summary>
    Private Function GetCustomString(ByVal propname As String) As String
        'shortcut for getting the value of a string property

        Dim strVal As Object
        strVal = GetCustomProperty(propname)
        If VarType(strVal) = VariantType.String Then
            GetCustomString = strVal
        Else
            GetCustomString = Nothing
        End If
    End Function
    ''' <summary>
    ''' Converts the String from GetCustomProperty back into a number. A missing or empty property
    ''' comes back as Nothing, which CType turns into 0, so absent numeric settings read as 0.
    ''' </summary>
    Private Function GetCustomInteger(ByVal propname As String) As Long
        'shortcut for getting the value of an integer property
        Dim intVal As Object
        intVal = CType(GetCustomProperty(propname), Integer)
        ' After CType the boxed value is an Integer, so this test passes whenever the conversion
        ' succeeded.
        If VarType(intVal) = VariantType.Integer Then
            GetCustomInteger = intVal
        Else
            GetCustomInteger = 0
        End If
    End Function
    ''' <summary>
    ''' Adds one mapping unless that ClearQuest field, or that Project field, is already mapped for
    ''' the record type; either conflict returns False. On success it also updates the field-order
    ''' list: a non-default Project field is appended once, while the eleven default fields are only
    ''' counted, and the whole default block is appended when the count first reaches 11.
    ''' </summary>
    Public Function AddTaskFieldMapping(ByVal CQRecordType As String, ByVal cqfield As String, ByVal mspfield As Integer, ByVal master As Integer, ByVal dtype As Integer) As Boolean
        'adds the specified mapping for ClearQuest records of type CQRecordType
        'returns false if a conficting mapping exists

        Static defaultfieldcount As Integer
        Dim i As Integer
        Dim found As Boolean = False
        If ClearQuestTaskFieldIsMapped(CQRecordType, cqfield) Then
            Return False
        ElseIf ProjectTaskFieldIsMapped(CQRecordType, mspfield) Then
            Return False
        End If

        Dim fm As New FieldMapping(CQRecordType, mspfield, cqfield, master, dtype)
        ' This key format must match the one RemoveTaskFieldMapping and GetTaskFieldMapping use,
        ' e.g. "Defect.Headline".
        mvarTaskFieldMappings.Add(CQRecordType & "." & fm.CQField, fm)

        ' found matters only for non-default fields. It keeps a Project field that is mapped for
        ' several record types from appearing twice in the sequence.
        For i = 0 To mvarTaskFieldMappingSequence.Count - 1
            If mvarTaskFieldMappingSequence(i) = mspfield Then found = True
        Next


        ' These are the eleven fields that CreateDefaultTaskFieldMappings maps and that
        ' AddDefaultTaskFieldMappingSequence lists.
        If mspfield = MSProject.PjField.pjTaskName Or mspfield = MSProject.PjField.pjTaskWork Or mspfield = MSProject.PjField.pjTaskFinish Or mspfield = MSProject.PjField.pjTaskStart Or mspfield = MSProject.PjField.pjTaskDuration _
        Or mspfield = MSProject.PjField.pjTaskRemainingWork Or mspfield = MSProject.PjField.pjTaskRemainingDuration Or mspfield = MSProject.PjField.pjTaskActualDuration Or mspfield = MSProject.PjField.pjTaskActualWork Or mspfield = MSProject.PjField.pjTaskActualStart _
        Or mspfield = MSProject.PjField.pjTaskActualFinish Then
            ' A Static local in an instance method keeps one counter per ProjectProxy across
            ' calls. It counts default mappings over all record types: with two record types it
            ' passes 11 after the first type's defaults and goes on to 22, and the block is
            ' appended only when it is exactly 11.
            defaultfieldcount += 1
        ElseIf Not found Then
            mvarTaskFieldMappingSequence.Add(mspfield)
        End If

        If defaultfieldcount = 11 Then
            AddDefaultTaskFieldMappingSequence()
        End If

        Return True
    End Function
    ''' <summary>
    ''' By default, field is the ClearQuest field and one key is removed directly. With IsMSPField,
    ''' field is a Project field ID given as text, and every mapping of that record type to it is
    ''' removed. Neither path touches the field-order lists or the default-field counter in
    ''' AddTaskFieldMapping.
    ''' </summary>
    Public Function RemoveTaskFieldMapping(ByVal CQRecordType As String, ByVal field As String, Optional ByVal IsMSPField As Boolean = False)
        'removes the mapping for ClearQuest records of type CQRecordType from MSP fieldname

        If IsMSPField = False Then
            ' Hashtable.Remove does nothing when the key is absent.
            mvarTaskFieldMappings.Remove(CQRecordType & "." & field)
        Else
            'we are checking if a specific MSP field is mapped
            'all mappings are stored as cqfield=mspfield,master,type
            'so we will be forced to loop through all the mappings looking for the mspfield portion

            Dim de As IDictionaryEnumerator
            Dim mapkey As String
            Dim lngMSPfield As Integer
            Dim RemoveKeys As New ArrayList

            de = mvarTaskFieldMappings.GetEnumerator()
            ' Implicit String-to-Integer conversion; text that is not a number raises an error
            ' here.
            lngMSPfield = field
            Do While de.MoveNext()
                If de.Value.MSPField = lngMSPfield And de.Value.CQRecordType = CQRecordType Then
                    'the object is being enumarated here so we can't remove it within this loop
                    'store it in an arraylist for removal later.
                    RemoveKeys.Add(de.Key)
                End If
            Loop

            For Each mapkey In RemoveKeys
                mvarTaskFieldMappings.Remove(mapkey)
            Next
        End If
    End Function
    ''' <summary>
    ''' Scans the values instead of looking up the key. The result is the same as testing for the
    ''' key Type.Field, because AddTaskFieldMapping builds keys from those two values.
    ''' </summary>
    Public Function ClearQuestTaskFieldIsMapped(ByVal CQRecordType As String, ByVal cqfield As String) As Boolean
        Dim de As IDictionaryEnumerator
        de = mvarTaskFieldMappings.GetEnumerator()

        Do While de.MoveNext()
            If de.Value.CQField = cqfield And de.Value.CQRecordType = CQRecordType Then Return True
        Loop

        Return False
    End Function
    ''' <summary>
    ''' This is the Project-side uniqueness check that AddTaskFieldMapping uses: one Project field
    ''' per record type, although the same field may be mapped for several record types.
    ''' </summary>
    Public Function ProjectTaskFieldIsMapped(ByVal CQRecordType As String, ByVal mspfield As Integer) As Boolean
        Dim de As IDictionaryEnumerator
        de = mvarTaskFieldMappings.GetEnumerator()

        Do While de.MoveNext()
            If de.Value.MSPField = mspfield And de.Value.CQRecordType = CQRecordType Then Return True
        Loop
        Return False
    End Function
    ''' <summary>
    ''' Returns a Hashtable from ClearQuest ID to Project task for every task whose TaskProxy
    ''' reports both an EntityDef and an EntityID. With OnlyFindSelected, a selection of several
    ''' tasks, or of one task with at least two fields, limits the scan; otherwise the whole project
    ''' is scanned. Under On Error Resume Next, a later task with an ID already seen makes Add fail
    ''' and is skipped, so the first such task in order wins.
    ''' </summary>
    Public Function FindLinkedTasks(Optional ByVal OnlyFindSelected As Boolean = False) As Hashtable
        'return a collection of tasks that are linked to ClearQuest records
        'in the form CQID->MSPTask
        On Error Resume Next
        Dim Rez As New Hashtable
        Dim task As MSProject.Task
        Dim tasks As MSProject.Tasks

        If OnlyFindSelected Then
            tasks = mvarProject.Application.ActiveSelection.Tasks
            If Not tasks Is Nothing Then
                ' A single selected cell counts as no selection, so clicking one task still scans
                ' the whole project.
                If tasks.Count = 0 Or (tasks.Count = 1 And mvarProject.Application.ActiveSelection.FieldIDList.Count < 2) Then
                    'none or only one selected
                    tasks = mvarProject.Tasks
                End If
            Else
                'none selected
                tasks = mvarProject.Tasks
            End If
        Else
            tasks = mvarProject.Tasks
        End If

        Dim t As TaskProxy
        For Each task In tasks
            ' The Tasks collection yields Nothing for blank rows.
            If task Is Nothing Then Continue For

            t = New TaskProxy(task, Me)
            If Not t.CQEntityDef = "" And Not t.CQEntityID = "" Then
                Rez.Add(t.CQEntityID, task)
            End If
        Next
        Return Rez
    End Function
    ''' <summary>
    ''' Collects named, non-milestone tasks that have an EntityDef but no EntityID yet, taken from
    ''' the selection or from the whole project by the same rule as FindLinkedTasks. A single
    ''' scratch TaskProxy does the testing, each match gets its own TaskProxy, and Init() is called
    ''' on all of them once the scan is done.
    ''' </summary>
    Public Function FindTasksToExport() As Collection
        Dim task As MSProject.Task
        Dim tasks As MSProject.Tasks
        Dim Rez As Collection
        Dim t As TaskProxy
        Dim x As Integer

        'First see if the user has exactly one task selected
        tasks = mvarProject.Application.ActiveSelection.Tasks

        Rez = New Collection
        t = New TaskProxy()

        ' From here on, every error, including a failed Add or Init, goes to the caller.
        On Error GoTo 0
        If Not tasks Is Nothing Then
            If tasks.Count = 0 Or (tasks.Count = 1 And mvarProject.Application.ActiveSelection.FieldIDList.Count < 2) Then
                'none or only one selected
                tasks = mvarProject.Tasks
            End If
        Else
            'none selected
            tasks = mvarProject.Tasks
        End If

        t.Init(Me, "")
        For Each task In tasks
            If Not task Is Nothing Then
                If Not task.Milestone And Not task.Name = "" Then
                    t.Task = task
                    ' The scratch object t is reused for every task by reassigning its Task. Only
                    ' a match gets a fresh TaskProxy, so the entries in Rez do not share the
                    ' scratch object.
                    If Not t.CQEntityDef = "" And t.CQEntityID = "" Then
                        Rez.Add(New TaskProxy(task, Me))
                    End If
                End If
            End If
        Next

        'Init each relationship to start listening for events
        For x = 1 To Rez.Count
            ' Collection indexes start at 1, and Init() is called late-bound on each entry.
            Rez.Item(x).Init()
        Next
        Return Rez

    End Function

    ''' <summary>
    ''' Returns the first resource whose name equals cquser, or Nothing when there is none.
    ''' </summary>
    Public Function GetMatchingMSPResource(ByVal cquser As String) As MSProject.Resource
        'find a resource in the project with the name cquser and return it
        For Each r As MSProject.Resource In mvarProject.Resources
            If Not r Is Nothing Then
                If r.Name = cquser Then Return r
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Needs a session. It queries login_name and is_active for every user record and scans until
    ''' it finds a row whose is_active is not "0" and whose login_name equals the resource name.
    ''' Returns False when there is no session, no resource, or no matching active user.
    ''' </summary>
    Public Function MSPResourceIsValidCQUser(ByVal resource As MSProject.Resource) As Boolean
        'Return true if the MSProject resource represents an active ClearQuest user

        If mvarSession Is Nothing Or resource Is Nothing Then
            Return False
        End If

        Dim query, rs As Object
        Dim rc As Integer
        'find the appropriate entry for the user
        query = mvarSession.BuildQuery("users")
        query.BuildField("login_name")
        query.BuildField("is_active")
        rs = mvarSession.BuildResultSet(query)
        ' Column indexes follow BuildField order starting at 1: column 1 is login_name and column
        ' 2 is is_active. The loop keeps going while MoveNext returns 1.
        rc = rs.Execute()
        rc = rs.MoveNext()

        Do While rc = 1
            If Not rs.GetColumnValue(2) = "0" Then
                If (rs.GetColumnValue(1) = resource.Name) Then
                    Return True
                End If
            End If
            rc = rs.MoveNext()
        Loop

        Return False
    End Function
    ''' <summary>
    ''' Uses the same query and row loop as MSPResourceIsValidCQUser, collecting each active
    ''' login_name. With no session it returns Nothing rather than an empty Collection.
    ''' </summary>
    Public Function GetValidCQUsers() As Collection
        'return a Collection containing the login_name of every active user record in ClearQuest

        Dim Rez As New Collection
        Dim rc As Integer
        If mvarSession Is Nothing Then Return Nothing   'shouldn't be

        Dim query, rs As Object

        query = mvarSession.BuildQuery("users")
        query.BuildField("login_name")
        query.BuildField("is_active")
        rs = mvarSession.BuildResultSet(query)
        rc = rs.Execute()

        rc = rs.MoveNext()

        Do While rc = 1
            If Not rs.GetColumnValue(2) = "0" Then
                Rez.Add(rs.GetColumnValue(1))
            End If
            rc = rs.MoveNext()
        Loop

        Return Rez

    End Function
    ''' <summary>
    ''' Creates at most one resource per name. When a resource with that name already exists, it
    ''' returns Nothing rather than the existing resource.
    ''' </summary>
    Public Function CreateMSPResourceForCQUser(ByVal CQUser As String) As MSProject.Resource
        'create a resource in mvarProject with the name of the specified CQ user

        If Not MSPResourceExists(CQUser) Then
            Return mvarProject.Resources.Add(CQUser)
        Else
            Return Nothing
        End If
    End Function
    Public Function MSPResourceExists(ByVal name As String) As Boolean
        'see if the user is valid in MS Project
        For Each resource As MSProject.Resource In mvarProject.Resources
            If Not resource Is Nothing Then
                If resource.Name = name Then Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Saves only a modified project, and only after the user confirms the prompt; title and
    ''' message are resource keys looked up through I18N. A revision number of 0 selects SaveAs with
    ''' no name, so Project asks for one; otherwise the file is saved under its current path and
    ''' name. Any error other than the cancel code is shown in a message box.
    ''' </summary>
    Public Function Save(ByVal title As String, ByVal message As String)
        'prompt the user for the current file name
        'and save the MSProject file if the file is dirty

        Dim strFileName As String
        Dim rev As Integer

        If Not mvarProject.Saved Then
            title = I18N.ResString(title)
            message = I18N.ResString(message)

            If MsgBox(message, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, title) = MsgBoxResult.Ok Then
                On Error GoTo errsave
                'If the new file does not have a name, the property returns an empty string,
                'so just calling save saves with the name shown in the title bar, which is Project1.
                'We want to save "New File" in this case:
                strFileName = mvarProject.Path & "\" & mvarProject.Name
                rev = mvarProject.RevisionNumber
                If rev = 0 Then ' project has no name or path
                    mvarProject.SaveAs()
                Else
                    mvarProject.SaveAs(strFileName)
                End If
            End If
        End If

        ' Normal exit comes before errsave, so the handler runs only after an error.
        Return Nothing

errsave:
        If Not Err.Number = -2147467259 Then    'cancel was pressed
            MsgBox(I18N.ResStringFormatted("errGeneral", Err.Number, Err.Description), MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
        End If
    End Function
    ''' <summary>
    ''' Lists the fields of the record type that are not yet mapped for it and whose type is string,
    ''' integer or date-time, keyed by field name. A field with a choice list is reported as
    ''' DTYPE_SPECIAL instead of its own type. One sample entity is fetched, at the first candidate
    ''' field, and reverted at the end so nothing is saved. Any error shows its description, and the
    ''' function then returns Nothing.
    ''' </summary>
    Public Function FindMappableCQTaskFields(ByVal EntityDefName As String) As Hashtable
        Dim sess As ClearQuestOleServer.Session
        Dim OAdEntityDef As ClearQuestOleServer.OAdEntityDef
        Dim Rez As New Hashtable
        Dim fdtype As Long
        Dim fieldname As String
        Dim entity As ClearQuestOleServer.OAdEntity
        Dim firstmapped As Boolean

        sess = Session()

        On Error GoTo Report
        OAdEntityDef = CType(sess.GetEntityDef(EntityDefName), ClearQuestOleServer.OAdEntityDef)
        firstmapped = True
        For Each fieldname In OAdEntityDef.GetFieldDefNames()
            If Not ClearQuestTaskFieldIsMapped(EntityDefName, fieldname) Then
                fdtype = OAdEntityDef.GetFieldDefType(fieldname)
                If fdtype = DTYPE_STRING Or fdtype = DTYPE_INT Or fdtype = DTYPE_DATE_TIME Then
                    ' Fetching the entity is delayed until a field actually needs its choice list,
                    ' so a record type with no candidate fields never builds one.
                    If firstmapped = True Then
                        'We have to get an entity because the Session.GetFieldChoiceList()
                        'method doesn't seem to work
                        firstmapped = False
                        entity = GetEntityForValidFieldValues(EntityDefName)
                    End If
                    If entity.GetFieldChoiceList(fieldname) Is Nothing Then
                        Rez.Add(fieldname, fdtype)
                    Else
                        Rez.Add(fieldname, DTYPE_SPECIAL)
                    End If
                End If
            End If
        Next
        ' Revert discards the new or edited entity returned by GetEntityForValidFieldValues.
        If Not entity Is Nothing Then entity.Revert()

        Return Rez
Report:
        MsgBox(Err.Description)
    End Function
    ''' <summary>
    ''' Finds reference fields, or multi-reference fields when MultiRefs is set, that exist on every
    ''' selected record type and point at one of those record types. Field names are counted across
    ''' all record types and kept only when the count equals rectypecount. When the record types
    ''' cannot be queried or none are selected, it shows a message and returns Nothing.
    ''' </summary>
    Public Function FindMappableCQReferenceFields(Optional ByVal MultiRefs As Boolean = False) As Hashtable
        Dim sess As ClearQuestOleServer.Session
        Dim OAdEntityDef As ClearQuestOleServer.OAdEntityDef
        Dim entitydef As Object
        Dim fieldname As String
        Dim fdtype As Long
        Dim valid As Boolean
        Dim entitydefnames As Object
        Dim rectypecount As Integer
        Dim foundrecs As New Hashtable
        Dim Rez As New Hashtable
        Dim reftype As Integer

        sess = Session()

        'use recordtypes stored as MSPInt settings
        entitydefnames = ClearQuestInterface.GetValidEntityDefNames(sess, rectypecount, valid)

        If Not valid Then
            'unable to query
            MsgBox(I18N.ResStringFormatted("errUnableToQuery"), MsgBoxStyle.Critical, I18N.ResString("strAppName"))
        ElseIf rectypecount < 1 Then
            'no record types have been selected for synchronization. The user must either select record types
            'in the Link Project dialog or use the Configure ClearQuest menu option to select record types
            MsgBox(I18N.ResString("errNoValidRecordTypes"), MsgBoxStyle.Critical, I18N.ResString("strAppName"))
        Else

            'At least one record type exists that is a candidate to be linked
            'identify the reference or multiref fields that are present in all tasks
            For Each entitydef In entitydefnames
                OAdEntityDef = CType(sess.GetEntityDef(entitydef), ClearQuestOleServer.OAdEntityDef)
                For Each fieldname In OAdEntityDef.GetFieldDefNames()
                    'add all fieldnames to a list and keep track of how many recordtypes have this field
                    If foundrecs.ContainsKey(fieldname) Then
                        foundrecs(fieldname) += 1
                    Else
                        foundrecs(fieldname) = 1
                    End If
                Next
            Next

            'if the field exists in every rectype we will add it to the rez list if the field is in the
            'scope of entitys for which we are hinting
            If MultiRefs Then
                ' Type code that GetFieldDefType must return below, picked by MultiRefs.
                reftype = 6
            Else
                reftype = 5
            End If
            For Each fieldname In foundrecs.Keys
                ' Example: with record types Defect and Task, a field on both reaches 2 =
                ' rectypecount and is kept; a field only on Defect stays at 1 and is dropped.
                If foundrecs(fieldname) = rectypecount Then
                    ' OAdEntityDef still holds the last record type from the counting loop. Since
                    ' the field exists on every type, its type and referenced record type are read
                    ' from that one.
                    fdtype = OAdEntityDef.GetFieldDefType(fieldname)
                    If fdtype = reftype Then
                        'the field is a reference or multiref

                        'verify that the referenced type is in the scope of entities which we are syncing
                        Dim ReferencedEntity As ClearQuestOleServer.OAdEntityDef = CType(OAdEntityDef.GetFieldReferenceEntityDef(fieldname), ClearQuestOleServer.OAdEntityDef)
                        For Each entitydef In entitydefnames
                            If ReferencedEntity.GetName() = entitydef Then
                                Rez.Add(fieldname, fdtype)
                                ' Leaves the inner search at the first matching record type, so
                                ' each field is added only once.
                                GoTo nextmapromatch
                            End If
                        Next
                    End If
                End If
nextmapromatch:
            Next
            Return Rez
        End If
    End Function
    ''' <summary>
    ''' CQField must be the full key, record type and field joined by a dot (e.g.
    ''' "Defect.Headline"). A bare field name matches no key and returns Nothing.
    ''' </summary>
    Public Function GetTaskFieldMapping(ByVal CQField As String) As FieldMapping
        'returns the field mapping for the CQField passed in
        For Each key As String In mvarTaskFieldMappings.Keys
            If key = CQField Then Return CType(mvarTaskFieldMappings.Item(key), FieldMapping)
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' A Project field is offered only when it is unmapped for this record type and is not one of
    ''' the five custom fields that hold link data.
    ''' </summary>
    Public Function MSPTaskFieldIsMappable(ByVal CQRecordType As String, ByVal MSPField As Integer) As Boolean
        If Not ProjectTaskFieldIsMapped(CQRecordType, MSPField) Then
            'disallow the fields that hold the ClearQuest link data
            If MSPField = mvarTaskCQDataField Or MSPField = mvarTaskCQEntityDefField Or MSPField = mvarTaskCQEntityIDField Or MSPField = mvarTaskCQDataField2 Or MSPField = mvarTaskCQDataField3 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds the candidate list from a fixed set of Project task field IDs, each paired with a
    ''' category number that is passed through to the caller. All Text fields share one value, all
    ''' Number fields another, the date fields (Start, Finish, DateN and similar) another, the
    ''' percentage and units fields another, and most remaining fields get 1. Every ID must first
    ''' pass MSPTaskFieldIsMappable, so mapped fields and link-data fields drop out.
    ''' </summary>
    Public Function FindMappableMSPTaskFields(ByVal CQRecordType As String) As Hashtable
        'find fields that have not been linked to a ClearQuest field and
        'are valid candidates
        Dim Rez As New Hashtable

        If MSPTaskFieldIsMappable(CQRecordType, 188743731) Then Rez.Add(188743731, 20) 'strpjTaskText1
        If MSPTaskFieldIsMappable(CQRecordType, 188743734) Then Rez.Add(188743734, 20) 'strpjTaskText2
        If MSPTaskFieldIsMappable(CQRecordType, 188743737) Then Rez.Add(188743737, 20) 'strpjTaskText3
        If MSPTaskFieldIsMappable(CQRecordType, 188743740) Then Rez.Add(188743740, 20) 'strpjTaskText4
        If MSPTaskFieldIsMappable(CQRecordType, 188743743) Then Rez.Add(188743743, 20) 'strpjTaskText5
        If MSPTaskFieldIsMappable(CQRecordType, 188743746) Then Rez.Add(188743746, 20) 'strpjTaskText6
        If MSPTaskFieldIsMappable(CQRecordType, 188743747) Then Rez.Add(188743747, 20) 'strpjTaskText7
        If MSPTaskFieldIsMappable(CQRecordType, 188743748) Then Rez.Add(188743748, 20) 'strpjTaskText8
        If MSPTaskFieldIsMappable(CQRecordType, 188743749) Then Rez.Add(188743749, 20) 'strpjTaskText9
        If MSPTaskFieldIsMappable(CQRecordType, 188743750) Then Rez.Add(188743750, 20) 'strpjTaskText10
        If MSPTaskFieldIsMappable(CQRecordType, 188743997) Then Rez.Add(188743997, 20) 'strpjTaskText11
        If MSPTaskFieldIsMappable(CQRecordType, 188743998) Then Rez.Add(188743998, 20) 'strpjTaskText12
        If MSPTaskFieldIsMappable(CQRecordType, 188743999) Then Rez.Add(188743999, 20) 'strpjTaskText13
        If MSPTaskFieldIsMappable(CQRecordType, 188744000) Then Rez.Add(188744000, 20) 'strpjTaskText14
        If MSPTaskFieldIsMappable(CQRecordType, 188744001) Then Rez.Add(188744001, 20) 'strpjTaskText15
        If MSPTaskFieldIsMappable(CQRecordType, 188744002) Then Rez.Add(188744002, 20) 'strpjTaskText16
        If MSPTaskFieldIsMappable(CQRecordType, 188744003) Then Rez.Add(188744003, 20) 'strpjTaskText17
        If MSPTaskFieldIsMappable(CQRecordType, 188744004) Then Rez.Add(188744004, 20) 'strpjTaskText18
        If MSPTaskFieldIsMappable(CQRecordType, 188744005) Then Rez.Add(188744005, 20) 'strpjTaskText19
        If MSPTaskFieldIsMappable(CQRecordType, 188744006) Then Rez.Add(188744006, 20) 'strpjTaskText20
        If MSPTaskFieldIsMappable(CQRecordType, 188744007) Then Rez.Add(188744007, 20) 'strpjTaskText21
        If MSPTaskFieldIsMappable(CQRecordType, 188744008) Then Rez.Add(188744008, 20) 'strpjTaskText22
        If MSPTaskFieldIsMappable(CQRecordType, 188744009) Then Rez.Add(188744009, 20) 'strpjTaskText23
        If MSPTaskFieldIsMappable(CQRecordType, 188744010) Then Rez.Add(188744010, 20) 'strpjTaskText24
        If MSPTaskFieldIsMappable(CQRecordType, 188744011) Then Rez.Add(188744011, 20) 'strpjTaskText25
        If MSPTaskFieldIsMappable(CQRecordType, 188744012) Then Rez.Add(188744012, 20) 'strpjTaskText26
        If MSPTaskFieldIsMappable(CQRecordType, 188744013) Then Rez.Add(188744013, 20) 'strpjTaskText27
        If MSPTaskFieldIsMappable(CQRecordType, 188744014) Then Rez.Add(188744014, 20) 'strpjTaskText28
        If MSPTaskFieldIsMappable(CQRecordType, 188744015) Then Rez.Add(188744015, 20) 'strpjTaskText29
        If MSPTaskFieldIsMappable(CQRecordType, 188744016) Then Rez.Add(188744016, 20) 'strpjTaskText30

        If MSPTaskFieldIsMappable(CQRecordType, 188743687) Then Rez.Add(188743687, 1) 'strpjTaskActualCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743849) Then Rez.Add(188743849, 1) 'strpjTaskActualOvertimeCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743844) Then Rez.Add(188743844, 1) 'strpjTaskActualOvertimeWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743800) Then Rez.Add(188743800, 1) 'strpjTaskACWP
        If MSPTaskFieldIsMappable(CQRecordType, 188744046) Then Rez.Add(188744046, 1) 'strpjTaskAssignmentDelay
        If MSPTaskFieldIsMappable(CQRecordType, 188743686) Then Rez.Add(188743686, 1) 'strpjTaskBaselineCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743707) Then Rez.Add(188743707, 1) 'strpjTaskBaselineDuration
        If MSPTaskFieldIsMappable(CQRecordType, 188743724) Then Rez.Add(188743724, 4) 'strpjTaskBaselineFinish
        If MSPTaskFieldIsMappable(CQRecordType, 188743723) Then Rez.Add(188743723, 4) 'strpjTaskBaselineStart
        If MSPTaskFieldIsMappable(CQRecordType, 188743681) Then Rez.Add(188743681, 1) 'strpjTaskBaselineWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743691) Then Rez.Add(188743691, 1) 'strpjTaskBCWP
        If MSPTaskFieldIsMappable(CQRecordType, 188743692) Then Rez.Add(188743692, 1) 'strpjTaskBCWS
        If MSPTaskFieldIsMappable(CQRecordType, 188743698) Then Rez.Add(188743698, 4) 'strpjTaskConstraintDate
        If MSPTaskFieldIsMappable(CQRecordType, 188743792) Then Rez.Add(188743792, 1) 'strpjTaskContact
        If MSPTaskFieldIsMappable(CQRecordType, 188743685) Then Rez.Add(188743685, 1) 'strpjTaskCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743786) Then Rez.Add(188743786, 1) 'strpjTaskCost1
        If MSPTaskFieldIsMappable(CQRecordType, 188743787) Then Rez.Add(188743787, 1) 'strpjTaskCost2
        If MSPTaskFieldIsMappable(CQRecordType, 188743788) Then Rez.Add(188743788, 1) 'strpjTaskCost3
        If MSPTaskFieldIsMappable(CQRecordType, 188743938) Then Rez.Add(188743938, 1) 'strpjTaskCost4
        If MSPTaskFieldIsMappable(CQRecordType, 188743939) Then Rez.Add(188743939, 1) 'strpjTaskCost5
        If MSPTaskFieldIsMappable(CQRecordType, 188743940) Then Rez.Add(188743940, 1) 'strpjTaskCost6
        If MSPTaskFieldIsMappable(CQRecordType, 188743941) Then Rez.Add(188743941, 1) 'strpjTaskCost7
        If MSPTaskFieldIsMappable(CQRecordType, 188743942) Then Rez.Add(188743942, 1) 'strpjTaskCost8
        If MSPTaskFieldIsMappable(CQRecordType, 188743943) Then Rez.Add(188743943, 1) 'strpjTaskCost9
        If MSPTaskFieldIsMappable(CQRecordType, 188743944) Then Rez.Add(188743944, 1) 'strpjTaskCost10
        If MSPTaskFieldIsMappable(CQRecordType, 188743773) Then Rez.Add(188743773, 4) 'strpjTaskCreated
        If MSPTaskFieldIsMappable(CQRecordType, 188743763) Then Rez.Add(188743763, 1) 'strpjTaskCV
        If MSPTaskFieldIsMappable(CQRecordType, 188743945) Then Rez.Add(188743945, 4) 'strpjTaskDate1
        If MSPTaskFieldIsMappable(CQRecordType, 188743946) Then Rez.Add(188743946, 4) 'strpjTaskDate2
        If MSPTaskFieldIsMappable(CQRecordType, 188743947) Then Rez.Add(188743947, 4) 'strpjTaskDate3
        If MSPTaskFieldIsMappable(CQRecordType, 188743948) Then Rez.Add(188743948, 4) 'strpjTaskDate4
        If MSPTaskFieldIsMappable(CQRecordType, 188743949) Then Rez.Add(188743949, 4) 'strpjTaskDate5
        If MSPTaskFieldIsMappable(CQRecordType, 188743950) Then Rez.Add(188743950, 4) 'strpjTaskDate6
        If MSPTaskFieldIsMappable(CQRecordType, 188743951) Then Rez.Add(188743951, 4) 'strpjTaskDate7
        If MSPTaskFieldIsMappable(CQRecordType, 188743952) Then Rez.Add(188743952, 4) 'strpjTaskDate8
        If MSPTaskFieldIsMappable(CQRecordType, 188743953) Then Rez.Add(188743953, 4) 'strpjTaskDate9
        If MSPTaskFieldIsMappable(CQRecordType, 188743954) Then Rez.Add(188743954, 4) 'strpjTaskDate10
        If MSPTaskFieldIsMappable(CQRecordType, 188744117) Then Rez.Add(188744117, 4) 'strpjTaskDeadline
        If MSPTaskFieldIsMappable(CQRecordType, 188743783) Then Rez.Add(188743783, 1) 'strpjTaskDuration1
        If MSPTaskFieldIsMappable(CQRecordType, 188743784) Then Rez.Add(188743784, 1) 'strpjTaskDuration2
        If MSPTaskFieldIsMappable(CQRecordType, 188743785) Then Rez.Add(188743785, 1) 'strpjTaskDuration3
        If MSPTaskFieldIsMappable(CQRecordType, 188743955) Then Rez.Add(188743955, 1) 'strpjTaskDuration4
        If MSPTaskFieldIsMappable(CQRecordType, 188743956) Then Rez.Add(188743956, 1) 'strpjTaskDuration5
        If MSPTaskFieldIsMappable(CQRecordType, 188743957) Then Rez.Add(188743957, 1) 'strpjTaskDuration6
        If MSPTaskFieldIsMappable(CQRecordType, 188743958) Then Rez.Add(188743958, 1) 'strpjTaskDuration7
        If MSPTaskFieldIsMappable(CQRecordType, 188743959) Then Rez.Add(188743959, 1) 'strpjTaskDuration8
        If MSPTaskFieldIsMappable(CQRecordType, 188743960) Then Rez.Add(188743960, 1) 'strpjTaskDuration9
        If MSPTaskFieldIsMappable(CQRecordType, 188743961) Then Rez.Add(188743961, 1) 'strpjTaskDuration10
        If MSPTaskFieldIsMappable(CQRecordType, 188743710) Then Rez.Add(188743710, 1) 'strpjTaskDurationVariance
        If MSPTaskFieldIsMappable(CQRecordType, 188743718) Then Rez.Add(188743718, 4) 'strpjTaskEarlyFinish
        If MSPTaskFieldIsMappable(CQRecordType, 188743717) Then Rez.Add(188743717, 4) 'strpjTaskEarlyStart
        If MSPTaskFieldIsMappable(CQRecordType, 188743733) Then Rez.Add(188743733, 4) 'strpjTaskFinish1
        If MSPTaskFieldIsMappable(CQRecordType, 188743736) Then Rez.Add(188743736, 4) 'strpjTaskFinish2
        If MSPTaskFieldIsMappable(CQRecordType, 188743739) Then Rez.Add(188743739, 4) 'strpjTaskFinish3
        If MSPTaskFieldIsMappable(CQRecordType, 188743742) Then Rez.Add(188743742, 4) 'strpjTaskFinish4
        If MSPTaskFieldIsMappable(CQRecordType, 188743745) Then Rez.Add(188743745, 4) 'strpjTaskFinish5
        If MSPTaskFieldIsMappable(CQRecordType, 188743963) Then Rez.Add(188743963, 4) 'strpjTaskFinish6
        If MSPTaskFieldIsMappable(CQRecordType, 188743965) Then Rez.Add(188743965, 4) 'strpjTaskFinish7
        If MSPTaskFieldIsMappable(CQRecordType, 188743967) Then Rez.Add(188743967, 4) 'strpjTaskFinish8
        If MSPTaskFieldIsMappable(CQRecordType, 188743969) Then Rez.Add(188743969, 4) 'strpjTaskFinish9
        If MSPTaskFieldIsMappable(CQRecordType, 188743971) Then Rez.Add(188743971, 4) 'strpjTaskFinish10
        If MSPTaskFieldIsMappable(CQRecordType, 188743726) Then Rez.Add(188743726, 1) 'strpjTaskFinishVariance
        If MSPTaskFieldIsMappable(CQRecordType, 188743688) Then Rez.Add(188743688, 1) 'strpjTaskFixedCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743701) Then Rez.Add(188743701, 1) 'strpjTaskFreeSlack
        If MSPTaskFieldIsMappable(CQRecordType, 188743897) Then Rez.Add(188743897, 1) 'strpjTaskHyperlink
        If MSPTaskFieldIsMappable(CQRecordType, 188743898) Then Rez.Add(188743898, 1) 'strpjTaskHyperlinkAddress
        If MSPTaskFieldIsMappable(CQRecordType, 188743900) Then Rez.Add(188743900, 1) 'strpjTaskHyperlinkHref
        If MSPTaskFieldIsMappable(CQRecordType, 188743899) Then Rez.Add(188743899, 1) 'strpjTaskHyperlinkSubAddress
        If MSPTaskFieldIsMappable(CQRecordType, 188743719) Then Rez.Add(188743719, 4) 'strpjTaskLateStart
        If MSPTaskFieldIsMappable(CQRecordType, 188743720) Then Rez.Add(188743720, 4) 'strpjTaskLateFinish
        If MSPTaskFieldIsMappable(CQRecordType, 188743700) Then Rez.Add(188743700, 1) 'strpjTaskLevelDelay
        If MSPTaskFieldIsMappable(CQRecordType, 188743767) Then Rez.Add(188743767, 3) 'strpjTaskNumber1
        If MSPTaskFieldIsMappable(CQRecordType, 188743768) Then Rez.Add(188743768, 3) 'strpjTaskNumber2
        If MSPTaskFieldIsMappable(CQRecordType, 188743769) Then Rez.Add(188743769, 3) 'strpjTaskNumber3
        If MSPTaskFieldIsMappable(CQRecordType, 188743770) Then Rez.Add(188743770, 3) 'strpjTaskNumber4
        If MSPTaskFieldIsMappable(CQRecordType, 188743771) Then Rez.Add(188743771, 3) 'strpjTaskNumber5
        If MSPTaskFieldIsMappable(CQRecordType, 188743982) Then Rez.Add(188743982, 3) 'strpjTaskNumber6
        If MSPTaskFieldIsMappable(CQRecordType, 188743983) Then Rez.Add(188743983, 3) 'strpjTaskNumber7
        If MSPTaskFieldIsMappable(CQRecordType, 188743984) Then Rez.Add(188743984, 3) 'strpjTaskNumber8
        If MSPTaskFieldIsMappable(CQRecordType, 188743985) Then Rez.Add(188743985, 3) 'strpjTaskNumber9
        If MSPTaskFieldIsMappable(CQRecordType, 188743986) Then Rez.Add(188743986, 3) 'strpjTaskNumber10
        If MSPTaskFieldIsMappable(CQRecordType, 188743987) Then Rez.Add(188743987, 3) 'strpjTaskNumber11
        If MSPTaskFieldIsMappable(CQRecordType, 188743988) Then Rez.Add(188743988, 3) 'strpjTaskNumber12
        If MSPTaskFieldIsMappable(CQRecordType, 188743989) Then Rez.Add(188743989, 3) 'strpjTaskNumber13
        If MSPTaskFieldIsMappable(CQRecordType, 188743990) Then Rez.Add(188743990, 3) 'strpjTaskNumber14
        If MSPTaskFieldIsMappable(CQRecordType, 188743991) Then Rez.Add(188743991, 3) 'strpjTaskNumber15
        If MSPTaskFieldIsMappable(CQRecordType, 188743992) Then Rez.Add(188743992, 3) 'strpjTaskNumber16
        If MSPTaskFieldIsMappable(CQRecordType, 188743993) Then Rez.Add(188743993, 3) 'strpjTaskNumber17
        If MSPTaskFieldIsMappable(CQRecordType, 188743994) Then Rez.Add(188743994, 3) 'strpjTaskNumber18
        If MSPTaskFieldIsMappable(CQRecordType, 188743995) Then Rez.Add(188743995, 3) 'strpjTaskNumber19
        If MSPTaskFieldIsMappable(CQRecordType, 188743996) Then Rez.Add(188743996, 3) 'strpjTaskNumber20
        If MSPTaskFieldIsMappable(CQRecordType, 188743777) Then Rez.Add(188743777, 3) 'strpjTaskObjects
        If MSPTaskFieldIsMappable(CQRecordType, 188743848) Then Rez.Add(188743848, 1) 'strpjTaskOvertimeCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743843) Then Rez.Add(188743843, 1) 'strpjTaskOvertimeWork
        If MSPTaskFieldIsMappable(CQRecordType, 188744050) Then Rez.Add(188744050, 4) 'strpjTaskPreleveledFinish
        If MSPTaskFieldIsMappable(CQRecordType, 188744049) Then Rez.Add(188744049, 4) 'strpjTaskPreleveledStart
        If MSPTaskFieldIsMappable(CQRecordType, 188743764) Then Rez.Add(188743764, 1) 'strpjTaskProject
        If MSPTaskFieldIsMappable(CQRecordType, 188743846) Then Rez.Add(188743846, 1) 'strpjTaskRegularWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743690) Then Rez.Add(188743690, 1) 'strpjTaskRemainingCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743850) Then Rez.Add(188743850, 1) 'strpjTaskRemainingOvertimeCost
        If MSPTaskFieldIsMappable(CQRecordType, 188743845) Then Rez.Add(188743845, 1) 'strpjTaskRemainingOvertimeWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743779) Then Rez.Add(188743779, 4) 'strpjTaskResume
        If MSPTaskFieldIsMappable(CQRecordType, 188743732) Then Rez.Add(188743732, 4) 'strpjTaskStart1
        If MSPTaskFieldIsMappable(CQRecordType, 188743735) Then Rez.Add(188743735, 4) 'strpjTaskStart2
        If MSPTaskFieldIsMappable(CQRecordType, 188743738) Then Rez.Add(188743738, 4) 'strpjTaskStart3
        If MSPTaskFieldIsMappable(CQRecordType, 188743741) Then Rez.Add(188743741, 4) 'strpjTaskStart4
        If MSPTaskFieldIsMappable(CQRecordType, 188743744) Then Rez.Add(188743744, 4) 'strpjTaskStart5
        If MSPTaskFieldIsMappable(CQRecordType, 188743962) Then Rez.Add(188743962, 4) 'strpjTaskStart6
        If MSPTaskFieldIsMappable(CQRecordType, 188743964) Then Rez.Add(188743964, 4) 'strpjTaskStart7
        If MSPTaskFieldIsMappable(CQRecordType, 188743966) Then Rez.Add(188743966, 4) 'strpjTaskStart8
        If MSPTaskFieldIsMappable(CQRecordType, 188743968) Then Rez.Add(188743968, 4) 'strpjTaskStart9
        If MSPTaskFieldIsMappable(CQRecordType, 188743970) Then Rez.Add(188743970, 4) 'strpjTaskStart10
        If MSPTaskFieldIsMappable(CQRecordType, 188743725) Then Rez.Add(188743725, 1) 'strpjTaskStartVariance
        If MSPTaskFieldIsMappable(CQRecordType, 188743780) Then Rez.Add(188743780, 4) 'strpjTaskStop
        If MSPTaskFieldIsMappable(CQRecordType, 188743706) Then Rez.Add(188743706, 1) 'strpjTaskSubproject
        If MSPTaskFieldIsMappable(CQRecordType, 188743693) Then Rez.Add(188743693, 1) 'strpjTaskSV
        If MSPTaskFieldIsMappable(CQRecordType, 188743702) Then Rez.Add(188743702, 1) 'strpjTaskTotalSlack
        If MSPTaskFieldIsMappable(CQRecordType, 188744121) Then Rez.Add(188744121, 1) 'strpjTaskVAC
        If MSPTaskFieldIsMappable(CQRecordType, 188743683) Then Rez.Add(188743683, 1) 'strpjTaskWorkVariance
        ' Percent complete, percent work complete and assignment units form a group of their own.
        If MSPTaskFieldIsMappable(CQRecordType, 188743712) Then Rez.Add(188743712, 5) 'strpjTaskPercentComplete
        If MSPTaskFieldIsMappable(CQRecordType, 188743713) Then Rez.Add(188743713, 5) 'strpjTaskPercentWorkComplete
        If MSPTaskFieldIsMappable(CQRecordType, 188744047) Then Rez.Add(188744047, 5) 'strpjTaskAssignmentUnits
        ' The default-mapped fields come last. For a record type that already has the defaults
        ' they are mapped, so they are left out.
        If MSPTaskFieldIsMappable(CQRecordType, 188743680) Then Rez.Add(188743680, 1) 'strpjTaskWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743684) Then Rez.Add(188743684, 1) 'strpjTaskRemainingWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743715) Then Rez.Add(188743715, 4) 'strpjTaskStart
        If MSPTaskFieldIsMappable(CQRecordType, 188743716) Then Rez.Add(188743716, 4) 'strpjTaskFinish
        If MSPTaskFieldIsMappable(CQRecordType, 188743709) Then Rez.Add(188743709, 1) 'strpjTaskDuration
        If MSPTaskFieldIsMappable(CQRecordType, 188743711) Then Rez.Add(188743711, 1) 'strpjTaskRemainingDuration
        If MSPTaskFieldIsMappable(CQRecordType, 188743721) Then Rez.Add(188743721, 4) 'strpjTaskActualStart
        If MSPTaskFieldIsMappable(CQRecordType, 188743722) Then Rez.Add(188743722, 4) 'strpjTaskActualFinish
        If MSPTaskFieldIsMappable(CQRecordType, 188743682) Then Rez.Add(188743682, 1) 'strpjTaskActualWork
        If MSPTaskFieldIsMappable(CQRecordType, 188743705) Then Rez.Add(188743705, 1) 'strpjTaskPriority

        Return Rez
    End Function
    ''' <summary>
    ''' Looks up the localized display name through I18N by Project field ID; unknown IDs give "".
    ''' Every If is tested, so when an ID appears twice the later line wins: 188743700 yields the
    ''' strpjTaskLevelDelay text, not strpjTaskDelay.
    ''' </summary>
    Public Function GetFieldName(ByVal MSPField As Integer)
        'returns the descriptive name of the MSProject field denoted by MSPField
        'Used to populate the field mapping data grid
        Dim MSPFieldName As String

        If MSPField = 188743687 Then MSPFieldName = I18N.ResString("strpjTaskActualCost")
        If MSPField = 188743708 Then MSPFieldName = I18N.ResString("strpjTaskActualDuration")
        If MSPField = 188743722 Then MSPFieldName = I18N.ResString("strpjTaskActualFinish")
        If MSPField = 188743849 Then MSPFieldName = I18N.ResString("strpjTaskActualOvertimeCost")
        If MSPField = 188743844 Then MSPFieldName = I18N.ResString("strpjTaskActualOvertimeWork")
        If MSPField = 188743721 Then MSPFieldName = I18N.ResString("strpjTaskActualStart")
        If MSPField = 188743682 Then MSPFieldName = I18N.ResString("strpjTaskActualWork")
        If MSPField = 188743800 Then MSPFieldName = I18N.ResString("strpjTaskACWP")
        If MSPField = 188744046 Then MSPFieldName = I18N.ResString("strpjTaskAssignmentDelay")
        If MSPField = 188744047 Then MSPFieldName = I18N.ResString("strpjTaskAssignmentUnits")
        If MSPField = 188743686 Then MSPFieldName = I18N.ResString("strpjTaskBaselineCost")
        If MSPField = 188743707 Then MSPFieldName = I18N.ResString("strpjTaskBaselineDuration")
        If MSPField = 188744093 Then MSPFieldName = I18N.ResString("strpjTaskBaselineDurationEstimated")
        If MSPField = 188743724 Then MSPFieldName = I18N.ResString("strpjTaskBaselineFinish")
        If MSPField = 188743723 Then MSPFieldName = I18N.ResString("strpjTaskBaselineStart")
        If MSPField = 188743681 Then MSPFieldName = I18N.ResString("strpjTaskBaselineWork")
        If MSPField = 188743691 Then MSPFieldName = I18N.ResString("strpjTaskBCWP")
        If MSPField = 188743692 Then MSPFieldName = I18N.ResString("strpjTaskBCWS")
        If MSPField = 188744082 Then MSPFieldName = I18N.ResString("strpjTaskCalendar")
        If MSPField = 188743790 Then MSPFieldName = I18N.ResString("strpjTaskConfirmed")
        If MSPField = 188743698 Then MSPFieldName = I18N.ResString("strpjTaskConstraintDate")
        If MSPField = 188743697 Then MSPFieldName = I18N.ResString("strpjTaskConstraintType")
        If MSPField = 188743792 Then MSPFieldName = I18N.ResString("strpjTaskContact")
        If MSPField = 188743685 Then MSPFieldName = I18N.ResString("strpjTaskCost")
        If MSPField = 188743786 Then MSPFieldName = I18N.ResString("strpjTaskCost1")
        If MSPField = 188743787 Then MSPFieldName = I18N.ResString("strpjTaskCost2")
        If MSPField = 188743788 Then MSPFieldName = I18N.ResString("strpjTaskCost3")
        If MSPField = 188743938 Then MSPFieldName = I18N.ResString("strpjTaskCost4")
        If MSPField = 188743939 Then MSPFieldName = I18N.ResString("strpjTaskCost5")
        If MSPField = 188743940 Then MSPFieldName = I18N.ResString("strpjTaskCost6")
        If MSPField = 188743941 Then MSPFieldName = I18N.ResString("strpjTaskCost7")
        If MSPField = 188743942 Then MSPFieldName = I18N.ResString("strpjTaskCost8")
        If MSPField = 188743943 Then MSPFieldName = I18N.ResString("strpjTaskCost9")
        If MSPField = 188743944 Then MSPFieldName = I18N.ResString("strpjTaskCost10")
        If MSPField = 188744048 Then MSPFieldName = I18N.ResString("strpjTaskCostRateTable")
        If MSPField = 188743689 Then MSPFieldName = I18N.ResString("strpjTaskCostVariance")
        If MSPField = 188743773 Then MSPFieldName = I18N.ResString("strpjTaskCreated")
        If MSPField = 188743699 Then MSPFieldName = I18N.ResString("strpjTaskCritical")
        If MSPField = 188743763 Then MSPFieldName = I18N.ResString("strpjTaskCV")
        If MSPField = 188743945 Then MSPFieldName = I18N.ResString("strpjTaskDate1")
        If MSPField = 188743946 Then MSPFieldName = I18N.ResString("strpjTaskDate2")
        If MSPField = 188743947 Then MSPFieldName = I18N.ResString("strpjTaskDate3")
        If MSPField = 188743948 Then MSPFieldName = I18N.ResString("strpjTaskDate4")
        If MSPField = 188743949 Then MSPFieldName = I18N.ResString("strpjTaskDate5")
        If MSPField = 188743950 Then MSPFieldName = I18N.ResString("strpjTaskDate6")
        If MSPField = 188743951 Then MSPFieldName = I18N.ResString("strpjTaskDate7")
        If MSPField = 188743952 Then MSPFieldName = I18N.ResString("strpjTaskDate8")
        If MSPField = 188743953 Then MSPFieldName = I18N.ResString("strpjTaskDate9")
        If MSPField = 188743954 Then MSPFieldName = I18N.ResString("strpjTaskDate10")
        If MSPField = 188744117 Then MSPFieldName = I18N.ResString("strpjTaskDeadline")
        If MSPField = 188743700 Then MSPFieldName = I18N.ResString("strpjTaskDelay")
        If MSPField = 188743709 Then MSPFieldName = I18N.ResString("strpjTaskDuration")
        If MSPField = 188743783 Then MSPFieldName = I18N.ResString("strpjTaskDuration1")
        If MSPField = 188744083 Then MSPFieldName = I18N.ResString("strpjTaskDuration1Estimated")
        If MSPField = 188743784 Then MSPFieldName = I18N.ResString("strpjTaskDuration2")
        If MSPField = 188744084 Then MSPFieldName = I18N.ResString("strpjTaskDuration2Estimated")
        If MSPField = 188743785 Then MSPFieldName = I18N.ResString("strpjTaskDuration3")
        If MSPField = 188744085 Then MSPFieldName = I18N.ResString("strpjTaskDuration3Estimated")
        If MSPField = 188743955 Then MSPFieldName = I18N.ResString("strpjTaskDuration4")
        If MSPField = 188744086 Then MSPFieldName = I18N.ResString("strpjTaskDuration4Estimated")
        If MSPField = 188743956 Then MSPFieldName = I18N.ResString("strpjTaskDuration5")
        If MSPField = 188744087 Then MSPFieldName = I18N.ResString("strpjTaskDuration5Estimated")
        If MSPField = 188743957 Then MSPFieldName = I18N.ResString("strpjTaskDuration6")
        If MSPField = 188744088 Then MSPFieldName = I18N.ResString("strpjTaskDuration6Estimated")
        If MSPField = 188743958 Then MSPFieldName = I18N.ResString("strpjTaskDuration7")
        If MSPField = 188744089 Then MSPFieldName = I18N.ResString("strpjTaskDuration7Estimated")
        If MSPField = 188743959 Then MSPFieldName = I18N.ResString("strpjTaskDuration8")
        If MSPField = 188744090 Then MSPFieldName = I18N.ResString("strpjTaskDuration8Estimated")
        If MSPField = 188743960 Then MSPFieldName = I18N.ResString("strpjTaskDuration9")
        If MSPField = 188744091 Then MSPFieldName = I18N.ResString("strpjTaskDuration9Estimated")
        If MSPField = 188743961 Then MSPFieldName = I18N.ResString("strpjTaskDuration10")
        If MSPField = 188744092 Then MSPFieldName = I18N.ResString("strpjTaskDuration10Estimated")
        If MSPField = 188743710 Then MSPFieldName = I18N.ResString("strpjTaskDurationVariance")
        If MSPField = 188743718 Then MSPFieldName = I18N.ResString("strpjTaskEarlyFinish")
        If MSPField = 188743717 Then MSPFieldName = I18N.ResString("strpjTaskEarlyStart")
        If MSPField = 188743812 Then MSPFieldName = I18N.ResString("strpjTaskEffortDriven")
        If MSPField = 188744076 Then MSPFieldName = I18N.ResString("strpjTaskEstimated")
        If MSPField = 188743912 Then MSPFieldName = I18N.ResString("strpjTaskExternalTask")
        If MSPField = 188743716 Then MSPFieldName = I18N.ResString("strpjTaskFinish")
        If MSPField = 188743733 Then MSPFieldName = I18N.ResString("strpjTaskFinish1")
        If MSPField = 188743736 Then MSPFieldName = I18N.ResString("strpjTaskFinish2")
        If MSPField = 188743739 Then MSPFieldName = I18N.ResString("strpjTaskFinish3")
        If MSPField = 188743742 Then MSPFieldName = I18N.ResString("strpjTaskFinish4")
        If MSPField = 188743745 Then MSPFieldName = I18N.ResString("strpjTaskFinish5")
        If MSPField = 188743963 Then MSPFieldName = I18N.ResString("strpjTaskFinish6")
        If MSPField = 188743965 Then MSPFieldName = I18N.ResString("strpjTaskFinish7")
        If MSPField = 188743967 Then MSPFieldName = I18N.ResString("strpjTaskFinish8")
        If MSPField = 188743969 Then MSPFieldName = I18N.ResString("strpjTaskFinish9")
        If MSPField = 188743971 Then MSPFieldName = I18N.ResString("strpjTaskFinish10")
        If MSPField = 188744119 Then MSPFieldName = I18N.ResString("strpjTaskFinishSlack")
        If MSPField = 188743726 Then MSPFieldName = I18N.ResString("strpjTaskFinishVariance")
        If MSPField = 188743688 Then MSPFieldName = I18N.ResString("strpjTaskFixedCost")
        If MSPField = 188743880 Then MSPFieldName = I18N.ResString("strpjTaskFixedCostAccrual")
        If MSPField = 188743714 Then MSPFieldName = I18N.ResString("strpjTaskFixedDuration")
        If MSPField = 188743752 Then MSPFieldName = I18N.ResString("strpjTaskFlag1")
        If MSPField = 188743753 Then MSPFieldName = I18N.ResString("strpjTaskFlag2")
        If MSPField = 188743754 Then MSPFieldName = I18N.ResString("strpjTaskFlag3")
        If MSPField = 188743755 Then MSPFieldName = I18N.ResString("strpjTaskFlag4")
        If MSPField = 188743756 Then MSPFieldName = I18N.ResString("strpjTaskFlag5")
        If MSPField = 188743757 Then MSPFieldName = I18N.ResString("strpjTaskFlag6")
        If MSPField = 188743758 Then MSPFieldName = I18N.ResString("strpjTaskFlag7")
        If MSPField = 188743759 Then MSPFieldName = I18N.ResString("strpjTaskFlag8")
        If MSPField = 188743760 Then MSPFieldName = I18N.ResString("strpjTaskFlag9")
        If MSPField = 188743761 Then MSPFieldName = I18N.ResString("strpjTaskFlag10")
        If MSPField = 188743972 Then MSPFieldName = I18N.ResString("strpjTaskFlag11")
        If MSPField = 188743973 Then MSPFieldName = I18N.ResString("strpjTaskFlag12")
        If MSPField = 188743974 Then MSPFieldName = I18N.ResString("strpjTaskFlag13")
        If MSPField = 188743975 Then MSPFieldName = I18N.ResString("strpjTaskFlag14")
        If MSPField = 188743976 Then MSPFieldName = I18N.ResString("strpjTaskFlag15")
        If MSPField = 188743977 Then MSPFieldName = I18N.ResString("strpjTaskFlag16")
        If MSPField = 188743978 Then MSPFieldName = I18N.ResString("strpjTaskFlag17")
        If MSPField = 188743979 Then MSPFieldName = I18N.ResString("strpjTaskFlag18")
        If MSPField = 188743980 Then MSPFieldName = I18N.ResString("strpjTaskFlag19")
        If MSPField = 188743981 Then MSPFieldName = I18N.ResString("strpjTaskFlag20")
        If MSPField = 188743701 Then MSPFieldName = I18N.ResString("strpjTaskFreeSlack")
        If MSPField = 188744126 Then MSPFieldName = I18N.ResString("strpjTaskGroupBySummary")
        If MSPField = 188743789 Then MSPFieldName = I18N.ResString("strpjTaskHideBar")
        If MSPField = 188743897 Then MSPFieldName = I18N.ResString("strpjTaskHyperlink")
        If MSPField = 188743898 Then MSPFieldName = I18N.ResString("strpjTaskHyperlinkAddress")
        If MSPField = 188743900 Then MSPFieldName = I18N.ResString("strpjTaskHyperlinkHref")
        If MSPField = 188744132 Then MSPFieldName = I18N.ResString("strpjTaskHyperlinkScreenTip")
        If MSPField = 188743899 Then MSPFieldName = I18N.ResString("strpjTaskHyperlinkSubAddress")
        If MSPField = 188744079 Then MSPFieldName = I18N.ResString("strpjTaskIgnoreResourceCalendar")
        If MSPField = 188743703 Then MSPFieldName = I18N.ResString("strpjTaskID")
        If MSPField = 188744040 Then MSPFieldName = I18N.ResString("strpjTaskIndex")
        If MSPField = 188743885 Then MSPFieldName = I18N.ResString("strpjTaskIndicators")
        If MSPField = 188743904 Then MSPFieldName = I18N.ResString("strpjTaskIsAssignment")
        If MSPField = 188743720 Then MSPFieldName = I18N.ResString("strpjTaskLateFinish")
        If MSPField = 188743719 Then MSPFieldName = I18N.ResString("strpjTaskLateStart")
        If MSPField = 188743933 Then MSPFieldName = I18N.ResString("strpjTaskLevelAssignments")
        If MSPField = 188743932 Then MSPFieldName = I18N.ResString("strpjTaskLevelCanSplit")
        If MSPField = 188743700 Then MSPFieldName = I18N.ResString("strpjTaskLevelDelay")
        If MSPField = 188743778 Then MSPFieldName = I18N.ResString("strpjTaskLinkedFields")
        If MSPField = 188743751 Then MSPFieldName = I18N.ResString("strpjTaskMarked")
        If MSPField = 188743704 Then MSPFieldName = I18N.ResString("strpjTaskMilestone")
        If MSPField = 188743694 Then MSPFieldName = I18N.ResString("strpjTaskName")
        If MSPField = 188743695 Then MSPFieldName = I18N.ResString("strpjTaskNotes")
        If MSPField = 188743767 Then MSPFieldName = I18N.ResString("strpjTaskNumber1")
        If MSPField = 188743768 Then MSPFieldName = I18N.ResString("strpjTaskNumber2")
        If MSPField = 188743769 Then MSPFieldName = I18N.ResString("strpjTaskNumber3")
        If MSPField = 188743770 Then MSPFieldName = I18N.ResString("strpjTaskNumber4")
        If MSPField = 188743771 Then MSPFieldName = I18N.ResString("strpjTaskNumber5")
        If MSPField = 188743982 Then MSPFieldName = I18N.ResString("strpjTaskNumber6")
        If MSPField = 188743983 Then MSPFieldName = I18N.ResString("strpjTaskNumber7")
        If MSPField = 188743984 Then MSPFieldName = I18N.ResString("strpjTaskNumber8")
        If MSPField = 188743985 Then MSPFieldName = I18N.ResString("strpjTaskNumber9")
        If MSPField = 188743986 Then MSPFieldName = I18N.ResString("strpjTaskNumber10")
        If MSPField = 188743987 Then MSPFieldName = I18N.ResString("strpjTaskNumber11")
        If MSPField = 188743988 Then MSPFieldName = I18N.ResString("strpjTaskNumber12")
        If MSPField = 188743989 Then MSPFieldName = I18N.ResString("strpjTaskNumber13")
        If MSPField = 188743990 Then MSPFieldName = I18N.ResString("strpjTaskNumber14")
        If MSPField = 188743991 Then MSPFieldName = I18N.ResString("strpjTaskNumber15")
        If MSPField = 188743992 Then MSPFieldName = I18N.ResString("strpjTaskNumber16")
        If MSPField = 188743993 Then MSPFieldName = I18N.ResString("strpjTaskNumber17")
        If MSPField = 188743994 Then MSPFieldName = I18N.ResString("strpjTaskNumber18")
        If MSPField = 188743995 Then MSPFieldName = I18N.ResString("strpjTaskNumber19")
        If MSPField = 188743996 Then MSPFieldName = I18N.ResString("strpjTaskNumber20")
        If MSPField = 188743777 Then MSPFieldName = I18N.ResString("strpjTaskObjects")
        If MSPField = 188744096 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode1")
        If MSPField = 188744098 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode2")
        If MSPField = 188744100 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode3")
        If MSPField = 188744102 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode4")
        If MSPField = 188744104 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode5")
        If MSPField = 188744106 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode6")
        If MSPField = 188744108 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode7")
        If MSPField = 188744110 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode8")
        If MSPField = 188744112 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode9")
        If MSPField = 188744114 Then MSPFieldName = I18N.ResString("strpjTaskOutlineCode10")
        If MSPField = 188743782 Then MSPFieldName = I18N.ResString("strpjTaskOutlineNumber")
        If MSPField = 188743905 Then MSPFieldName = I18N.ResString("strpjTaskOverallocated")
        If MSPField = 188743848 Then MSPFieldName = I18N.ResString("strpjTaskOvertimeCost")
        If MSPField = 188743843 Then MSPFieldName = I18N.ResString("strpjTaskOvertimeWork")
        If MSPField = 188743712 Then MSPFieldName = I18N.ResString("strpjTaskPercentComplete")
        If MSPField = 188743713 Then MSPFieldName = I18N.ResString("strpjTaskPercentWorkComplete")
        If MSPField = 188743727 Then MSPFieldName = I18N.ResString("strpjTaskPredecessors")
        If MSPField = 188744050 Then MSPFieldName = I18N.ResString("strpjTaskPreleveledFinish")
        If MSPField = 188744049 Then MSPFieldName = I18N.ResString("strpjTaskPreleveledStart")
        If MSPField = 188743705 Then MSPFieldName = I18N.ResString("strpjTaskPriority")
        If MSPField = 188743764 Then MSPFieldName = I18N.ResString("strpjTaskProject")
        If MSPField = 188743809 Then MSPFieldName = I18N.ResString("strpjTaskRecurring")
        If MSPField = 188743846 Then MSPFieldName = I18N.ResString("strpjTaskRegularWork")
        If MSPField = 188743690 Then MSPFieldName = I18N.ResString("strpjTaskRemainingCost")
        If MSPField = 188743711 Then MSPFieldName = I18N.ResString("strpjTaskRemainingDuration")
        If MSPField = 188743850 Then MSPFieldName = I18N.ResString("strpjTaskRemainingOvertimeCost")
        If MSPField = 188743845 Then MSPFieldName = I18N.ResString("strpjTaskRemainingOvertimeWork")
        If MSPField = 188743684 Then MSPFieldName = I18N.ResString("strpjTaskRemainingWork")
        If MSPField = 188743793 Then MSPFieldName = I18N.ResString("strpjTaskResourceGroup")
        If MSPField = 188743730 Then MSPFieldName = I18N.ResString("strpjTaskResourceInitials")
        If MSPField = 188743729 Then MSPFieldName = I18N.ResString("strpjTaskResourceNames")
        If MSPField = 188744029 Then MSPFieldName = I18N.ResString("strpjTaskResourcePhonetics")
        If MSPField = 188744131 Then MSPFieldName = I18N.ResString("strpjTaskResourceType")
        If MSPField = 188743930 Then MSPFieldName = I18N.ResString("strpjTaskResponsePending")
        If MSPField = 188743779 Then MSPFieldName = I18N.ResString("strpjTaskResume")
        If MSPField = 188743781 Then MSPFieldName = I18N.ResString("strpjTaskResumeNoEarlierThan")
        If MSPField = 188743762 Then MSPFieldName = I18N.ResString("strpjTaskRollup")
        If MSPField = 188743774 Then MSPFieldName = I18N.ResString("strpjTaskSheetNotes")
        If MSPField = 188743715 Then MSPFieldName = I18N.ResString("strpjTaskStart")
        If MSPField = 188743732 Then MSPFieldName = I18N.ResString("strpjTaskStart1")
        If MSPField = 188743735 Then MSPFieldName = I18N.ResString("strpjTaskStart2")
        If MSPField = 188743738 Then MSPFieldName = I18N.ResString("strpjTaskStart3")
        If MSPField = 188743741 Then MSPFieldName = I18N.ResString("strpjTaskStart4")
        If MSPField = 188743744 Then MSPFieldName = I18N.ResString("strpjTaskStart5")
        If MSPField = 188743962 Then MSPFieldName = I18N.ResString("strpjTaskStart6")
        If MSPField = 188743964 Then MSPFieldName = I18N.ResString("strpjTaskStart7")
        If MSPField = 188743966 Then MSPFieldName = I18N.ResString("strpjTaskStart8")
        If MSPField = 188743968 Then MSPFieldName = I18N.ResString("strpjTaskStart9")
        If MSPField = 188743970 Then MSPFieldName = I18N.ResString("strpjTaskStart10")
        If MSPField = 188744118 Then MSPFieldName = I18N.ResString("strpjTaskStartSlack")
        If MSPField = 188743725 Then MSPFieldName = I18N.ResString("strpjTaskStartVariance")
        If MSPField = 188743780 Then MSPFieldName = I18N.ResString("strpjTaskStop")
        If MSPField = 188743706 Then MSPFieldName = I18N.ResString("strpjTaskSubproject")
        If MSPField = 188743926 Then MSPFieldName = I18N.ResString("strpjTaskSubprojectReadOnly")
        If MSPField = 188743728 Then MSPFieldName = I18N.ResString("strpjTaskSuccessors")
        If MSPField = 188743772 Then MSPFieldName = I18N.ResString("strpjTaskSummary")
        If MSPField = 188743693 Then MSPFieldName = I18N.ResString("strpjTaskSV")
        If MSPField = 188743931 Then MSPFieldName = I18N.ResString("strpjTaskTeamStatusPending")
        If MSPField = 188743731 Then MSPFieldName = I18N.ResString("strpjTaskText1")
        If MSPField = 188743734 Then MSPFieldName = I18N.ResString("strpjTaskText2")
        If MSPField = 188743737 Then MSPFieldName = I18N.ResString("strpjTaskText3")
        If MSPField = 188743740 Then MSPFieldName = I18N.ResString("strpjTaskText4")
        If MSPField = 188743743 Then MSPFieldName = I18N.ResString("strpjTaskText5")
        If MSPField = 188743746 Then MSPFieldName = I18N.ResString("strpjTaskText6")
        If MSPField = 188743747 Then MSPFieldName = I18N.ResString("strpjTaskText7")
        If MSPField = 188743748 Then MSPFieldName = I18N.ResString("strpjTaskText8")
        If MSPField = 188743749 Then MSPFieldName = I18N.ResString("strpjTaskText9")
        If MSPField = 188743750 Then MSPFieldName = I18N.ResString("strpjTaskText10")
        If MSPField = 188743997 Then MSPFieldName = I18N.ResString("strpjTaskText11")
        If MSPField = 188743998 Then MSPFieldName = I18N.ResString("strpjTaskText12")
        If MSPField = 188743999 Then MSPFieldName = I18N.ResString("strpjTaskText13")
        If MSPField = 188744000 Then MSPFieldName = I18N.ResString("strpjTaskText14")
        If MSPField = 188744001 Then MSPFieldName = I18N.ResString("strpjTaskText15")
        If MSPField = 188744002 Then MSPFieldName = I18N.ResString("strpjTaskText16")
        If MSPField = 188744003 Then MSPFieldName = I18N.ResString("strpjTaskText17")
        If MSPField = 188744004 Then MSPFieldName = I18N.ResString("strpjTaskText18")
        If MSPField = 188744005 Then MSPFieldName = I18N.ResString("strpjTaskText19")
        If MSPField = 188744006 Then MSPFieldName = I18N.ResString("strpjTaskText20")
        If MSPField = 188744007 Then MSPFieldName = I18N.ResString("strpjTaskText21")
        If MSPField = 188744008 Then MSPFieldName = I18N.ResString("strpjTaskText22")
        If MSPField = 188744009 Then MSPFieldName = I18N.ResString("strpjTaskText23")
        If MSPField = 188744010 Then MSPFieldName = I18N.ResString("strpjTaskText24")
        If MSPField = 188744011 Then MSPFieldName = I18N.ResString("strpjTaskText25")
        If MSPField = 188744012 Then MSPFieldName = I18N.ResString("strpjTaskText26")
        If MSPField = 188744013 Then MSPFieldName = I18N.ResString("strpjTaskText27")
        If MSPField = 188744014 Then MSPFieldName = I18N.ResString("strpjTaskText28")
        If MSPField = 188744015 Then MSPFieldName = I18N.ResString("strpjTaskText29")
        If MSPField = 188744016 Then MSPFieldName = I18N.ResString("strpjTaskText30")
        If MSPField = 188743702 Then MSPFieldName = I18N.ResString("strpjTaskTotalSlack")
        If MSPField = 188743808 Then MSPFieldName = I18N.ResString("strpjTaskType")
        If MSPField = 188744121 Then MSPFieldName = I18N.ResString("strpjTaskVAC")
        If MSPField = 188743680 Then MSPFieldName = I18N.ResString("strpjTaskWork")
        If MSPField = 188743936 Then MSPFieldName = I18N.ResString("strpjTaskWorkContour")
        If MSPField = 188743683 Then MSPFieldName = I18N.ResString("strpjTaskWorkVariance")

        ' MSPFieldName is still Nothing when no line matched, and that becomes "" for the grid.
        If Not MSPFieldName Is Nothing Then
            Return MSPFieldName
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns True when a custom field cannot hold link data: it is already one of the five link
    ''' fields, it has been renamed, it has a formula, or it holds a non-empty value on any task. An
    ''' error while reading the formula skips to the data check, and an error during the task scan
    ''' ends with False.
    ''' </summary>
    Public Function MSPFieldInUse(ByVal id As Integer)
        'returns true if it is not safe to use the custom field to hold CQ data

        Dim f As String
        Dim t As MSProject.Project
        Dim task As MSProject.Task

        'Reserve data and entitydef fields
        If id = mvarTaskCQDataField Or id = mvarTaskCQEntityDefField Or id = mvarTaskCQEntityIDField Or id = mvarTaskCQDataField2 Or id = mvarTaskCQDataField3 Then Return True

        'Disallow renamed fields
        f = mvarProject.Application.CustomFieldGetName(id)
        If Not f = "" Then Return True

        'Disallow fields with a formula set
        On Error GoTo NoFormula
        f = mvarProject.Application.CustomFieldGetFormula(id)
        If Not f = "" Then Return True

NoFormula:
        Err.Clear()
        'Disallow fields with data present
        On Error GoTo ReportUnknown
        ' Scans the application's ActiveProject, not mvarProject.
        t = mvarProject.Application.ActiveProject
        For Each task In t.Tasks
            f = task.GetField(id)
            If Not f = "" Then Return True
        Next
ReportUnknown:
        Err.Clear()
        Return False
    End Function
    Public Function IsReservedCQField(ByVal field As String)
        'returns true if the ClearQuest field denoted by field contains
        'data other than the fields implicitly linked by the project
        'this is necessary to determine which custom field can be used
        'to store the CQAction when exporting a taskset
        field = field.Remove(0, InStr(field, ".", CompareMethod.Binary))
        IsReservedCQField = (field = "Headline")
    End Function
    ''' <summary>
    ''' Replaces the value list of a Project custom field with the choice list of the ClearQuest
    ''' field it is mapped to for that record type. Returns early when no mapping matches or when
    ''' the ClearQuest field has no choice list. Otherwise it empties the current list, sets the
    ''' field and list properties, then adds each choice in ClearQuest's order.
    ''' </summary>
    Public Function SetValidFieldValues(ByVal CQRecordType As String, ByVal MSPField As Integer)
        'reset the list of values for field so that the valid values are
        'contained in the list

        Dim fm As FieldMapping
        'get the name of the ClearQuest field to which field is mapped
        For Each fm In mvarTaskFieldMappings.Values
            If fm.MSPField = MSPField And fm.CQRecordType = CQRecordType Then Exit For
        Next
        ' If the loop found no match, fm holds the last mapping enumerated, so this test is what
        ' detects that the field is not mapped for this record type.
        If Not (fm.MSPField = MSPField And fm.CQRecordType = CQRecordType) Then Return Nothing

        'get the list of choices for the field
        Dim entity As ClearQuestOleServer.OAdEntity
        entity = GetEntityForValidFieldValues(CQRecordType)
        Dim FieldChoiceList As Object
        ' GetFieldChoiceList needs a sample entity. It is reverted straight away so nothing is
        ' saved.
        FieldChoiceList = entity.GetFieldChoiceList(fm.CQField)
        entity.Revert()
        If FieldChoiceList Is Nothing Then Return Nothing

        On Error GoTo reset
        ' Each delete shifts the remaining items down, so deleting index 0 again and again clears
        ' the list. The error raised once it is empty ends the loop.
        Do 'delete all customfieldValues
            mvarProject.Application.CustomFieldValueListDelete(CType(MSPField, MSProject.PjCustomField), 0)
        Loop

reset:
        ' That error number counts as the normal end of the deletion loop and is cleared. Any
        ' other error is shown, and the list is rebuilt anyway.
        If Err.Number = 1101 Then
            Err.Clear()
        ElseIf Err.Number > 0 Then
            MsgBox(I18N.ResStringFormatted("errGeneral", Err.Number, Err.Description), MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
        End If
        mvarProject.Application.CustomFieldProperties(CType(MSPField, MSProject.PjCustomField), CType(2, MSProject.PjCustomFieldAttribute), CType(10, MSProject.PjSummaryCalc))
        mvarProject.Application.CustomFieldValueList(CType(MSPField, MSProject.PjCustomField), False, "", False, True, True, 0)

        Dim choice As Object
        For Each choice In FieldChoiceList
            mvarProject.Application.CustomFieldValueListAdd(CType(MSPField, MSProject.PjCustomField), choice)
        Next
    End Function
    ''' <summary>
    ''' Returns an entity whose choice lists can be read. When the user may submit this record type,
    ''' that is a new record that has not been committed; otherwise it is the first record the query
    ''' returns, opened for the "modify" action. Either way the caller has to Revert it, as
    ''' FindMappableCQTaskFields and SetValidFieldValues do, so no change is saved.
    ''' </summary>
    Public Function GetEntityForValidFieldValues(ByVal EntityDef As String) As ClearQuestOleServer.OAdEntity
        'return an entity of type EntityDef suitable for
        'calling GetFieldChoiceList()

        Dim sess As ClearQuestOleServer.Session
        Dim entity As ClearQuestOleServer.OAdEntity
        Dim BuildFilterOperator As Object
        Dim query As Object
        Dim resultset As Object

        sess = Session()
        If sess.CanSubmit(EntityDef) Then
            'if we are allowed to submit this type of record, use a default
            entity = CType(sess.BuildEntity(EntityDef), ClearQuestOleServer.OAdEntity)
        Else
            'Otherwise we must iterate through the available records of this
            'record type until we find one that we are allowed to edit

            query = sess.BuildQuery(EntityDef)
            query.BuildField("id")
            BuildFilterOperator = query.BuildFilterOperator(2)
            resultset = sess.BuildResultSet(query)
            resultset.Execute()
            resultset.MoveNext()
            entity = CType(sess.GetEntity(EntityDef, resultset.GetColumnValue(1)), ClearQuestOleServer.OAdEntity)
            sess.EditEntity(entity, "modify")
        End If

        Return entity
    End Function
    ''' <summary>
    ''' Renames the Project custom field to the ClearQuest field name. Any error is ignored.
    ''' </summary>
    Public Function SetFieldName(ByVal MSPField As Integer, ByVal CQField As String)
        'since mvarProject is global, we need to remove the name before using
        'it to prevent conflicts with other projects
        On Error Resume Next
        mvarProject.Application.CustomFieldRename(CType(MSPField, MSProject.PjCustomField), CQField)

    End Function
    ''' <summary>
    ''' Scans the tasks in order, comparing each task's EntityID field with id, and returns the
    ''' first match. SetParent relies on this: it clears the ID on an original task so that its copy
    ''' is the one found.
    ''' </summary>
    Public Function FindAssociatedTask(ByVal id As String) As MSProject.Task
        'Find task with id that matches id
        For Each task As MSProject.Task In mvarProject.Tasks
            If Not task Is Nothing AndAlso task.GetField(mvarTaskCQEntityIDField) = id Then
                Return task
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Queues the wanted parent for ApplyParentChildRelationships. Queuing the same child ID a
    ''' second time makes Hashtable.Add raise an error.
    ''' </summary>
    Public Function SetCQParent(ByVal ID As String, ByVal Parent As String)
        mvarCQParents.Add(ID, Parent)
    End Function
    ''' <summary>
    ''' Does nothing unless parent-child mapping is enabled. For each queued child it reads the
    ''' ClearQuest ID of the task's current outline parent, and calls SetParent only when that ID
    ''' differs from the wanted parent and the child is not named as its own parent. Example: child
    ''' "D12" queued with parent "D7" while sitting under "D9" calls SetParent("D12", "D7"); if it
    ''' already sits under "D7" it is left alone.
    ''' </summary>
    Public Function ApplyParentChildRelationships()
        If Not Me.ParentChildMappingEnabled Then Return Nothing

        For Each child As String In mvarCQParents.Keys
            Dim childtask As MSProject.Task = FindAssociatedTask(child)
            Dim parent_task As MSProject.Task = childtask.OutlineParent
            Dim parent_id As String = Nothing
            If Not parent_task Is Nothing Then
                parent_id = parent_task.GetField(TaskCQEntityIDField)
            End If

            ' A top-level task has no outline parent, so parent_id stays Nothing. That equals an
            ' empty wanted parent, so a task meant to be top level that already is stays put.
            If parent_id = mvarCQParents.Item(child) Then
                'we have the parent we want
            ElseIf StrComp(child, mvarCQParents.Item(child), CompareMethod.Text) <> 0 Then
                ' StrComp with Text ignores case, so an ID that differs from its parent only in
                ' case counts as the same ID and is skipped.
                SetParent(child, mvarCQParents.Item(child))
            End If
        Next
    End Function
    ''' <summary>
    ''' Moves the task linked to cid under the task linked to pid, or to the top level when pid
    ''' matches no task. Tasks are moved by cloning: the copy is inserted after the parent's whole
    ''' subtree, set to one outline level below the parent, and the original's children are moved
    ''' under the copy by recursive calls before the original is deleted. Recursive calls leave
    ''' their originals in place; only the outermost call deletes its Child.
    ''' </summary>
    Public Function SetParent(ByVal cid As String, ByVal pid As String, Optional ByVal Recursive As Boolean = False)
        Dim NewParent As MSProject.Task
        Dim Child As MSProject.Task
        Dim CurrentParent As MSProject.Task

        NewParent = FindAssociatedTask(pid)
        Child = FindAssociatedTask(cid)

        If Not Child Is Nothing Then
            CurrentParent = Child.OutlineParent
        Else 'if the task has already been deleted, we have nothing to do
            Return Nothing
        End If

        ' No task for pid means the task goes to the top level.
        If NewParent Is Nothing Then
            If CurrentParent Is Nothing Then 'we have no parent change to make 
                Return Nothing
            End If
            'outdent the task until it is a base level task
            Do Until Child.OutlineLevel <= 1
                ' Outdents in place one level at a time until level 1, without cloning.
                Child.OutlineOutdent()
            Loop
        Else
            Dim parentID As Integer
            parentID = NewParent.ID
            ' The insert position is just after the parent's last descendant. Example: a parent
            ' with ID 10 and two children that each have one child gives CountChildren = 4, so the
            ' copy goes in at ID 15, after IDs 11–14.
            Dim skip As Integer = CountChildren(NewParent)
            Dim NewTask As MSProject.Task = NewParent.OutlineChildren.Add(Child.Name, parentID + skip + 1)
            ' CloneTask also copies the ClearQuest ID, so for the moment both the original and the
            ' copy carry cid.
            CloneTask(Child, NewTask)

            'Outdent itermediate parents until it is a sibling 
            Do Until NewTask.OutlineLevel - 1 <= NewParent.OutlineLevel
                ' The new row may land deeper than wanted inside the subtree. Outdenting until its
                ' level is at most parent + 1, then indenting until it is above the parent's
                ' level, leaves it at exactly parent + 1.
                NewTask.OutlineOutdent()
            Loop
            'Ensure it is a sibling
            Do Until NewTask.OutlineLevel > NewParent.OutlineLevel
                NewTask.OutlineIndent()
            Loop

            'Clear the CQIDs on the old task so they don't get deleted when the old task is deleted
            'reset children's parents to their actual CQ parent
            Child.SetField(mvarTaskCQEntityIDField, "")
            ' The original's ID was blanked just above, before this recursion. So
            ' FindAssociatedTask(cid) inside the recursive calls finds the copy, and the
            ' grandchildren are moved under the copy rather than under the original.
            Dim t As MSProject.Task
            For Each t In Child.OutlineChildren
                Dim id As String
                id = t.GetField(mvarTaskCQEntityIDField)
                If Not id = "" Then
                    ' Recursive = True stops this call from deleting the grandchild's original.
                    SetParent(id, cid, True)
                Else
                    'The child task has just been created in MS project and has not been synchronized with ClearQuest yet
                    'Since it has no ClearQuest record, we need to create a temporary id for it
                    'if we don't, all of its children will become children of the first cq-mapped parent

                    id = CRC.GenCrc32(t.Name) & CStr(New Random().Next(1, 1000000))
                    t.SetField(mvarTaskCQEntityIDField, id)
                    SetParent(id, cid, True)

                    'Finally we remove the temporary ID we created
                    t = FindAssociatedTask(id)
                    ' The recursive call blanked the original's ID, so the lookup above found the
                    ' copy. Clearing its temporary ID puts it back in the unsynced state.
                    t.SetField(mvarTaskCQEntityIDField, "")
                End If
            Next

            'Delete the old task only if this function has not been called recursively
            If Not Recursive Then Child.Delete()
        End If
    End Function
    ''' <summary>
    ''' Copies every PjField value from src to dest in enum order. On Error Resume Next skips any
    ''' field that cannot be read or written, so dest can differ from src in those fields.
    ''' </summary>
    Public Function CloneTask(ByVal src As MSProject.Task, ByVal dest As MSProject.Task)
        'Quick and dirty task cloning.  This sets all of the fields on dest to be the same as on src
        Dim fields As System.Array
        fields = System.Enum.GetValues(GetType(MSProject.PjField))
        'It is not safe to clone every field on the task
        On Error Resume Next
        Dim i As MSProject.PjField
        For Each i In fields
            'preserve the CRC field
            If i <> 188743765 Then dest.SetField(i, src.GetField(i))
        Next

    End Function
    ''' <summary>
    ''' Counts all descendants, not just direct children: each level adds its own child count plus
    ''' every child's total. Example: two children with one child each gives 2 + 1 + 1 = 4.
    ''' </summary>
    Public Function CountChildren(ByVal Parent As MSProject.Task) As Integer
        Dim Child As MSProject.Task
        Dim count As Integer
        count = Parent.OutlineChildren.Count

        For Each Child In Parent.OutlineChildren
            If Not Child Is Nothing Then count += CountChildren(Child)
        Next

        Return count
    End Function
    ''' <summary>
    ''' Upgrades an old-layout link to format 2 using two newly chosen custom fields. It collects
    ''' the linked tasks first, then names and configures the two new fields and takes the record
    ''' types from the value list of the EntityDef field. Next it gives every record type the
    ''' default mappings and packs each linked task's data through TaskProxy.PackCQData, and finally
    ''' it saves everything through RecordLinkData. Returns True when it reaches the end.
    ''' </summary>
    Public Function ConvertFileFormat(ByVal DataField2 As Integer, ByVal DataField3 As Integer) As Boolean
        'IMPORTANT!, this method assumes that the new fields are so far untouched
        'if that is not the case, this method will create a mess.
        Dim CQEntityDef As String
        Dim x As Integer
        Dim RelatedTasks As Hashtable
        Dim task As MSProject.Task

        'get the relationships
        RelatedTasks = FindLinkedTasks(False)


        'set the new fields
        mvarProject.Application.CustomFieldRename(CType(DataField2, MSProject.PjCustomField), I18N.ResString("strData2"))
        mvarProject.Application.CustomFieldProperties(CType(DataField2, MSProject.PjCustomField), CType(0, MSProject.PjCustomFieldAttribute), CType(10, MSProject.PjSummaryCalc))
        mvarProject.Application.CustomFieldRename(CType(DataField3, MSProject.PjCustomField), I18N.ResString("strData3"))
        mvarProject.Application.CustomFieldProperties(CType(DataField3, MSProject.PjCustomField), CType(0, MSProject.PjCustomFieldAttribute), CType(10, MSProject.PjSummaryCalc))

        'read the record types from the value list of the EntityDef field
        x = 0
        On Error GoTo ApplyDefaultFieldMapping
        Do
            ' Value-list items are read from index 0 until the index passes the end; the error
            ' raised there leaves the loop. Each item becomes a record type, and duplicates are
            ' ignored.
            CQEntityDef = mvarProject.Application.CustomFieldValueListGetItem(CType(mvarTaskCQEntityDefField, MSProject.PjCustomField), CType(0, MSProject.PjValueListItem), x)
            AddCQRecordType(CQEntityDef)
            x = x + 1
        Loop

ApplyDefaultFieldMapping:
        'Set up all of the task data pointers
        CreateDefaultTaskFieldMappings(Nothing)
        ' Set before the TaskProxy objects below are built from Me.
        mvarTaskCQDataField2 = DataField2
        mvarTaskCQDataField3 = DataField3

        'Finally, pack the CQData and CQData2 fields in each task that is linked
        'also, set DataField2 and DataField3 to the default values
        Dim t As TaskProxy
        For Each task In RelatedTasks.Values
            t = New TaskProxy(task, Me)
            t.Init(Nothing, "")
            t.PackCQData(False)
        Next

        ' Set before RecordLinkData so that the saved version property is 2, which
        ' ValidateFileFormatVersion accepts without prompting.
        mvarFileFormatVersion = 2

        'Finally, save the new configuration
        RecordLinkData(mvarTaskCQEntityIDField, mvarTaskCQEntityDefField, mvarTaskCQDataField, DataField2, DataField3, mvarCQCallerID, mvarCQDatabaseName)

        Return True
    End Function
    ''' <summary>
    ''' Maps the eleven standard ClearQuest planning fields to their Project task fields, for one
    ''' record type or, when RecType is Nothing, for every known record type. AddTaskFieldMapping
    ''' rejects mappings that conflict with existing ones and its False result is ignored, so a
    ''' second call adds nothing new.
    ''' </summary>
    Public Function CreateDefaultTaskFieldMappings(Optional ByVal RecType As String = Nothing)
        Dim rt As String
        Dim rtl As ArrayList

        If RecType Is Nothing Then
            rtl = mvarCQRecordTypes
        Else
            rtl = New ArrayList
            rtl.Add(RecType)
        End If

        For Each rt In rtl
            ' Every default gets precedence 1 and the data type given here; WriteTaskFieldMappings
            ' saves both values.
            AddTaskFieldMapping(rt, "Headline", MSProject.PjField.pjTaskName, 1, DTYPE_STRING)
            AddTaskFieldMapping(rt, "am_planned_work", MSProject.PjField.pjTaskWork, 1, DTYPE_STRING)
            AddTaskFieldMapping(rt, "am_planned_rem_work", MSProject.PjField.pjTaskRemainingWork, 1, DTYPE_STRING)
            AddTaskFieldMapping(rt, "am_planned_start_date", MSProject.PjField.pjTaskStart, 1, DTYPE_DATE_TIME)
            AddTaskFieldMapping(rt, "am_planned_end_date", MSProject.PjField.pjTaskFinish, 1, DTYPE_DATE_TIME)
            AddTaskFieldMapping(rt, "am_planned_duration", MSProject.PjField.pjTaskDuration, 1, DTYPE_STRING)
            AddTaskFieldMapping(rt, "am_planned_rem_duration", MSProject.PjField.pjTaskRemainingDuration, 1, DTYPE_STRING)
            AddTaskFieldMapping(rt, "am_actual_start_date", MSProject.PjField.pjTaskActualStart, 1, DTYPE_DATE_TIME)
            AddTaskFieldMapping(rt, "am_actual_end_date", MSProject.PjField.pjTaskActualFinish, 1, DTYPE_DATE_TIME)
            AddTaskFieldMapping(rt, "am_actual_work", MSProject.PjField.pjTaskActualWork, 1, DTYPE_STRING)
            AddTaskFieldMapping(rt, "am_actual_duration", MSProject.PjField.pjTaskActualDuration, 1, DTYPE_STRING)
        Next
    End Function
    ''' <summary>
    ''' Sort key for QuickSortTaskFieldMappings: Work gives 1, RemainingWork gives 2, every other
    ''' listed field 0, and unlisted IDs -1. Sorting in ascending order therefore puts unlisted
    ''' fields first, then the others, then Work, then RemainingWork.
    ''' </summary>
    Private Function GetMSPFieldSequenceID(ByVal MSPField As Integer) As Integer
        'determine the relative precedence of field MSPField so that they may
        'be inserted in the appropriate list to be used to sort them
        'MSPField is reported using PjField type constants

        Select Case MSPField
            Case 188743687 'strpjTaskActualCost
                Return 0
            Case 188743708 'strpjTaskActualDuration
                Return 0
            Case 188743722 'strpjTaskActualFinish
                Return 0
            Case 188743849 'strpjTaskActualOvertimeCost
                Return 0
            Case 188743844 'strpjTaskActualOvertimeWork
                Return 0
            Case 188743721 'strpjTaskActualStart
                Return 0
            Case 188743682 'strpjTaskActualWork
                Return 0
            Case 188743800 'strpjTaskACWP
                Return 0
            Case 188744046 'strpjTaskAssignmentDelay
                Return 0
            Case 188744047 'strpjTaskAssignmentUnits
                Return 0
            Case 188743686 'strpjTaskBaselineCost
                Return 0
            Case 188743707 'strpjTaskBaselineDuration
                Return 0
            Case 188744093 'strpjTaskBaselineDurationEstimated
                Return 0
            Case 188743724 'strpjTaskBaselineFinish
                Return 0
            Case 188743723 'strpjTaskBaselineStart
                Return 0
            Case 188743681 'strpjTaskBaselineWork
                Return 0
            Case 188743691 'strpjTaskBCWP
                Return 0
            Case 188743692 'strpjTaskBCWS
                Return 0
            Case 188744082 'strpjTaskCalendar
                Return 0
            Case 188743790 'strpjTaskConfirmed
                Return 0
            Case 188743698 'strpjTaskConstraintDate
                Return 0
            Case 188743697 'strpjTaskConstraintType
                Return 0
            Case 188743792 'strpjTaskContact
                Return 0
            Case 188743685 'strpjTaskCost
                Return 0
            Case 188743786 'strpjTaskCost1
                Return 0
            Case 188743787 'strpjTaskCost2
                Return 0
            Case 188743788 'strpjTaskCost3
                Return 0
            Case 188743938 'strpjTaskCost4
                Return 0
            Case 188743939 'strpjTaskCost5
                Return 0
            Case 188743940 'strpjTaskCost6
                Return 0
            Case 188743941 'strpjTaskCost7
                Return 0
            Case 188743942 'strpjTaskCost8
                Return 0
            Case 188743943 'strpjTaskCost9
                Return 0
            Case 188743944 'strpjTaskCost10
                Return 0
            Case 188744048 'strpjTaskCostRateTable
                Return 0
            Case 188743689 'strpjTaskCostVariance
                Return 0
            Case 188743773 'strpjTaskCreated
                Return 0
            Case 188743699 'strpjTaskCritical
                Return 0
            Case 188743763 'strpjTaskCV
                Return 0
            Case 188743945 'strpjTaskDate1
                Return 0
            Case 188743946 'strpjTaskDate2
                Return 0
            Case 188743947 'strpjTaskDate3
                Return 0
            Case 188743948 'strpjTaskDate4
                Return 0
            Case 188743949 'strpjTaskDate5
                Return 0
            Case 188743950 'strpjTaskDate6
                Return 0
            Case 188743951 'strpjTaskDate7
                Return 0
            Case 188743952 'strpjTaskDate8
                Return 0
            Case 188743953 'strpjTaskDate9
                Return 0
            Case 188743954 'strpjTaskDate10
                Return 0
            Case 188744117 'strpjTaskDeadline
                Return 0
            ' This ID is listed again further down. Select Case takes the first matching Case, and
            ' both return 0.
            Case 188743700 'strpjTaskDelay
                Return 0
            Case 188743709 'strpjTaskDuration
                Return 0
            Case 188743783 'strpjTaskDuration1
                Return 0
            Case 188744083 'strpjTaskDuration1Estimated
                Return 0
            Case 188743784 'strpjTaskDuration2
                Return 0
            Case 188744084 'strpjTaskDuration2Estimated
                Return 0
            Case 188743785 'strpjTaskDuration3
                Return 0
            Case 188744085 'strpjTaskDuration3Estimated
                Return 0
            Case 188743955 'strpjTaskDuration4
                Return 0
            Case 188744086 'strpjTaskDuration4Estimated
                Return 0
            Case 188743956 'strpjTaskDuration5
                Return 0
            Case 188744087 'strpjTaskDuration5Estimated
                Return 0
            Case 188743957 'strpjTaskDuration6
                Return 0
            Case 188744088 'strpjTaskDuration6Estimated
                Return 0
            Case 188743958 'strpjTaskDuration7
                Return 0
            Case 188744089 'strpjTaskDuration7Estimated
                Return 0
            Case 188743959 'strpjTaskDuration8
                Return 0
            Case 188744090 'strpjTaskDuration8Estimated
                Return 0
            Case 188743960 'strpjTaskDuration9
                Return 0
            Case 188744091 'strpjTaskDuration9Estimated
                Return 0
            Case 188743961 'strpjTaskDuration10
                Return 0
            Case 188744092 'strpjTaskDuration10Estimated
                Return 0
            Case 188743710 'strpjTaskDurationVariance
                Return 0
            Case 188743718 'strpjTaskEarlyFinish
                Return 0
            Case 188743717 'strpjTaskEarlyStart
                Return 0
            Case 188743812 'strpjTaskEffortDriven
                Return 0
            Case 188744076 'strpjTaskEstimated
                Return 0
            Case 188743912 'strpjTaskExternalTask
                Return 0
            Case 188743716 'strpjTaskFinish
                Return 0
            Case 188743733 'strpjTaskFinish1
                Return 0
            Case 188743736 'strpjTaskFinish2
                Return 0
            Case 188743739 'strpjTaskFinish3
                Return 0
            Case 188743742 'strpjTaskFinish4
                Return 0
            Case 188743745 'strpjTaskFinish5
                Return 0
            Case 188743963 'strpjTaskFinish6
                Return 0
            Case 188743965 'strpjTaskFinish7
                Return 0
            Case 188743967 'strpjTaskFinish8
                Return 0
            Case 188743969 'strpjTaskFinish9
                Return 0
            Case 188743971 'strpjTaskFinish10
                Return 0
            Case 188744119 'strpjTaskFinishSlack
                Return 0
            Case 188743726 'strpjTaskFinishVariance
                Return 0
            Case 188743688 'strpjTaskFixedCost
                Return 0
            Case 188743880 'strpjTaskFixedCostAccrual
                Return 0
            Case 188743714 'strpjTaskFixedDuration
                Return 0
            Case 188743752 'strpjTaskFlag1
                Return 0
            Case 188743753 'strpjTaskFlag2
                Return 0
            Case 188743754 'strpjTaskFlag3
                Return 0
            Case 188743755 'strpjTaskFlag4
                Return 0
            Case 188743756 'strpjTaskFlag5
                Return 0
            Case 188743757 'strpjTaskFlag6
                Return 0
            Case 188743758 'strpjTaskFlag7
                Return 0
            Case 188743759 'strpjTaskFlag8
                Return 0
            Case 188743760 'strpjTaskFlag9
                Return 0
            Case 188743761 'strpjTaskFlag10
                Return 0
            Case 188743972 'strpjTaskFlag11
                Return 0
            Case 188743973 'strpjTaskFlag12
                Return 0
            Case 188743974 'strpjTaskFlag13
                Return 0
            Case 188743975 'strpjTaskFlag14
                Return 0
            Case 188743976 'strpjTaskFlag15
                Return 0
            Case 188743977 'strpjTaskFlag16
                Return 0
            Case 188743978 'strpjTaskFlag17
                Return 0
            Case 188743979 'strpjTaskFlag18
                Return 0
            Case 188743980 'strpjTaskFlag19
                Return 0
            Case 188743981 'strpjTaskFlag20
                Return 0
            Case 188743701 'strpjTaskFreeSlack
                Return 0
            Case 188744126 'strpjTaskGroupBySummary
                Return 0
            Case 188743789 'strpjTaskHideBar
                Return 0
            Case 188743897 'strpjTaskHyperlink
                Return 0
            Case 188743898 'strpjTaskHyperlinkAddress
                Return 0
            Case 188743900 'strpjTaskHyperlinkHref
                Return 0
            Case 188744132 'strpjTaskHyperlinkScreenTip
                Return 0
            Case 188743899 'strpjTaskHyperlinkSubAddress
                Return 0
            Case 188744079 'strpjTaskIgnoreResourceCalendar
                Return 0
            Case 188743703 'strpjTaskID
                Return 0
            Case 188744040 'strpjTaskIndex
                Return 0
            Case 188743885 'strpjTaskIndicators
                Return 0
            Case 188743904 'strpjTaskIsAssignment
                Return 0
            Case 188743720 'strpjTaskLateFinish
                Return 0
            Case 188743719 'strpjTaskLateStart
                Return 0
            Case 188743933 'strpjTaskLevelAssignments
                Return 0
            Case 188743932 'strpjTaskLevelCanSplit
                Return 0
            Case 188743700 'strpjTaskLevelDelay
                Return 0
            Case 188743778 'strpjTaskLinkedFields
                Return 0
            Case 188743751 'strpjTaskMarked
                Return 0
            Case 188743704 'strpjTaskMilestone
                Return 0
            Case 188743694 'strpjTaskName
                Return 0
            Case 188743695 'strpjTaskNotes
                Return 0
            Case 188743767 'strpjTaskNumber1
                Return 0
            Case 188743768 'strpjTaskNumber2
                Return 0
            Case 188743769 'strpjTaskNumber3
                Return 0
            Case 188743770 'strpjTaskNumber4
                Return 0
            Case 188743771 'strpjTaskNumber5
                Return 0
            Case 188743982 'strpjTaskNumber6
                Return 0
            Case 188743983 'strpjTaskNumber7
                Return 0
            Case 188743984 'strpjTaskNumber8
                Return 0
            Case 188743985 'strpjTaskNumber9
                Return 0
            Case 188743986 'strpjTaskNumber10
                Return 0
            Case 188743987 'strpjTaskNumber11
                Return 0
            Case 188743988 'strpjTaskNumber12
                Return 0
            Case 188743989 'strpjTaskNumber13
                Return 0
            Case 188743990 'strpjTaskNumber14
                Return 0
            Case 188743991 'strpjTaskNumber15
                Return 0
            Case 188743992 'strpjTaskNumber16
                Return 0
            Case 188743993 'strpjTaskNumber17
                Return 0
            Case 188743994 'strpjTaskNumber18
                Return 0
            Case 188743995 'strpjTaskNumber19
                Return 0
            Case 188743996 'strpjTaskNumber20
                Return 0
            Case 188743777 'strpjTaskObjects
                Return 0
            Case 188744096 'strpjTaskOutlineCode1
                Return 0
            Case 188744098 'strpjTaskOutlineCode2
                Return 0
            Case 188744100 'strpjTaskOutlineCode3
                Return 0
            Case 188744102 'strpjTaskOutlineCode4
                Return 0
            Case 188744104 'strpjTaskOutlineCode5
                Return 0
            Case 188744106 'strpjTaskOutlineCode6
                Return 0
            Case 188744108 'strpjTaskOutlineCode7
                Return 0
            Case 188744110 'strpjTaskOutlineCode8
                Return 0
            Case 188744112 'strpjTaskOutlineCode9
                Return 0
            Case 188744114 'strpjTaskOutlineCode10
                Return 0
            Case 188743782 'strpjTaskOutlineNumber
                Return 0
            Case 188743905 'strpjTaskOverallocated
                Return 0
            Case 188743848 'strpjTaskOvertimeCost
                Return 0
            Case 188743843 'strpjTaskOvertimeWork
                Return 0
            Case 188743712 'strpjTaskPercentComplete
                Return 0
            Case 188743713 'strpjTaskPercentWorkComplete
                Return 0
            Case 188743727 'strpjTaskPredecessors
                Return 0
            Case 188744050 'strpjTaskPreleveledFinish
                Return 0
            Case 188744049 'strpjTaskPreleveledStart
                Return 0
            Case 188743705 'strpjTaskPriority
                Return 0
            Case 188743764 'strpjTaskProject
                Return 0
            Case 188743809 'strpjTaskRecurring
                Return 0
            Case 188743846 'strpjTaskRegularWork
                Return 0
            Case 188743690 'strpjTaskRemainingCost
                Return 0
            Case 188743711 'strpjTaskRemainingDuration
                Return 0
            Case 188743850 'strpjTaskRemainingOvertimeCost
                Return 0
            Case 188743845 'strpjTaskRemainingOvertimeWork
                Return 0
            Case 188743684 'strpjTaskRemainingWork
                ' One of only two non-zero keys, so sorting places this field after Work.
                Return 2
            Case 188743793 'strpjTaskResourceGroup
                Return 0
            Case 188743730 'strpjTaskResourceInitials
                Return 0
            Case 188743729 'strpjTaskResourceNames
                Return 0
            Case 188744029 'strpjTaskResourcePhonetics
                Return 0
            Case 188744131 'strpjTaskResourceType
                Return 0
            Case 188743930 'strpjTaskResponsePending
                Return 0
            Case 188743779 'strpjTaskResume
                Return 0
            Case 188743781 'strpjTaskResumeNoEarlierThan
                Return 0
            Case 188743762 'strpjTaskRollup
                Return 0
            Case 188743774 'strpjTaskSheetNotes
                Return 0
            Case 188743715 'strpjTaskStart
                Return 0
            Case 188743732 'strpjTaskStart1
                Return 0
            Case 188743735 'strpjTaskStart2
                Return 0
            Case 188743738 'strpjTaskStart3
                Return 0
            Case 188743741 'strpjTaskStart4
                Return 0
            Case 188743744 'strpjTaskStart5
                Return 0
            Case 188743962 'strpjTaskStart6
                Return 0
            Case 188743964 'strpjTaskStart7
                Return 0
            Case 188743966 'strpjTaskStart8
                Return 0
            Case 188743968 'strpjTaskStart9
                Return 0
            Case 188743970 'strpjTaskStart10
                Return 0
            Case 188744118 'strpjTaskStartSlack
                Return 0
            Case 188743725 'strpjTaskStartVariance
                Return 0
            Case 188743780 'strpjTaskStop
                Return 0
            Case 188743706 'strpjTaskSubproject
                Return 0
            Case 188743926 'strpjTaskSubprojectReadOnly
                Return 0
            Case 188743728 'strpjTaskSuccessors
                Return 0
            Case 188743772 'strpjTaskSummary
                Return 0
            Case 188743693 'strpjTaskSV
                Return 0
            Case 188743931 'strpjTaskTeamStatusPending
                Return 0
            Case 188743731 'strpjTaskText1
                Return 0
            Case 188743734 'strpjTaskText2
                Return 0
            Case 188743737 'strpjTaskText3
                Return 0
            Case 188743740 'strpjTaskText4
                Return 0
            Case 188743743 'strpjTaskText5
                Return 0
            Case 188743746 'strpjTaskText6
                Return 0
            Case 188743747 'strpjTaskText7
                Return 0
            Case 188743748 'strpjTaskText8
                Return 0
            Case 188743749 'strpjTaskText9
                Return 0
            Case 188743750 'strpjTaskText10
                Return 0
            Case 188743997 'strpjTaskText11
                Return 0
            Case 188743998 'strpjTaskText12
                Return 0
            Case 188743999 'strpjTaskText13
                Return 0
            Case 188744000 'strpjTaskText14
                Return 0
            Case 188744001 'strpjTaskText15
                Return 0
            Case 188744002 'strpjTaskText16
                Return 0
            Case 188744003 'strpjTaskText17
                Return 0
            Case 188744004 'strpjTaskText18
                Return 0
            Case 188744005 'strpjTaskText19
                Return 0
            Case 188744006 'strpjTaskText20
                Return 0
            Case 188744007 'strpjTaskText21
                Return 0
            Case 188744008 'strpjTaskText22
                Return 0
            Case 188744009 'strpjTaskText23
                Return 0
            Case 188744010 'strpjTaskText24
                Return 0
            Case 188744011 'strpjTaskText25
                Return 0
            Case 188744012 'strpjTaskText26
                Return 0
            Case 188744013 'strpjTaskText27
                Return 0
            Case 188744014 'strpjTaskText28
                Return 0
            Case 188744015 'strpjTaskText29
                Return 0
            Case 188744016 'strpjTaskText30
                Return 0
            Case 188743702 'strpjTaskTotalSlack
                Return 0
            Case 188743808 'strpjTaskType
                Return 0
            Case 188744121 'strpjTaskVAC
                Return 0
            Case 188743680 'strpjTaskWork
                Return 1
            Case 188743936 'strpjTaskWorkContour
                Return 0
            Case 188743683 'strpjTaskWorkVariance
                Return 0
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' Sorts the field-order list in place by GetMSPFieldSequenceID, over indexes 0 to Count - 1.
    ''' </summary>
    Private Function SortTaskFieldMappings() As Object
        QuickSortTaskFieldMappings(mvarTaskFieldMappingSequence, 0, mvarTaskFieldMappingSequence.Count - 1)
    End Function
    ''' <summary>
    ''' In-place quicksort that compares only the sort keys. The leftmost element is the pivot;
    ''' elements move into the hole it leaves, working from alternating ends, and the pivot's
    ''' Project field ID is written into the final hole. Equal keys can change their relative order.
    ''' Example: [Work, Text1, RemainingWork] has keys 1, 0, 2; Text1 fills slot 0 and the pivot
    ''' Work lands in slot 1, giving [Text1, Work, RemainingWork].
    ''' </summary>
    Private Function QuickSortTaskFieldMappings(ByRef sequence As ArrayList, ByVal left As Integer, ByVal right As Integer)
        Dim l As Integer
        Dim r As Integer
        Dim pivot_seq As Integer
        Dim pivot_msp As Integer

        l = left
        r = right
        ' Both the key and the field ID are saved because slot left gets overwritten during the
        ' partition.
        pivot_seq = GetMSPFieldSequenceID(sequence(left))
        pivot_msp = sequence(left)

        Do While left < right
            Do While (GetMSPFieldSequenceID(sequence(right)) >= pivot_seq) And (left < right)
                right -= 1
            Loop

            If left <> right Then
                sequence(left) = sequence(right)
                left += 1
            End If

            Do While (GetMSPFieldSequenceID(sequence(left)) <= pivot_seq) And (left < right)
                left += 1
            Loop

            If left <> right Then
                sequence(right) = sequence(left)
                right -= 1
            End If
        Loop

        sequence(left) = pivot_msp
        ' pivot_seq is reused to hold the pivot's final index, and left and right go back to the
        ' original bounds for the two recursive calls.
        pivot_seq = left
        left = l
        right = r


        If left < pivot_seq Then
            QuickSortTaskFieldMappings(sequence, left, pivot_seq - 1)
        End If

        If right > pivot_seq Then
            QuickSortTaskFieldMappings(sequence, pivot_seq + 1, right)
        End If
    End Function
    ''' <summary>
    ''' Appends type only when no equal name is already present, so the list never holds duplicates.
    ''' </summary>
    Public Function AddCQRecordType(ByVal type As String)
        Dim rt As String
        Dim found As Boolean = False
        For Each rt In mvarCQRecordTypes
            If rt = type Then found = True
        Next

        If Not found Then mvarCQRecordTypes.Add(type)
    End Function
    ''' <summary>
    ''' Replaces the list rather than clearing it, so an ArrayList obtained earlier from
    ''' CQRecordTypes keeps the old names.
    ''' </summary>
    Public Function ClearCQRecordTypes()
        mvarCQRecordTypes = New ArrayList
    End Function
    ''' <summary>
    ''' Joins the names, each followed by a space (e.g. "Defect Task "), then stores the result with
    ''' the same 255-character chunking and stale-chunk cleanup as WriteTaskFieldMappings. The space
    ''' after every name is how ReadCQRecordTypes finds where each one ends.
    ''' </summary>
    Public Function WriteCQRecordTypes()
        Dim rt As String
        Dim propindex As Integer
        Dim rtstring As String = ""
        Dim split As Boolean
        Dim splitstring As String

        For Each rt In mvarCQRecordTypes
            rtstring = rtstring & rt & " "
        Next

        propindex = 2
        If rtstring.Length <= 255 Then
            SetCustomProperty(PROJ_CQ_RECORD_TYPES, rtstring)
        Else
            split = False
            SetCustomProperty(PROJ_CQ_RECORD_TYPES, Left(rtstring, 255))
            Do Until split = True
                ' Chunk propindex starts at character 255 * (propindex - 1) + 1.
                splitstring = Mid(rtstring, (255 * (propindex - 1)) + 1, 255)
                If splitstring Is "" Then
                    split = True
                Else
                    SetCustomProperty(PROJ_CQ_RECORD_TYPES & propindex, splitstring)
                    propindex += 1
                End If
            Loop
        End If

        ' Removes the parts left over from a longer list, as WriteTaskFieldMappings does; the error
        ' from the first missing part ends the loop.
        On Error GoTo errclear
        Dim oProperties As Object = mvarProject.CustomDocumentProperties()
        Do
            oProperties(PROJ_CQ_RECORD_TYPES & propindex).Delete()
            propindex += 1
        Loop

errclear:
    End Function
    ''' <summary>
    ''' Rebuilds the space-terminated list from the base property and its numbered continuations,
    ''' then adds each name through AddCQRecordType. Example: in "Defect Task " the spaces at 7 and
    ''' 12 give "Defect" and "Task", and the next search, from 14, finds none and ends the loop. A
    ''' final name with no space after it is not read.
    ''' </summary>
    Public Function ReadCQRecordTypes()
        Dim rtstring As String
        Dim split As Boolean
        Dim nextstring As String
        Dim propindex As Integer

        'get the first part of the record type list
        rtstring = GetCustomString(PROJ_CQ_RECORD_TYPES)

        'if there are more strings, keep reading
        propindex = 2
        split = False
        Do Until split = True
            ' Stops at the first missing or empty chunk, matching the way WriteCQRecordTypes
            ' numbers chunks from 2.
            nextstring = GetCustomString(PROJ_CQ_RECORD_TYPES & propindex)
            If nextstring Is Nothing Then
                split = True
            Else
                rtstring = rtstring & nextstring
            End If
            propindex += 1
        Loop

        Dim nextrtpos As Integer
        Dim endreadfield As Boolean
        Dim rtype As String

        'rescue the record types from the string list
        'record types are terminated with a space, so extract until the next space
        If Not rtstring = Nothing Then
            nextrtpos = 1
            endreadfield = False
            ' An error on one name jumps to nextrecordtype, which moves past that space and skips
            ' just that name.
            On Error GoTo nextrecordtype
            Do Until endreadfield = True
                Dim rtpos As Integer
                ' The search starts just after the name's first character, so a one-letter name is
                ' still ended by the space that follows it.
                rtpos = InStr(nextrtpos + 1, rtstring, " ", CompareMethod.Text)
                If rtpos = 0 Then
                    endreadfield = True
                Else
                    rtype = Mid(rtstring, nextrtpos, rtpos - nextrtpos)
                    AddCQRecordType(rtype)
                End If
nextrecordtype:
                nextrtpos = rtpos + 1
            Loop
        End If
    End Function
    ''' <summary>
    ''' Appends the eleven default Project fields to the default list in a fixed order, starting
    ''' with Name and Work, then copies indexes 0–10 of that list to the end of the field-order
    ''' list. AddTaskFieldMapping calls it when its default counter reaches exactly 11. A second
    ''' call would grow the default list to 22 entries but still copy only its first 11.
    ''' </summary>
    Public Function AddDefaultTaskFieldMappingSequence() As Boolean
        mvarDefaultTaskFieldMappingSequence.Add(188743694) 'strpjTaskName
        mvarDefaultTaskFieldMappingSequence.Add(188743680) 'strpjTaskWork
        mvarDefaultTaskFieldMappingSequence.Add(188743716) 'strpjTaskFinish
        mvarDefaultTaskFieldMappingSequence.Add(188743715) 'strpjTaskStart
        mvarDefaultTaskFieldMappingSequence.Add(188743709) 'strpjTaskDuration
        mvarDefaultTaskFieldMappingSequence.Add(188743684) 'strpjTaskRemainingWork
        mvarDefaultTaskFieldMappingSequence.Add(188743711) 'strpjTaskRemainingDuration
        mvarDefaultTaskFieldMappingSequence.Add(188743708) 'strpjTaskActualDuration
        mvarDefaultTaskFieldMappingSequence.Add(188743682) 'strpjTaskActualWork
        mvarDefaultTaskFieldMappingSequence.Add(188743721) 'strpjTaskActualStart
        mvarDefaultTaskFieldMappingSequence.Add(188743722) 'strpjTaskActualFinish

        ' Goes through the public properties, which return these same two lists.
        For i As Integer = 0 To 10
            TaskFieldMappingSequence.Add(DefaultTaskFieldMappingSequence(i))
        Next
        Return True
    End Function
End Class
