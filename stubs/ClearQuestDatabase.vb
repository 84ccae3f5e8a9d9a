' Stand-in for the ClearQuest server: the database itself, kept in one XML file that the
' environment variable CQ_DATABASE names. A session reads it when it logs in (and one record
' again on Reload); committing or deleting a record writes that record into the file. Used by
' the ClearQuestOleServer and CCINTSVRLib stand-ins; not part of either real library.
'
' File format (root <database name="SAMPL">, children in any order):
'   <package name="AMWorkActivitySchedule" revision="1.0"> <member recordType="Activity"/> ... </package>
'   <recordType name="Activity" [displayNameField="login_name"]>
'     <field name="Owner" type="5" [required="true"] [reference="users"]> [<choice>text</choice> ...] </field>
'     <action name="submit" type="1"/>      (1 submit, 2 modify, 7 delete)
'   </recordType>
'   <family name="AMWorkActivitySchedule"> <member recordType="Activity"/> ... </family>
'   <sessionValue name="..." value="..."/>  (optional: a session name value present at login)
'   <records>
'     <record type="Activity" id="SAMPL00000004" dbid="4"> <value field="Headline">text</value> ... </record>
'   </records>
' Field types: 1 string, 3 integer, 4 date/time ("yyyy-MM-dd HH:mm:ss"), 5 reference and
' 6 reference list (display names of records of the referenced type, one per line).
' A record's id is its display name: the value of displayNameField when the record type names
' one (users: login_name), otherwise the database name and the db id in eight digits.

Imports System.IO

Namespace ClearQuestOleServer

    Friend Class FieldDef
        Friend Name As String
        Friend Type As Integer
        Friend Required As Boolean
        Friend Reference As String
        Friend Choices As List(Of String)
    End Class

    Friend Class ActionDef
        Friend Name As String
        Friend Type As Integer
    End Class

    Friend Class StoredRecord
        Friend RecordType As String
        Friend Id As String
        Friend DbId As Integer
        Friend ReadOnly Values As New Dictionary(Of String, String)

        Friend Function GetValue(ByVal field As String) As String
            Dim value As String = Nothing
            If Values.TryGetValue(field, value) Then Return value
            Return ""
        End Function
    End Class

    Friend Class DatabaseFile
        Friend ReadOnly Path As String
        Friend ReadOnly Name As String
        Friend ReadOnly Packages As New List(Of OAdPackageRev)
        Friend ReadOnly EntityDefs As New List(Of OAdEntityDef)
        Friend ReadOnly Families As New Dictionary(Of String, List(Of String))
        Friend ReadOnly SessionValues As New Dictionary(Of String, String)
        Friend ReadOnly Records As New List(Of StoredRecord)
        Private mNextDbId As Integer = 1

        Private Sub New(ByVal filePath As String)
            Path = filePath
            Dim root As XElement = XDocument.Load(filePath).Root
            Name = Attr(root, "name")

            For Each e As XElement In root.Elements("recordType")
                Dim def As New OAdEntityDef(Me, Attr(e, "name"), CStr(e.Attribute("displayNameField")))
                For Each f As XElement In e.Elements("field")
                    Dim fd As New FieldDef()
                    fd.Name = Attr(f, "name")
                    fd.Type = CInt(Attr(f, "type"))
                    fd.Required = (CStr(f.Attribute("required")) = "true")
                    fd.Reference = CStr(f.Attribute("reference"))
                    If f.Elements("choice").Any() Then
                        fd.Choices = f.Elements("choice").Select(Function(c) c.Value).ToList()
                    End If
                    If Not {1, 3, 4, 5, 6}.Contains(fd.Type) Then Throw Bad("field " & fd.Name & " has unknown type " & fd.Type)
                    If (fd.Type = 5 Or fd.Type = 6) = String.IsNullOrEmpty(fd.Reference) Then
                        Throw Bad("field " & fd.Name & ": reference fields (types 5 and 6), and only they, name a referenced record type")
                    End If
                    def.Fields.Add(fd)
                Next
                For Each a As XElement In e.Elements("action")
                    Dim ad As New ActionDef()
                    ad.Name = Attr(a, "name")
                    ad.Type = CInt(Attr(a, "type"))
                    def.Actions.Add(ad)
                Next
                EntityDefs.Add(def)
            Next
            For Each def As OAdEntityDef In EntityDefs
                For Each fd As FieldDef In def.Fields
                    If fd.Reference <> "" AndAlso FindEntityDef(fd.Reference) Is Nothing Then
                        Throw Bad("field " & def.GetName() & "." & fd.Name & " refers to unknown record type " & fd.Reference)
                    End If
                Next
            Next

            For Each e As XElement In root.Elements("package")
                Dim pkg As New OAdPackageRev(Attr(e, "name"), Attr(e, "revision"))
                pkg.RecordTypes.AddRange(Members(e))
                Packages.Add(pkg)
            Next
            For Each e As XElement In root.Elements("family")
                Families(Attr(e, "name")) = Members(e)
            Next
            For Each e As XElement In root.Elements("sessionValue")
                SessionValues(Attr(e, "name")) = CStr(e.Attribute("value"))
            Next

            Dim stored As XElement = root.Element("records")
            If stored IsNot Nothing Then
                For Each e As XElement In stored.Elements("record")
                    Dim r As New StoredRecord()
                    r.RecordType = Attr(e, "type")
                    r.Id = Attr(e, "id")
                    r.DbId = CInt(Attr(e, "dbid"))
                    If FindEntityDef(r.RecordType) Is Nothing Then Throw Bad("record " & r.Id & " has unknown type " & r.RecordType)
                    For Each v As XElement In e.Elements("value")
                        r.Values(Attr(v, "field")) = v.Value
                    Next
                    Records.Add(r)
                Next
            End If
        End Sub

        ' Reads the file that CQ_DATABASE names.
        Friend Shared Function Open() As DatabaseFile
            Dim filePath As String = Environment.GetEnvironmentVariable("CQ_DATABASE")
            If String.IsNullOrEmpty(filePath) Then
                Throw New InvalidOperationException("No ClearQuest database: the environment variable CQ_DATABASE is not set.")
            End If
            If Not File.Exists(filePath) Then
                Throw New InvalidOperationException("No ClearQuest database: the file " & filePath & " does not exist.")
            End If
            Return New DatabaseFile(filePath)
        End Function

        ' Writes one record (or its removal) into the file as it is now, so that what other
        ' sessions wrote since this one logged in stays.
        Friend Sub SaveRecord(ByVal r As StoredRecord, ByVal remove As Boolean)
            Dim doc As XDocument = XDocument.Load(Path)
            Dim stored As XElement = doc.Root.Element("records")
            If stored Is Nothing Then
                stored = New XElement("records")
                doc.Root.Add(stored)
            End If
            Dim old As XElement = stored.Elements("record").FirstOrDefault(Function(e) CInt(e.Attribute("dbid")) = r.DbId)
            If old IsNot Nothing Then old.Remove()
            If Not remove Then
                Dim e As New XElement("record", New XAttribute("type", r.RecordType), New XAttribute("id", r.Id), New XAttribute("dbid", r.DbId))
                For Each kv As KeyValuePair(Of String, String) In r.Values
                    e.Add(New XElement("value", New XAttribute("field", kv.Key), kv.Value))
                Next
                stored.Add(e)
            End If
            doc.Save(Path)
        End Sub

        ' Reads the record again from the file as it is now; False when it is no longer there.
        Friend Function ReloadRecord(ByVal r As StoredRecord) As Boolean
            Dim e As XElement = XDocument.Load(Path).Descendants("record").FirstOrDefault(Function(x) CInt(x.Attribute("dbid")) = r.DbId)
            If e Is Nothing Then
                Records.Remove(r)
                Return False
            End If
            r.Id = Attr(e, "id")
            r.Values.Clear()
            For Each v As XElement In e.Elements("value")
                r.Values(Attr(v, "field")) = v.Value
            Next
            If Not Records.Contains(r) Then Records.Add(r)
            Return True
        End Function

        ' A db id not used in this session nor in the file as it is now.
        Friend Function NewDbId() As Integer
            Dim inFile As Integer = XDocument.Load(Path).Descendants("record").Select(Function(e) CInt(e.Attribute("dbid"))).DefaultIfEmpty(0).Max()
            NewDbId = Math.Max(mNextDbId, inFile + 1)
            mNextDbId = NewDbId + 1
        End Function

        Friend Function FindEntityDef(ByVal name As String) As OAdEntityDef
            Return EntityDefs.FirstOrDefault(Function(d) d.GetName() = name)
        End Function

        ' Finds a record of the type by its display name.
        Friend Function FindRecord(ByVal recordType As String, ByVal id As String) As StoredRecord
            Return Records.FirstOrDefault(Function(r) r.RecordType = recordType And r.Id = id)
        End Function

        Friend Function FindRecordByDbId(ByVal recordType As String, ByVal dbid As Integer) As StoredRecord
            Return Records.FirstOrDefault(Function(r) r.RecordType = recordType And r.DbId = dbid)
        End Function

        Private Function Members(ByVal e As XElement) As List(Of String)
            Dim names As List(Of String) = e.Elements("member").Select(Function(m) Attr(m, "recordType")).ToList()
            For Each n As String In names
                If FindEntityDef(n) Is Nothing Then Throw Bad(Attr(e, "name") & " has unknown record type " & n)
            Next
            Return names
        End Function

        Private Shared Function Attr(ByVal e As XElement, ByVal name As String) As String
            Dim a As XAttribute = e.Attribute(name)
            If a Is Nothing Then Throw Bad("<" & e.Name.LocalName & "> has no attribute " & name)
            Return a.Value
        End Function

        Private Shared Function Bad(ByVal message As String) As Exception
            Return New InvalidDataException("ClearQuest database file: " & message)
        End Function
    End Class

End Namespace
