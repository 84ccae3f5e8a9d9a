' Stand-in for the ClearQuest API library (ClearQuestOleServer): sessions, record types, records,
' field values and queries, working on the database file that ClearQuestDatabase.vb reads and
' writes. Only the members the add-in calls are here. Errors are raised as exceptions, which
' the add-in's On Error handlers see as Err.Description.

Imports System.Globalization

Namespace ClearQuestOleServer

    Public Class OAdDBDescription
        Private ReadOnly mName As String

        Friend Sub New(ByVal name As String)
            mName = name
        End Sub

        Public Function GetDatabaseName() As String
            Return mName
        End Function
    End Class

    Public Class OAdPackageRev
        Private ReadOnly mName As String
        Private ReadOnly mRevision As String
        Friend ReadOnly RecordTypes As New List(Of String)

        Friend Sub New(ByVal name As String, ByVal revision As String)
            mName = name
            mRevision = revision
        End Sub

        Public ReadOnly Property PackageName() As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property RevString() As String
            Get
                Return mRevision
            End Get
        End Property
    End Class

    ' A record type.
    Public Class OAdEntityDef
        Friend ReadOnly Database As DatabaseFile
        Friend ReadOnly Fields As New List(Of FieldDef)
        Friend ReadOnly Actions As New List(Of ActionDef)
        ' The field whose value is the display name, or "" when the name is made from the db id.
        Friend ReadOnly DisplayNameField As String
        Private ReadOnly mName As String

        Friend Sub New(ByVal db As DatabaseFile, ByVal name As String, ByVal displayNameField As String)
            Database = db
            mName = name
            Me.DisplayNameField = If(displayNameField, "")
        End Sub

        Public Function GetName() As String
            Return mName
        End Function

        Public Function GetFieldDefNames() As String()
            Return Fields.Select(Function(f) f.Name).ToArray()
        End Function

        Public Function GetFieldDefType(ByVal fieldName As String) As Integer
            Return Field(fieldName).Type
        End Function

        Public Function GetFieldReferenceEntityDef(ByVal fieldName As String) As OAdEntityDef
            Dim f As FieldDef = Field(fieldName)
            If f.Reference = "" Then Throw New InvalidOperationException("Field " & fieldName & " of " & mName & " is not a reference field.")
            Return Database.FindEntityDef(f.Reference)
        End Function

        Public Function GetActionDefNames() As String()
            Return Actions.Select(Function(a) a.Name).ToArray()
        End Function

        Public Function GetActionDefType(ByVal actionName As String) As Integer
            Dim a As ActionDef = Actions.FirstOrDefault(Function(x) x.Name = actionName)
            If a Is Nothing Then Throw New InvalidOperationException("Record type " & mName & " has no action " & actionName & ".")
            Return a.Type
        End Function

        Friend Function FindField(ByVal fieldName As String) As FieldDef
            Return Fields.FirstOrDefault(Function(f) f.Name = fieldName)
        End Function

        ' Like FindField, but a missing field is an error.
        Friend Function Field(ByVal fieldName As String) As FieldDef
            Dim f As FieldDef = FindField(fieldName)
            If f Is Nothing Then Throw New InvalidOperationException("Record type " & mName & " has no field " & fieldName & ".")
            Return f
        End Function

        Friend Function HasAction(ByVal actionName As String, ByVal actionType As Integer) As Boolean
            Return Actions.Any(Function(a) a.Name = actionName And a.Type = actionType)
        End Function
    End Class

    Public Class OAdFieldInfo
        Private ReadOnly mValue As String

        Friend Sub New(ByVal value As String)
            mValue = value
        End Sub

        ' 2: the field has a value; 1: it is empty.
        Public Function GetValueStatus() As Integer
            ' Only 1 and 2 come from this stub; ClearQuest's value status also has 3, for a value
            ' that is not available to the session.
            Return If(mValue = "", 1, 2)
        End Function

        Public Function GetValue() As String
            Return mValue
        End Function
    End Class

    ' A record, stored or new. Changes are held until Commit and dropped by Revert.
    Public Class OAdEntity
        Private ReadOnly mSession As Session
        Private ReadOnly mDef As OAdEntityDef
        Private ReadOnly mDbId As Integer
        Private ReadOnly mNewName As String
        ' Nothing until a new entity is committed.
        Private mRecord As StoredRecord
        ' Nothing when the entity is not open for submit or modify.
        Private mEdits As Dictionary(Of String, String)

        ' An entity for a stored record.
        Friend Sub New(ByVal session As Session, ByVal record As StoredRecord)
            mSession = session
            mDef = session.Database.FindEntityDef(record.RecordType)
            mRecord = record
            mDbId = record.DbId
        End Sub

        ' A new entity, open for submit.
        Friend Sub New(ByVal session As Session, ByVal def As OAdEntityDef)
            mSession = session
            mDef = def
            mDbId = session.Database.NewDbId()
            mNewName = session.Database.Name & mDbId.ToString("D8", CultureInfo.InvariantCulture)
            mEdits = New Dictionary(Of String, String)
        End Sub

        Friend ReadOnly Property DbId() As Integer
            Get
                Return mDbId
            End Get
        End Property

        Friend ReadOnly Property Def() As OAdEntityDef
            Get
                Return mDef
            End Get
        End Property

        Friend ReadOnly Property Record() As StoredRecord
            Get
                Return mRecord
            End Get
        End Property

        Friend Sub OpenForEdit()
            If mRecord Is Nothing Then Throw New InvalidOperationException("Record " & GetDisplayName() & " is not in the database.")
            If mEdits IsNot Nothing Then Throw New InvalidOperationException("Record " & GetDisplayName() & " is already open for editing.")
            mEdits = New Dictionary(Of String, String)
        End Sub

        Public Function GetDisplayName() As String
            If mDef.DisplayNameField <> "" Then Return Value(mDef.DisplayNameField)
            If mRecord IsNot Nothing Then Return mRecord.Id
            Return mNewName
        End Function

        Public Function GetEntityDefName() As String
            Return mDef.GetName()
        End Function

        Public Function GetFieldValue(ByVal fieldName As String) As OAdFieldInfo
            mDef.Field(fieldName)
            Return New OAdFieldInfo(Value(fieldName))
        End Function

        ' The list of allowed values, or Nothing when the field has none.
        Public Function GetFieldChoiceList(ByVal fieldName As String) As Object
            Dim f As FieldDef = mDef.Field(fieldName)
            If f.Choices Is Nothing Then Return Nothing
            Return f.Choices.ToArray()
        End Function

        ' Returns "" when the value was taken, otherwise the reason it was not.
        Public Function SetFieldValue(ByVal fieldName As String, ByVal value As String) As String
            If mEdits Is Nothing Then Return "Record " & GetDisplayName() & " is not open for editing."
            Dim f As FieldDef = mDef.FindField(fieldName)
            If f Is Nothing Then Return "Record type " & mDef.GetName() & " has no field " & fieldName & "."
            Dim text As String = If(value, "")
            If text <> "" Then
                Select Case f.Type
                    Case 3
                        Dim n As Integer
                        If Not Integer.TryParse(text.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then
                            Return "Field " & fieldName & ": '" & text & "' is not an integer."
                        End If
                        text = n.ToString(CultureInfo.InvariantCulture)
                    Case 4
                        Dim d As Date
                        If Not TryParseDate(text, d) Then Return "Field " & fieldName & ": '" & text & "' is not a date."
                        text = d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                    Case 5, 6
                        Dim names As String() = text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToArray()
                        If f.Type = 5 And names.Length > 1 Then Return "Field " & fieldName & " takes one record."
                        For Each name As String In names
                            If mSession.Database.FindRecord(f.Reference, name) Is Nothing Then
                                Return "Field " & fieldName & ": there is no " & f.Reference & " record " & name & "."
                            End If
                        Next
                        text = String.Join(vbLf, names)
                End Select
                If f.Choices IsNot Nothing AndAlso Not f.Choices.Contains(text) Then
                    Return "Field " & fieldName & ": '" & text & "' is not one of " & String.Join(", ", f.Choices) & "."
                End If
            End If
            mEdits(fieldName) = text
            Return ""
        End Function

        ' Returns "" when every required field has a value, otherwise which ones are empty.
        Public Function Validate() As String
            Dim missing As String() = mDef.Fields.Where(Function(f) f.Required AndAlso Value(f.Name) = "").Select(Function(f) f.Name).ToArray()
            If missing.Length = 0 Then Return ""
            Return "Required fields of " & GetDisplayName() & " are empty: " & String.Join(", ", missing)
        End Function

        ' Stores the changes (a new entity becomes a record) and writes the database file.
        Public Sub Commit()
            ' Commit here is a Sub that reports every failure by throwing; ClearQuest's Commit
            ' returns a string that is empty on success and otherwise holds the reason the commit
            ' failed.
            If mEdits Is Nothing Then Throw New InvalidOperationException("Record " & GetDisplayName() & " is not open for editing.")
            Dim problems As String = Validate()
            If problems <> "" Then Throw New InvalidOperationException(problems)
            Dim id As String = GetDisplayName()
            Dim same As StoredRecord = mSession.Database.FindRecord(mDef.GetName(), id)
            If same IsNot Nothing AndAlso same IsNot mRecord Then
                Throw New InvalidOperationException("There is already a " & mDef.GetName() & " record " & id & ".")
            End If
            If mRecord Is Nothing Then
                mRecord = New StoredRecord()
                mRecord.RecordType = mDef.GetName()
                mRecord.DbId = mDbId
                mSession.Database.Records.Add(mRecord)
            End If
            mRecord.Id = id
            For Each kv As KeyValuePair(Of String, String) In mEdits
                If kv.Value = "" Then
                    mRecord.Values.Remove(kv.Key)
                Else
                    mRecord.Values(kv.Key) = kv.Value
                End If
            Next
            mEdits = Nothing
            mSession.Database.SaveRecord(mRecord, False)
        End Sub

        ' Drops the changes; a new entity is dropped altogether.
        Public Sub Revert()
            mEdits = Nothing
        End Sub

        ' Reads the record again from the database file, which other sessions may have written.
        Public Sub Reload()
            If mEdits IsNot Nothing Then Throw New InvalidOperationException("Record " & GetDisplayName() & " is open for editing.")
            If mRecord Is Nothing OrElse Not mSession.Database.ReloadRecord(mRecord) Then
                Throw New InvalidOperationException("Record " & GetDisplayName() & " is not in the database.")
            End If
        End Sub

        Friend Sub Deleted()
            mEdits = Nothing
            mRecord = Nothing
        End Sub

        Private Function Value(ByVal fieldName As String) As String
            Dim v As String = Nothing
            If mEdits IsNot Nothing AndAlso mEdits.TryGetValue(fieldName, v) Then Return v
            If mRecord IsNot Nothing Then Return mRecord.GetValue(fieldName)
            Return ""
        End Function

        Private Shared Function TryParseDate(ByVal text As String, ByRef d As Date) As Boolean
            If Date.TryParseExact(text, {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return True
            If Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return True
            Return Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        End Function
    End Class

    Public Class OAdQueryDef
        Friend ReadOnly EntityDef As OAdEntityDef
        Friend ReadOnly Columns As New List(Of String)
        Friend Filter As OAdQueryFilterNode

        Friend Sub New(ByVal def As OAdEntityDef)
            EntityDef = def
        End Sub

        ' Adds a result column; "id" is the record's display name.
        Public Sub BuildField(ByVal fieldName As String)
            CheckField(fieldName)
            Columns.Add(fieldName)
        End Sub

        ' 1: every filter must match; 2: any one of them. A query without filters gives every record.
        Public Function BuildFilterOperator(ByVal boolOperator As Integer) As OAdQueryFilterNode
            If boolOperator <> 1 And boolOperator <> 2 Then Throw New ArgumentException("Filter operator " & boolOperator & " is neither 1 (and) nor 2 (or).")
            If Filter IsNot Nothing Then Throw New InvalidOperationException("The query already has its filter operator.")
            Filter = New OAdQueryFilterNode(Me, boolOperator = 1)
            Return Filter
        End Function

        Friend Sub CheckField(ByVal fieldName As String)
            If fieldName <> "id" Then EntityDef.Field(fieldName)
        End Sub

        Friend Shared Function ColumnValue(ByVal record As StoredRecord, ByVal fieldName As String) As String
            If fieldName = "id" Then Return record.Id
            Return record.GetValue(fieldName)
        End Function

        Friend Function Matches(ByVal record As StoredRecord) As Boolean
            Return record.RecordType = EntityDef.GetName() AndAlso (Filter Is Nothing OrElse Filter.Matches(record))
        End Function
    End Class

    Public Class OAdQueryFilterNode
        Private ReadOnly mQuery As OAdQueryDef
        Private ReadOnly mAll As Boolean
        Private ReadOnly mConditions As New List(Of KeyValuePair(Of String, String))

        Friend Sub New(ByVal query As OAdQueryDef, ByVal all As Boolean)
            mQuery = query
            mAll = all
        End Sub

        ' Comparison 1: the field equals the value.
        Public Sub BuildFilter(ByVal fieldName As String, ByVal comparison As Integer, ByVal value As Object)
            mQuery.CheckField(fieldName)
            ' Only equality is supported; ClearQuest's BuildFilter also takes other comparison
            ' operators, such as not equal, less than, greater than, like and is null.
            If comparison <> 1 Then Throw New NotSupportedException("Filter comparison " & comparison & ": only 1 (equal) is supported.")
            mConditions.Add(New KeyValuePair(Of String, String)(fieldName, If(CStr(value), "")))
        End Sub

        Friend Function Matches(ByVal record As StoredRecord) As Boolean
            If mConditions.Count = 0 Then Return True
            Dim test As Func(Of KeyValuePair(Of String, String), Boolean) = Function(c) OAdQueryDef.ColumnValue(record, c.Key) = c.Value
            Return If(mAll, mConditions.All(test), mConditions.Any(test))
        End Function
    End Class

    Public Class OAdResultSet
        Private ReadOnly mQuery As OAdQueryDef
        Private mRows As List(Of StoredRecord)
        Private mPosition As Integer

        Friend Sub New(ByVal query As OAdQueryDef)
            mQuery = query
        End Sub

        ' Runs the query and returns the number of rows; MoveNext then goes to the first row.
        Public Function Execute() As Integer
            mRows = mQuery.EntityDef.Database.Records.Where(Function(r) mQuery.Matches(r)).ToList()
            mPosition = -1
            Return mRows.Count
        End Function

        ' 1 while on a row, 2 past the last one.
        Public Function MoveNext() As Integer
            If mRows Is Nothing Then Throw New InvalidOperationException("The result set has not been executed.")
            If mPosition < mRows.Count Then mPosition += 1
            Return If(mPosition < mRows.Count, 1, 2)
        End Function

        ' Columns count from 1, in the order BuildField added them.
        Public Function GetColumnValue(ByVal column As Integer) As String
            If mRows Is Nothing OrElse mPosition < 0 OrElse mPosition >= mRows.Count Then
                Throw New InvalidOperationException("The result set is not on a row.")
            End If
            If column < 1 Or column > mQuery.Columns.Count Then Throw New ArgumentOutOfRangeException("column")
            Return OAdQueryDef.ColumnValue(mRows(mPosition), mQuery.Columns(column - 1))
        End Function
    End Class

    ' The query part of the session, as the add-in reaches it through CType(session, IOAdSession).
    Public Interface IOAdSession
        Function BuildQuery(ByVal entityDefName As String) As OAdQueryDef
        Function BuildResultSet(ByVal query As OAdQueryDef) As OAdResultSet
        Function GetEntity(ByVal entityDefName As String, ByVal displayName As String) As OAdEntity
    End Interface

    ' A logged-in session on the database file (see CCINTSVRLib.CQApplication.GetSession).
    Public Class Session
        Implements IOAdSession

        Friend ReadOnly Database As DatabaseFile
        Private ReadOnly mNameValues As New Dictionary(Of String, Object)

        Friend Sub New(ByVal db As DatabaseFile)
            Database = db
            For Each kv As KeyValuePair(Of String, String) In db.SessionValues
                mNameValues(kv.Key) = kv.Value
            Next
        End Sub

        ' Values the session keeps by name: "" for a name never set; setting Nothing removes it.
        Public Property NameValue(ByVal name As String) As Object
            Get
                Dim v As Object = Nothing
                If mNameValues.TryGetValue(name, v) Then Return v
                Return ""
            End Get
            Set(ByVal value As Object)
                If value Is Nothing Then
                    mNameValues.Remove(name)
                Else
                    mNameValues(name) = value
                End If
            End Set
        End Property

        ' Every value here is a string already, so there is no mode to change.
        Public Sub SetBasicReturnStringMode(ByVal mode As Integer)
        End Sub

        Public Sub OutputDebugString(ByVal text As String)
            ' Debug.WriteLine is compiled in only when this stub is built with the DEBUG symbol,
            ' so a release build of the stub writes nothing; ClearQuest's OutputDebugString passes
            ' the text to the Windows debug output.
            System.Diagnostics.Debug.WriteLine(text)
        End Sub

        Public Function GetSessionDatabase() As OAdDBDescription
            Return New OAdDBDescription(Database.Name)
        End Function

        Public Function GetEnabledPackageRevs() As OAdPackageRev()
            Return Database.Packages.ToArray()
        End Function

        Public Function GetEnabledEntityDefs(ByVal packageName As String, ByVal revision As String) As OAdEntityDef()
            Dim pkg As OAdPackageRev = Database.Packages.FirstOrDefault(Function(p) p.PackageName = packageName And p.RevString = revision)
            If pkg Is Nothing Then Throw New InvalidOperationException("Package " & packageName & " revision " & revision & " is not enabled.")
            Return pkg.RecordTypes.Select(Function(n) GetEntityDef(n)).ToArray()
        End Function

        Public Function GetEntityDef(ByVal entityDefName As String) As OAdEntityDef
            Dim def As OAdEntityDef = Database.FindEntityDef(entityDefName)
            If def Is Nothing Then Throw New InvalidOperationException("There is no record type " & entityDefName & ".")
            Return def
        End Function

        ' True when the record type has a submit action.
        Public Function CanSubmit(ByVal entityDefName As String) As Boolean
            Return GetEntityDef(entityDefName).Actions.Any(Function(a) a.Type = 1)
        End Function

        ' A new record, open for submit; it is stored by Commit.
        Public Function BuildEntity(ByVal entityDefName As String) As OAdEntity
            If Not CanSubmit(entityDefName) Then Throw New InvalidOperationException("Records of type " & entityDefName & " cannot be submitted.")
            Return New OAdEntity(Me, GetEntityDef(entityDefName))
        End Function

        ' The record with that display name (or, given a number, that db id); raises when there is none.
        Public Function GetEntity(ByVal entityDefName As String, ByVal displayName As String) As OAdEntity Implements IOAdSession.GetEntity
            GetEntityDef(entityDefName)
            Dim record As StoredRecord = Database.FindRecord(entityDefName, displayName)
            Dim dbid As Integer
            ' A numeric name that matches no display name is tried as a db id here; ClearQuest
            ' does that lookup in a separate method, GetEntityByDbId.
            If record Is Nothing AndAlso Integer.TryParse(displayName, NumberStyles.None, CultureInfo.InvariantCulture, dbid) Then
                record = Database.FindRecordByDbId(entityDefName, dbid)
            End If
            If record Is Nothing Then Throw New InvalidOperationException("There is no " & entityDefName & " record " & displayName & ".")
            Return New OAdEntity(Me, record)
        End Function

        ' Opens a stored record for the modify action named.
        Public Sub EditEntity(ByVal entity As OAdEntity, ByVal actionName As String)
            ' Only a modify action (type 2) is accepted here, whereas ClearQuest's EditEntity also
            ' runs other non-submit actions, such as a change-state action (type 3).
            CheckAction(entity, actionName, 2)
            entity.OpenForEdit()
        End Sub

        ' Deletes the record with the delete action named and writes the database file; a new,
        ' uncommitted entity is just dropped.
        Public Sub DeleteEntity(ByVal entity As OAdEntity, ByVal actionName As String)
            CheckAction(entity, actionName, 7)
            Dim record As StoredRecord = entity.Record
            entity.Deleted()
            If record IsNot Nothing AndAlso Database.Records.Remove(record) Then Database.SaveRecord(record, True)
        End Sub

        Public Function BuildQuery(ByVal entityDefName As String) As OAdQueryDef Implements IOAdSession.BuildQuery
            Return New OAdQueryDef(GetEntityDef(entityDefName))
        End Function

        Public Function BuildResultSet(ByVal query As OAdQueryDef) As OAdResultSet Implements IOAdSession.BuildResultSet
            Return New OAdResultSet(query)
        End Function

        Private Shared Sub CheckAction(ByVal entity As OAdEntity, ByVal actionName As String, ByVal actionType As Integer)
            If Not entity.Def.HasAction(actionName, actionType) Then
                Throw New InvalidOperationException("Record type " & entity.GetEntityDefName() & " has no action " & actionName & " of type " & actionType & ".")
            End If
        End Sub
    End Class

End Namespace
