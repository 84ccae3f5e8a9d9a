' Admin > Mapping: the field mapping dialog with its add, edit and delete dialogs and the
' parent-child tab, and the rules that offer the fields to map.
Public Class MappingTests

    ''' <summary>
    ''' One modal run of the mapping dialog. The Script handler drives the main dialog in three
    ''' posted steps: the first opens the create dialog through btnAdd, and the second opens the
    ''' edit dialog through btnEdit. The two functions after it fill in those dialogs, and the
    ''' closing message is answered with OK. Values are copied out to locals and asserted after
    ''' host.Click returns, because an assertion that fails inside a step is only rethrown on the
    ''' handler's next poll.
    ''' </summary>
    <Fact>
    Public Sub MappingAddsEditsAndDeletesMappingsAndWritesThem()
        Using host As New Host(Host.Plan("Design"))
            host.Link()
            Dim shown As String() = Nothing, cq As String() = Nothing, msp As String() = Nothing, edited As String() = Nothing
            ' Starts True, so the later Assert.False passes only if the step really ran and read a
            ' disabled Delete button.
            Dim deleteOnHeadline As Boolean = True
            Dim seen = host.Click("ClearQuestMapping",
                Script(Sub(f)
                           Dim types = CType(DialogDriver.Find(f, "cbxCQRecordType"), ComboBox)
                           Assert.Equal({"Activity", "Task"}, types.Items.Cast(Of String)())
                           ' Captured before the type is switched, so it holds the rows of
                           ' Activity, the first type listed.
                           shown = Rows(f)
                           types.SelectedItem = "Task"
                           ' Switching the type reloads the list view with that type's rows, which
                           ' number 11 for Task.
                           Assert.Equal(11, Rows(f).Count(Function(r) r.StartsWith("Task.")))
                           ' Switched back so that the create dialog and the Pick in the next step
                           ' work on Activity's rows.
                           types.SelectedItem = "Activity"
                           ' The step ends here, and Script does not post the next one until the
                           ' create dialog has been answered and this dialog is on top again.
                           Click(f, "btnAdd")
                       End Sub,
                       Sub(f)
                           Pick(f, "Activity.Headline")
                           ' Headline's row cannot be deleted, and the button's state is kept for
                           ' the Assert.False below.
                           deleteOnHeadline = DialogDriver.Find(f, "btnDelete").Enabled
                           Click(f, "btnEdit")
                       End Sub,
                       Sub(f)
                           ' Read after both sub-dialogs have returned, so the rows include the
                           ' new Priority mapping and Headline's changed precedence.
                           edited = Rows(f)
                           Click(f, "btnClose")
                       End Sub),
                Function(f)
                    Dim cqFields = CType(DialogDriver.Find(f, "lbxCQFields"), ListBox)
                    cq = cqFields.Items.Cast(Of String)().ToArray()
                    ' Priority is chosen before the Project list is read, so msp holds the fields
                    ' offered for a choice-list field: Text6 to Text30, as asserted below.
                    cqFields.SelectedItem = "Priority"
                    Dim mspFields = CType(DialogDriver.Find(f, "lbxMSPFields"), ListBox)
                    msp = mspFields.Items.Cast(Of String)().ToArray()
                    mspFields.SelectedItem = "Text7"
                    ' Project precedence is written as 2 in the saved mapping entry.
                    CType(DialogDriver.Find(f, "rbtnMSP"), RadioButton).Checked = True
                    Click(f, "btnOK")
                    ' Returns True, as Script does once its last step is posted.
                    Return True
                End Function,
                Function(f)
                    Assert.Equal("Activity.Headline", DialogDriver.Find(f, "lblCQField").Text)
                    ' Ask the user is written as precedence 0, against 2 for Project.
                    CType(DialogDriver.Find(f, "rbtnAsk"), RadioButton).Checked = True
                    Click(f, "btnOK")
                    Return True
                End Function,
                DialogDriver.Answer(DialogResult.OK)).Seen
            ' The first type's mappings: field, Project field name and precedence.
            Assert.Equal(11, shown.Length)
            ' Rows read as field|Project field|precedence label.
            Assert.Contains("Activity.Headline|Name|ClearQuest", shown)
            Assert.Contains("Activity.am_planned_start_date|Start|ClearQuest", shown)
            ' Unmapped string, integer and date fields; a choice list takes the free Text fields.
            Assert.Equal({"am_percent_complete", "Priority"}, cq.OrderBy(Function(s) s))
            ' Enumerable.Range(6, 25) yields 6 through 30, so the expected names are Text6 to
            ' Text30, 25 in all.
            Assert.Equal(Enumerable.Range(6, 25).Select(Function(n) "Text" & n).OrderBy(Function(s) s), msp.OrderBy(Function(s) s))
            Assert.False(deleteOnHeadline)
            Assert.Contains("Activity.Priority|Text7|Project", edited)
            Assert.Contains("Activity.Headline|Name|Ask the user", edited)
            ' Each seen entry starts with the form's name before a colon; the first three are the
            ' forms in the order they opened, and the fourth is the message shown after them.
            Assert.Equal({"frmFieldMapping", "frmCreateMapping", "frmEditMapping"}, seen.Take(3).Select(Function(s) s.Split(":"c)(0)))
            Assert.Contains("New mappings take effect", seen(3))
            ' Saving writes the mappings into the plan file that is loaded next.
            host.Project.SaveAs()
            Dim plan = XDocument.Load(host.PlanPath)
            ' Entries read Type.Field=id,precedence,1, so Priority carries Project (2) and
            ' Headline carries Ask the user (0).
            Assert.Contains("Activity.Priority=188743747,2,1", Host.Mappings(plan))
            Assert.Contains("Activity.Headline=188743694,0,1", Host.Mappings(plan))
            ' The two types have 11 rows each, giving 22 entries, and the new Priority mapping
            ' makes 23.
            Assert.Equal(23, Host.Mappings(plan).Length)
            ' Mapping the choice-list field named the Project custom field CQ Priority and gave it
            ' the record field's choices as its value list.
            Dim text7 = plan...<customField>.Single(Function(c) c.@field = "pjTaskText7")
            Assert.Equal("CQ Priority", text7.@name)
            Assert.Equal({"1-High", "2-Medium", "3-Low"}, text7.<value>.Select(Function(v) v.Value))

            ' Deleting asks first, then removes the mapping and the field's name.
            seen = host.Click("ClearQuestMapping",
                Script(Sub(f)
                           ' Priority is picked again so that Delete acts on the mapping added
                           ' above; DialogDriver.Answer(Yes) confirms the prompt.
                           Pick(f, "Activity.Priority")
                           Click(f, "btnDelete")
                       End Sub,
                       Sub(f)
                           ' The list is back to 11 Activity rows once the added one is removed.
                           edited = Rows(f)
                           Click(f, "btnClose")
                       End Sub),
                DialogDriver.Answer(DialogResult.Yes)).Seen
            ' seen(0) is the mapping dialog itself, so the confirmation is the second form seen.
            Assert.Equal("MessageBoxForm: Do you want to delete the mapping of Activity.Priority to Text7?", seen(1))
            Assert.Equal(11, edited.Length)
            Assert.DoesNotContain(edited, Function(r) r.StartsWith("Activity.Priority|"))
            ' Close returns the plan as an XDocument, which is read here to check that the
            ' deletion was written.
            plan = host.Close()
            Assert.DoesNotContain(Host.Mappings(plan), Function(m) m.StartsWith("Activity.Priority="))
            Assert.Equal(22, Host.Mappings(plan).Length)
            ' Deleting the mapping emptied Text7's name but left its custom field element in the
            ' plan.
            Assert.Equal("", plan...<customField>.Single(Function(c) c.@field = "pjTaskText7").@name)
        End Using
    End Sub

    ''' <summary>
    ''' The enable box on the parent-child tab stays ticked only once a parent reference field is
    ''' chosen. Closing from that tab writes both values as one plan property, and reopening the
    ''' dialog shows them again.
    ''' </summary>
    <Fact>
    Public Sub ParentChildTabWritesTheParentFieldAndSetting()
        Using host As New Host(Host.Plan("Design"))
            host.Link()
            Dim offered As String() = Nothing, shown As Object = Nothing
            Dim tickedAlone As Boolean = True, shownTicked As Boolean = False
            host.Click("ClearQuestMapping",
                Script(Sub(f)
                           CType(DialogDriver.Find(f, "tabs"), TabControl).SelectedIndex = 1
                           Dim parent = CType(DialogDriver.Find(f, "cbxParent"), ComboBox)
                           Dim enable = CType(DialogDriver.Find(f, "chkEnableParentChild"), CheckBox)
                           ' Read before anything is chosen, it holds a blank entry followed by
                           ' the one reference field offered.
                           offered = parent.Items.Cast(Of String)().ToArray()
                           enable.Checked = True
                           ' Ticking with the blank parent still selected does not stick, so
                           ' tickedAlone is asserted False.
                           tickedAlone = enable.Checked
                           parent.SelectedItem = "Parent"
                           ' Ticked again after a parent is chosen, and this time the tick holds.
                           enable.Checked = True
                           ' btnClose2 is the close button on the second tab.
                           Click(f, "btnClose2")
                       End Sub))
            Assert.Equal({"", "Parent"}, offered)
            Assert.False(tickedAlone)
            ' Opened again, the tab shows the setting written.
            host.Click("ClearQuestMapping",
                Script(Sub(f)
                           ' A second run of the dialog reads back what the first one wrote.
                           shown = CType(DialogDriver.Find(f, "cbxParent"), ComboBox).SelectedItem
                           shownTicked = CType(DialogDriver.Find(f, "chkEnableParentChild"), CheckBox).Checked
                           Click(f, "btnClose")
                       End Sub))
            Assert.Equal("Parent", shown)
            Assert.True(shownTicked)
            ' Written as the field name, then 1 for the ticked box, under a property whose name
            ' ends in :ParentChildMapping.
            Assert.Equal("Parent,1", host.Close()...<property>.Single(Function(p) p.@name.EndsWith(":ParentChildMapping")).@value)
        End Using
    End Sub

    <Fact>
    Public Sub FindMappableFieldsOnTheSampleSchema()
        Using host As New Host(Host.Plan("Design"))
            host.Link()
            ' A proxy over the linked project calls the finding methods without the dialog.
            Dim proxy As New CQMSPInt.ProjectProxy(host.Project)
            ' Reference fields in every linked type that point to a linked type: Owner points to users.
            Dim refs = proxy.FindMappableCQReferenceFields()
            ' Only Parent qualifies; the Hashtable maps each field name to a stored value, which
            ' is 5 for Parent.
            Assert.Equal({"Parent"}, refs.Keys.Cast(Of String)())
            Assert.Equal(5, CInt(refs("Parent")))
            ' Passing True finds no field on this schema.
            Assert.Equal(0, proxy.FindMappableCQReferenceFields(True).Count)
            ' Unmapped string (1), integer (3) and date (4) fields; a choice list gives 20.
            Dim task = proxy.FindMappableCQTaskFields("Task")
            ' Pairs sorts ordinally, so the capitalised names come before am_percent_complete.
            Assert.Equal({"Category=1", "Priority=20", "am_percent_complete=3"}, Pairs(task))
            ' Removing a mapping makes its field mappable again, so am_actual_end_date now appears
            ' for Activity as a date field (4).
            proxy.RemoveTaskFieldMapping("Activity", "am_actual_end_date")
            Assert.Equal({"Priority=20", "am_actual_end_date=4", "am_percent_complete=3"}, Pairs(proxy.FindMappableCQTaskFields("Activity")))
        End Using
    End Sub

    ''' <summary>
    ''' A mapping is keyed by record type and field, so the same field mapped under two types is
    ''' deleted and unnamed for one type alone.
    ''' </summary>
    <Fact>
    Public Sub AMappingIsFoundByItsRecordTypeAndField()
        Using host As New Host(Host.Plan("Design"))
            host.Link()
            ' Priority mapped for both types: deleting Task's clears Text8's name and leaves Text7's.
            Dim proxy As New CQMSPInt.ProjectProxy(host.Project)
            ' The same field is mapped under both types to different Project field ids, each is
            ' named CQ Priority, and all of it is written to the plan so that the dialog opened
            ' next loads it.
            proxy.AddTaskFieldMapping("Activity", "Priority", 188743747, 1, 1)
            proxy.AddTaskFieldMapping("Task", "Priority", 188743748, 1, 1)
            proxy.SetFieldName(188743747, "CQ Priority")
            proxy.SetFieldName(188743748, "CQ Priority")
            proxy.WriteTaskFieldMappings()
            host.Click("ClearQuestMapping",
                Script(Sub(f)
                           ' The list shows one type at a time, so Task is selected before its row
                           ' can be picked.
                           CType(DialogDriver.Find(f, "cbxCQRecordType"), ComboBox).SelectedItem = "Task"
                           Pick(f, "Task.Priority")
                           Click(f, "btnDelete")
                       End Sub,
                       Sub(f) Click(f, "btnClose")),
                DialogDriver.Answer(DialogResult.Yes))
            ' Only the Task mapping's Project field lost its name.
            Assert.Equal({"CQ Priority", ""}, {host.App.CustomFieldGetName(188743747), host.App.CustomFieldGetName(188743748)})
            ' A Project field mapped only for another type gets no value list.
            proxy = New CQMSPInt.ProjectProxy(host.Project)
            ' Cleared so that the Task mapping added next is the only one.
            proxy.TaskFieldMappings.Clear()
            proxy.AddTaskFieldMapping("Task", "Priority", 188743749, 1, 1)
            ' Asked for Activity, whose mappings do not include this field id, so no value list is
            ' written.
            proxy.SetValidFieldValues("Activity", 188743749)
            ' Uses Where rather than Single, so the check also holds when the plan has no such
            ' custom field.
            Assert.Empty(host.Close()...<customField>.Where(Function(c) c.@field = "pjTaskText9").<value>)
        End Using
    End Sub

    ''' <summary>
    ''' Lists a Hashtable as key=value strings in ordinal order, since a Hashtable's own key order
    ''' is not fixed; ordinal order puts upper case before lower case.
    ''' </summary>
    Private Shared Function Pairs(ByVal fields As Hashtable) As IEnumerable(Of String)
        Return fields.Keys.Cast(Of String)().Select(Function(k) k & "=" & CInt(fields(k))).OrderBy(Function(s) s, StringComparer.Ordinal)
    End Function

    ' The list view's rows as "field|Project field|precedence".
    Private Shared Function Rows(ByVal f As Form) As String()
        ' SubItems(1) and SubItems(2) hold the Project field and the precedence label.
        Return CType(DialogDriver.Find(f, "lvMappings"), ListView).Items.Cast(Of ListViewItem)().
            Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text).ToArray()
    End Function

    Private Shared Sub Pick(ByVal f As Form, ByVal key As String)
        ' First throws if no row has that text, which fails the step.
        CType(DialogDriver.Find(f, "lvMappings"), ListView).Items.Cast(Of ListViewItem)().First(Function(i) i.Text = key).Selected = True
    End Sub

    Private Shared Sub Click(ByVal f As Form, ByVal name As String)
        ' The named control must be a Button, or the cast throws.
        CType(DialogDriver.Find(f, name), Button).PerformClick()
    End Sub

    ' Runs the actions on the dialog one at a time. Each is posted rather than run in the step,
    ' since Mono's timer does not tick again inside its own tick: a dialog an action opens is then
    ' answered by the next steps, and the next action waits until this dialog is on top again.
    Private Shared Function Script(ByVal ParamArray actions() As Action(Of Form)) As Func(Of Form, Boolean)
        ' Captured by the returned closure, so these values persist between polls and are shared
        ' with the posted action.
        Dim index = 0, busy = False
        Dim failure As Exception = Nothing
        Return Function(f)
                   ' A step's failure is rethrown on the next poll, on the caller's side rather
                   ' than inside the posted delegate.
                   If failure IsNot Nothing Then Throw failure
                   ' While a posted step is still running, the dialog is reported as not finished.
                   If busy Then Return False
                   ' Under Mono a dialog closed by Hide leaves the form that opened it disabled.
                   f.Enabled = True
                   Dim act = actions(index)
                   ' The index advances before the post, so the return below reports the dialog
                   ' finished as soon as the last step is posted.
                   index += 1
                   busy = True
                   f.BeginInvoke(New MethodInvoker(Sub()
                                                       Try
                                                           act(f)
                                                       Catch ex As Exception
                                                           ' Rethrown by the next call; after the last action, closes the dialog.
                                                           failure = ex
                                                           If index = actions.Length Then f.DialogResult = DialogResult.Cancel
                                                       End Try
                                                       ' Cleared after success and failure alike, so the
                                                       ' next poll can either go on or rethrow.
                                                       busy = False
                                                   End Sub))
                   Return index = actions.Length
               End Function
    End Function
End Class
