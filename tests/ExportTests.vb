' ClearQuest > Export: each task with a record type and no record ID becomes a new record.
Public Class ExportTests
    ''' <summary>
    ''' Text2 holds the record type that marks a task for export, and Text1 receives the record ID
    ''' that export writes back; a broken link clears both, while a good link keeps both.
    ''' </summary>
    Private Const Text1 = MSProject.PjField.pjTaskText1, Text2 = MSProject.PjField.pjTaskText2

    ''' <summary>
    ''' First throws when no task has the name, so a misspelt name fails the test at once instead of
    ''' yielding Nothing; with duplicate names the earliest task in plan order is used.
    ''' </summary>
    Private Shared Function Task(ByVal host As Host, ByVal name As String) As MSProject.Task
        Return host.Project.Tasks.First(Function(t) t.Name = name)
    End Function

    ' A linked plan whose named tasks get the record types given as name=type pairs.
    Private Shared Sub Typed(ByVal host As Host, ByVal ParamArray pairs() As String)
        ' The plan is linked before any type is written, so the link columns already exist when
        ' Text2 is set.
        host.Link()
        For Each p In pairs
            ' Split cuts at every '=', and the name is the text before the first one, so
            ' "=Activity" gives an empty name and types the task whose name is empty.
            Task(host, p.Split("="c)(0)).SetField(Text2, p.Split("="c)(1))
        Next
    End Sub

    <Fact>
    Public Sub ExportFromTheMenuCreatesAndLinksRecords()
        ' 130 characters is above the 125-character headline limit, so export has to cut this name
        ' and log that it did.
        Dim longName = New String("x"c, 130)
        ' The long-named task sits at level 2 under Release and is assigned to dave; Done is a
        ' milestone, one task has an empty name, and Plain gets no record type.
        Dim plan = "<plan revision=""1""><resources><resource name=""alice""/><resource name=""dave""/></resources><tasks>" &
            "<task name=""Release"" pjTaskStart=""2024-03-04 08:00:00"" pjTaskWork=""80h""><assignment resource=""alice""/></task>" &
            "<task name=""" & longName & """ level=""2""><assignment resource=""dave""/></task>" &
            "<task name=""Done"" milestone=""true""/><task name=""""/><task name=""Plain""/></tasks></plan>"
        Using host As New Host(plan)
            ' Plain is left untyped. Done and the unnamed task are typed, but the saved-plan
            ' checks below show that neither gets a record ID.
            Typed(host, "Release=Activity", longName & "=Activity", "Done=Activity", "=Activity")
            Dim props = host.Project.CustomDocumentProperties
            ' The property is deleted and added again rather than edited; "Parent,1" names Parent
            ' as the reference field with mapping on, in the same form as the ",0" that Link
            ' writes for none and off.
            props.Item("ClearQuestIntegrationData:ParentChildMapping").Delete()
            props.Add("ClearQuestIntegrationData:ParentChildMapping", False, Office.MsoDocProperties.msoPropertyTypeString, "Parent,1")
            Dim log = ""
            ' The steps answer the forms in the order they appear: the progress form, then the
            ' user-mapping form, then the closing message box.
            Dim seen = host.Click("ClearQuestExport", DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f)),
                Function(f)
                    ' dave is no user; alice is a resource already, so only bob is offered.
                    Dim users = CType(DialogDriver.Find(f, "lbxUsers"), ListBox)
                    Assert.Equal({"bob"}, users.Items.Cast(Of String)())
                    ' Mapping dave to bob is why the long-named task's record has bob as its Owner
                    ' and why the saved assignment is renamed to bob.
                    users.SelectedIndex = 0
                    Return DialogDriver.Click("btnMapUser")(f)
                End Function,
                DialogDriver.Answer(DialogResult.OK)).Seen
            ' seen(2) is the third form shown, the closing message box that follows the progress
            ' and user-mapping forms.
            Assert.Contains("links to them are kept only when the plan is saved", seen(2))

            Dim records = host.Records("Activity")
            ' Records is keyed by record ID, and Release's Text1 holds the ID that export wrote
            ' back; the record's value elements become a field-to-text dictionary.
            Dim release = records(Task(host, "Release").GetField(Text1)).Elements("value").ToDictionary(Function(v) v.@field, Function(v) v.Value)
            Assert.Equal("Release", release("Headline"))
            Assert.Equal("alice", release("Owner"))
            ' The start date is stored in the yyyy-MM-dd HH:mm:ss form that the push test below
            ' checks, and the work value passes through as its text.
            Assert.Equal("2024-03-04 08:00:00", release("am_planned_start_date"))
            Assert.Equal("80h", release("am_planned_work"))
            Dim child = records(Task(host, longName).GetField(Text1))
            ' The 130 x's arrive as 125, the first 125 characters of the name.
            Assert.Equal(New String("x"c, 125), child.Elements("value").First(Function(v) v.@field = "Headline").Value)
            Assert.Equal("bob", child.Elements("value").First(Function(v) v.@field = "Owner").Value)
            ' With parent-child mapping on, the level-2 task's Parent field receives the record ID
            ' of Release, the task above it.
            Assert.Equal(Task(host, "Release").GetField(Text1), child.Elements("value").First(Function(v) v.@field = "Parent").Value)
            ' The sample database already holds two Activity records, as the tests that export
            ' none still count two, so four means exactly two new records: Release and the
            ' long-named task.
            Assert.Equal(4, records.Count)
            Assert.Contains("longer than 125 characters", log)
            Assert.Contains("changed to ""bob"" in field Owner", log)

            ' The plan was saved with the links, the packed checksums and the renamed resource.
            Dim saved = XDocument.Load(host.PlanPath).Descendants("task").ToList()
            ' saved(0) is Release, the first task in the file.
            Assert.Equal(Task(host, "Release").GetField(Text1), saved(0).@pjTaskText1)
            ' Text3 packs a CRC-32 of the owner's name and a parent value; Release has no parent
            ' record, so the parent value is 0. Only the prefix is checked.
            Assert.StartsWith("owner=" & CQMSPInt.CRC.GenCrc32("alice") & " parent=0 ", saved(0).@pjTaskText3)
            ' The long-named task's owner checksum is computed from bob, the name that dave was
            ' mapped to, not from dave.
            Assert.StartsWith("owner=" & CQMSPInt.CRC.GenCrc32("bob") & " ", saved(1).@pjTaskText3)
            Assert.Equal("bob", saved(1).Element("assignment").@resource)
            ' Done, the unnamed task and Plain are saved without a link.
            Assert.True(saved.Skip(2).All(Function(t) t.@pjTaskText1 Is Nothing))
        End Using
    End Sub

    ''' <summary>
    ''' Expected texts are built from the same resource strings the add-in formats, so these
    ''' assertions follow the wording wherever it is defined.
    ''' </summary>
    Private Shared Function Msg(ByVal name As String, ByVal ParamArray inserts() As Object) As String
        Return CQMSPInt.I18N.ResStringFormatted(name, inserts)
    End Function

    <Fact>
    Public Sub RequiredFieldsAreFilledInThroughTheFormOrSkipTheRecordType()
        ' Activity is given a required field too, so both answers come in one run.
        Dim db = Host.Sample()
        ' Only the Priority field whose parent is the Activity record type is marked required.
        db.Descendants("field").First(Function(f) f.Parent.@name = "Activity" AndAlso f.@name = "Priority").SetAttributeValue("required", "true")
        Using host As New Host(Host.Plan("A", "B", "C"), db)
            ' A is a Task, while B and C are both Activities, so the Activity question can be
            ' asked only once for the two of them.
            Typed(host, "A=Task", "B=Activity", "C=Activity")
            Dim log = ""
            ' The answers are, in order: Yes to fill in Task's required fields, the fill-in form
            ' for A, No for Activity, and OK to the closing message.
            Dim seen = host.Click("ClearQuestExport", DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f)),
                DialogDriver.Answer(DialogResult.Yes),
                Function(f)
                    ' The form opens with the task name already filled in as the headline.
                    Assert.Equal("A", DialogDriver.Find(f, "txt_Headline").Text)
                    ' Category is typed in before OK; the record below shows it stored second,
                    ' after Headline.
                    DialogDriver.Find(f, "txt_Category").Text = "Design"
                    Return DialogDriver.Click("btnOK")(f)
                End Function,
                DialogDriver.Answer(DialogResult.No),
                DialogDriver.Answer(DialogResult.OK)).Seen
            ' Asked once for Task and once for Activity, not again for C.
            Assert.Equal({Msg("strEntityHasRequiredFields", "Task"), Msg("strEntityHasRequiredFields", "Activity")},
                seen.Where(Function(s) s.Contains("required")).Select(Function(s) s.Substring(s.IndexOf(" ") + 1)))

            Dim record = host.Records("Task")(Task(host, "A").GetField(Text1))
            Assert.Equal({"Headline=A", "Category=Design"}, record.Elements("value").Select(Function(v) v.@field & "=" & v.Value).Take(2).ToArray())
            ' A has no assignment and no parent, so both packed checksums are 0.
            Assert.StartsWith("owner=0 parent=0 ", Task(host, "A").GetField(MSProject.PjField.pjTaskText3))
            Assert.Contains(Msg("strExportSkipped", "B", "Activity"), log)
            Assert.Contains(Msg("strExportSkipped", "C", "Activity"), log)
            ' Skipped tasks get no record ID; the concatenation is empty only when both Text1
            ' values are empty.
            Assert.Equal("", Task(host, "B").GetField(Text1) & Task(host, "C").GetField(Text1))
            ' The count is still the two Activity records the sample already had, so neither B nor
            ' C created one.
            Assert.Equal(2, host.Records("Activity").Count)
        End Using
    End Sub

    <Fact>
    Public Sub ABrokenLinkIsRemovedAndAGoodOneKept()
        Using host As New Host(Host.Plan("A", "B"))
            Typed(host, "A=Activity", "B=Activity")
            Dim log = ""
            ' The tasks are linked after they were found for export and before Start.
            host.Click("ClearQuestExport", DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f),
                Sub(f)
                    ' SAMPL00000099 has no record in the sample, whereas SAMPL00000004 is an
                    ' existing Activity record, the one that ImportTests links task A to.
                    Task(host, "A").SetField(Text1, "SAMPL00000099")
                    Task(host, "B").SetField(Text1, "SAMPL00000004")
                End Sub))
            ' The log holds exactly these two messages, in task order, with nothing else, so no
            ' record was created in this run.
            Assert.Equal(Msg("strExportTaskAlreadyLinkedBroken", "A", "SAMPL00000099") & Msg("strExportTaskAlreadyLinked", "B", "SAMPL00000004"), log)
            ' The broken link clears both the ID and the type, so A is no longer a candidate for
            ' export.
            Assert.Equal("", Task(host, "A").GetField(Text1) & Task(host, "A").GetField(Text2))
            Assert.Equal("SAMPL00000004Activity", Task(host, "B").GetField(Text1) & Task(host, "B").GetField(Text2))
            ' Neither task added a record; the sample's two Activity records remain.
            Assert.Equal(2, host.Records("Activity").Count)

            ' Nothing is left to export: a message, and no progress dialog.
            Dim seen = host.Click("ClearQuestExport", DialogDriver.Answer(DialogResult.OK)).Seen
            ' The only form shown is the message box.
            Assert.Equal({"MessageBoxForm: " & Msg("strExportNoTasksToExport")}, seen)
        End Using
    End Sub

    <Fact>
    Public Sub PushToCQSendsDatesInOneFormAndCutsLongNames()
        Using host As New Host(Host.Plan("A"))
            Typed(host, "A=Activity")
            ' The proxies are built directly, without clicking a menu, so PushToCQ can be driven
            ' one field at a time against a single entity.
            Dim proxy As New CQMSPInt.ProjectProxy(host.Project)
            Dim tp As New CQMSPInt.TaskProxy(Task(host, "A"), proxy)
            ' BuildEntity has to succeed before tp.Entity is used by push.
            Assert.True(tp.BuildEntity())
            Dim frm As New CQMSPInt.frmProgress
            ' push writes value into the plan field, sets the record field to before, pushes, and
            ' checks that the entity now holds fp.CQValue. A non-empty before value shows that an
            ' old value gets overwritten, as in the NA case, where "2024-01-01 00:00:00" becomes
            ' "".
            Dim push = Function(field As MSProject.PjField, cqField As String, type As VariantType, value As String, before As String) As String
                           tp.Task.SetField(field, value)
                           tp.Entity.SetFieldValue(cqField, before)
                           Dim fp As New CQMSPInt.FieldProxy(tp) With {.MSPFieldID = field, .CQFieldID = cqField, .DataType = type, .ProjectProxy = proxy, .CQValue = before}
                           fp.PushToCQ(frm)
                           Assert.Equal(fp.CQValue, tp.Entity.GetFieldValue(cqField).GetValue())
                           Return fp.CQValue
                       End Function
            ' Any date text goes as yyyy-MM-dd HH:mm:ss; an empty date (NA) empties the field.
            Assert.Equal("2024-03-04 14:05:00", push(MSProject.PjField.pjTaskText6, "am_planned_end_date", VariantType.Date, "2024-03-04T14:05", ""))
            Assert.Equal("", push(MSProject.PjField.pjTaskStart, "am_planned_start_date", VariantType.Date, "NA", "2024-01-01 00:00:00"))

            ' A name of 125 characters goes whole; a longer one is cut to 125, with a log line.
            Dim tooLong = CQMSPInt.I18N.ResString("errTaskNameTooLong")
            ' frm is reused for every push, so its log builds up; it must lack the message after
            ' the 125-character push and contain it after the 126-character one.
            Assert.Equal(125, push(MSProject.PjField.pjTaskName, "Headline", VariantType.String, New String("n"c, 125), "").Length)
            Assert.DoesNotContain(tooLong, DialogDriver.LogOf(frm))
            Assert.Equal(New String("m"c, 125), push(MSProject.PjField.pjTaskName, "Headline", VariantType.String, New String("m"c, 126), ""))
            Assert.Contains(tooLong, DialogDriver.LogOf(frm))
        End Using
    End Sub
End Class
