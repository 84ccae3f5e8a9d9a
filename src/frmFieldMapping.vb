''' <summary>
''' Edits the ProjectProxy's mappings between CQ record fields and MSP task fields, one CQ record
''' type at a time, and its parent/child setting on a second tab. Each change goes straight to the
''' proxy, and add and delete also persist through WriteTaskFieldMappings. The list view shows only
''' the mappings whose CQRecordType equals mvarCurrentCQRecordType, and choosing a record type in
''' the combo box rebuilds it. The constructor must fill the record types before the list view,
''' because the list filters on the type chosen there. Closing only hides the form, so its state
''' carries over if the same instance is shown again.
''' </summary>
Public Class frmFieldMapping

    Public Sub New(ByVal proxy As ProjectProxy)
        MyBase.New()
        
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Translate form contents
        I18N.InternationalizeForm(Me)

        'Add any initialization after the InitializeComponent() call
        mvarProjectProxy = proxy

        ' Setting these controls fires their changed-event handlers, and the handlers read the
        ' proxy, which is assigned on the line above.
        PopulateTextFields()
        PopulateCQRecordTypes()
        PopulateListViewData()
        PopulateParentChildData()
        btnHelp.Hide()
    End Sub

    Private mvarProjectProxy As ProjectProxy
    Private mvarValidCQFields As Hashtable
    Private mvarCurrentCQRecordType As String
    ''' <summary>
    ''' Set only by btnAdd_Click and never cleared, so once a mapping is added every later close
    ''' shows the refresh notice.
    ''' </summary>
    Private mvarAddedMapping As Boolean = False

    Private Sub PopulateTextFields()
        Me.Text = I18N.ResString("strMappingMenu")
        btnAdd.Text = I18N.ResString("strAdd")
        btnClose.Text = I18N.ResString("strClose")
        btnDelete.Text = I18N.ResString("strDelete")
        btnEdit.Text = I18N.ResString("strEdit")
        btnHelp.Text = I18N.ResString("strHelp")

        TabPage1.Text = I18N.ResString("strTaskFieldMapping")
        TabPage2.Text = I18N.ResString("strParentChildMapping")
        btnClose2.Text = I18N.ResString("strClose")
        lblParent.Text = I18N.ResString("strParentChildMappingParentField")
        chkEnableParentChild.Text = I18N.ResString("strParentChildMappingEnable")

        lblCQRecordType.Text = I18N.ResString("strMappingCQRecordTypeToModify")
    End Sub

    Private Sub PopulateListViewData()
        lvMappings.Columns.Clear()
        lvMappings.Items.Clear()

        lvMappings.View = View.Details
        lvMappings.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lvMappings.Sorting = SortOrder.Ascending
        lvMappings.AutoArrange = True
        lvMappings.LabelEdit = False
        lvMappings.AllowColumnReorder = False
        lvMappings.CheckBoxes = False
        lvMappings.FullRowSelect = True
        lvMappings.MultiSelect = False
        lvMappings.GridLines = True
        lvMappings.Scrollable = True

        ' Columns take 60%, 25% and 22% of the control width minus small margins; for a width of
        ' 400 that gives 235, 95 and 86 pixels.
        lvMappings.Columns.Add(I18N.ResString("strCQFieldHeader"), _
            Convert.ToInt32((lvMappings.Width * 0.6 - 5)), HorizontalAlignment.Left)
        lvMappings.Columns.Add(I18N.ResString("strMSPFieldHeader"), _
            Convert.ToInt32((lvMappings.Width * 0.25 - 5)), HorizontalAlignment.Left)
        lvMappings.Columns.Add(I18N.ResString("strPrecedenceHeader"), _
            Convert.ToInt32((lvMappings.Width * 0.22 - 2)), HorizontalAlignment.Left)

        Dim objItem As ListViewItem
        Dim strCQFieldName, strMSPFieldName, strPrecedence As String
        ' Keys are the item text, which the edit and delete handlers use again to find the
        ' mapping, and the filter keeps only the current record type. Precedence 0 shows as
        ' prompt-user, 1 as CQ wins, and any other value as MSP wins.
        For Each strCQFieldName In mvarProjectProxy.TaskFieldMappings.Keys
            If mvarProjectProxy.TaskFieldMappings.Item(strCQFieldName).CQRecordType = mvarCurrentCQRecordType Then
                objItem = New ListViewItem(strCQFieldName)
                strMSPFieldName = mvarProjectProxy.GetFieldName(mvarProjectProxy.TaskFieldMappings.Item(strCQFieldName).MSPField)
                If mvarProjectProxy.TaskFieldMappings.Item(strCQFieldName).Precedence = 0 Then
                    strPrecedence = I18N.ResString("strPromptUser")
                ElseIf mvarProjectProxy.TaskFieldMappings.Item(strCQFieldName).Precedence = 1 Then
                    strPrecedence = I18N.ResString("strClearQuest")
                Else
                    strPrecedence = I18N.ResString("strMSProject")
                End If
                objItem.SubItems.Add(strMSPFieldName)
                objItem.SubItems.Add(strPrecedence)
                lvMappings.Items.Add(objItem)
            End If
        Next
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' An error anywhere ends the handler with a message, and steps already done are not
        ' undone.
        On Error GoTo ErrHandler

        ' The dialog is given the current record type, so the new mapping always belongs to the
        ' type chosen in the combo box.
        Dim frmNewMapping As New frmCreateMapping(mvarProjectProxy, mvarCurrentCQRecordType)
        frmNewMapping.Text = I18N.ResString("strAddMapping")
        frmNewMapping.ShowDialog()

        If (frmNewMapping.Cancelled = False) Then
            ' These proxy calls run in order: add the mapping, label the MSP field "CQ " plus the
            ' CQ field name, set its valid values, then persist. If one fails, the earlier calls
            ' stay done and the list view is not updated.
            mvarProjectProxy.AddTaskFieldMapping(mvarCurrentCQRecordType, frmNewMapping.CQField, frmNewMapping.MSPField, frmNewMapping.Master, _
                                                 frmNewMapping.DType)
            mvarProjectProxy.SetFieldName(frmNewMapping.MSPField, "CQ " & frmNewMapping.CQField)
            mvarProjectProxy.SetValidFieldValues(mvarCurrentCQRecordType, frmNewMapping.MSPField)
            mvarProjectProxy.WriteTaskFieldMappings()

            Dim objItem As ListViewItem
            Dim strMSPFieldName, strPrecedence As String
            ' The precedence is read back from the stored mapping under the key
            ' "RecordType.Field", the same form used for the list item text.
            If mvarProjectProxy.GetTaskFieldMapping((mvarCurrentCQRecordType & "." & frmNewMapping.CQField)).Precedence = 0 Then
                strPrecedence = I18N.ResString("strPromptUser")
            ElseIf mvarProjectProxy.GetTaskFieldMapping((mvarCurrentCQRecordType & "." & frmNewMapping.CQField)).Precedence = 1 Then
                strPrecedence = I18N.ResString("strClearQuest")
            Else
                strPrecedence = I18N.ResString("strMSProject")
            End If

            strMSPFieldName = mvarProjectProxy.GetFieldName(frmNewMapping.MSPField)

            objItem = New ListViewItem(mvarCurrentCQRecordType & "." & frmNewMapping.CQField)
            objItem.SubItems.Add(strMSPFieldName)
            objItem.SubItems.Add(strPrecedence)

            lvMappings.Items.Add(objItem)

            mvarAddedMapping = True
        End If
' The normal path also falls through to this label, and there Err.Number is zero, so a message
' appears only after a real error.
ErrHandler:
        If Err.Number <> 0 Then
            MsgBox(I18N.ResStringFormatted("errGeneral", Err.Number, Err.Description), MsgBoxStyle.OkOnly, I18N.ResString("strAppName"))
        End If
    End Sub

    Private Sub PopulateParentChildData()
        ' The enabled flag is read before the combo box is filled. Setting SelectedItem fires
        ' cbxParent_SelectedIndexChanged, which copies the still-unchecked checkbox into the
        ' proxy, so the saved value is written back afterwards.
        Dim objCQReferenceFields As Hashtable = mvarProjectProxy.FindMappableCQReferenceFields(False)
        Dim bolEnabled As Boolean = mvarProjectProxy.ParentChildMappingEnabled
        Dim strFieldName As String

        ' The leading blank entry lets the user choose no parent field, and the change handlers
        ' then keep parent/child mapping turned off.
        cbxParent.Items.Add("")
        For Each strFieldName In objCQReferenceFields.Keys
            cbxParent.Items.Add(strFieldName)
        Next
        cbxParent.SelectedItem = mvarProjectProxy.CQParentReferenceField
        mvarProjectProxy.ParentChildMappingEnabled = bolEnabled
        ' Setting Checked fires chkEnableParentChild_CheckedChanged, which checks for a parent
        ' field and persists the setting.
        chkEnableParentChild.Checked = bolEnabled
    End Sub


    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If lvMappings.SelectedItems.Count < 1 Then
            Beep()
            Exit Sub
        End If

        Dim objItem As ListViewItem
        Dim strCQFieldName, strMSPFieldName As String
        objItem = lvMappings.SelectedItems(0)

        If objItem IsNot Nothing Then
            strCQFieldName = objItem.SubItems(0).Text
            strMSPFieldName = objItem.SubItems(1).Text
            ' The item text is used directly as the key into TaskFieldMappings, in the same
            ' "RecordType.Field" form used when the list is built.
            Dim intCurrentPrecedence As Integer = mvarProjectProxy.TaskFieldMappings.Item(strCQFieldName).Precedence

            Dim frmEdit As New frmEditMapping(strCQFieldName, strMSPFieldName, intCurrentPrecedence)
            frmEdit.ShowDialog()

            If frmEdit.Cancelled = False Then
                Dim objFM As FieldMapping = mvarProjectProxy.GetTaskFieldMapping(strCQFieldName)
                ' If no radio button is checked, the existing precedence is kept.
                If frmEdit.rbtnAsk.Checked Then
                    objFM.Precedence = 0
                ElseIf frmEdit.rbtnCQ.Checked Then
                    objFM.Precedence = 1
                ElseIf frmEdit.rbtnMSP.Checked Then
                    objFM.Precedence = 2
                End If
                ' The mapping is replaced by removing it and adding it again with the new
                ' precedence, and its MSP field and data type are copied from the old entry.
                mvarProjectProxy.RemoveTaskFieldMapping(mvarCurrentCQRecordType, objFM.CQField, False)
                mvarProjectProxy.AddTaskFieldMapping(mvarCurrentCQRecordType, objFM.CQField, objFM.MSPField, objFM.Precedence, objFM.DataType)

                ' The same item object is taken out, its precedence text changed and added back,
                ' while its CQ and MSP columns stay the same.
                lvMappings.Items.Remove(objItem)

                If objFM.Precedence = 0 Then
                    objItem.SubItems(2).Text = I18N.ResString("strPromptUser")
                ElseIf objFM.Precedence = 1 Then
                    objItem.SubItems(2).Text = I18N.ResString("strClearQuest")
                Else
                    objItem.SubItems(2).Text = I18N.ResString("strMSProject")
                End If
                lvMappings.Items.Add(objItem)
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lvMappings.SelectedItems.Count < 1 Then
            Beep()
            Exit Sub
        End If

        Dim objItem As ListViewItem
        Dim strCQFieldName, strMSPFieldName As String
        objItem = lvMappings.SelectedItems(0)

        If objItem IsNot Nothing Then
            strCQFieldName = objItem.SubItems(0).Text
            strMSPFieldName = objItem.SubItems(1).Text

            ' Reserved CQ fields can't be deleted. The selection handler also disables the Delete
            ' button for them.
            If mvarProjectProxy.IsReservedCQField(strCQFieldName) Then
                MsgBox(I18N.ResStringFormatted("errUnableToDeleteMapping", strCQFieldName, strMSPFieldName), vbExclamation, I18N.ResString("strAppName"))
            Else
                If strCQFieldName IsNot Nothing Then
                    If MsgBox(I18N.ResStringFormatted("strConfirmMappingDeletion", strCQFieldName, strMSPFieldName), vbYesNo, I18N.ResString("strAppName")) = MsgBoxResult.Yes Then
                        Dim tfm As FieldMapping
                        ' Item text is "RecordType.Field". The loop finds the mapping whose record
                        ' type and field match it.
                        For Each tfm In mvarProjectProxy.TaskFieldMappings.Values
                            If (tfm.CQRecordType & "." & tfm.CQField) = strCQFieldName Then
                                Exit For
                            End If
                        Next
                        mvarProjectProxy.RemoveTaskFieldMapping(mvarCurrentCQRecordType, tfm.CQField, False)
                        ' Clears the "CQ ..." label that btnAdd_Click put on the MSP field, then
                        ' persists the smaller mapping set.
                        mvarProjectProxy.SetFieldName(tfm.MSPField, "")
                        mvarProjectProxy.WriteTaskFieldMappings()

                        lvMappings.Items.Remove(objItem)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If mvarAddedMapping Then 'if we've added mappings, warn the user to 
            'refresh
            MsgBox(I18N.ResString("strAddedMapping"), _
                   MsgBoxStyle.Information, I18N.ResString("strAppName"))

        End If
        ' Hide keeps the instance and its fields alive, unlike Close, which would dispose the
        ' form.
        Me.Hide()

    End Sub

    Private Sub btnClose2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose2.Click
        ' Both tabs have a close button, and this one shares the first button's behaviour,
        ' including the refresh notice.
        btnClose_Click(sender, e)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Help!")
    End Sub

    Private Sub chkEnableParentChild_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableParentChild.CheckedChanged
        mvarProjectProxy.ParentChildMappingEnabled = chkEnableParentChild.Checked
        ' Enabling without a parent field is undone at once. Setting Checked to False re-enters
        ' this handler, which then finds the flag off and persists it, so the write runs both in
        ' that call and in this one.
        If mvarProjectProxy.ParentChildMappingEnabled And mvarProjectProxy.CQParentReferenceField = "" Then
            mvarProjectProxy.ParentChildMappingEnabled = False
            chkEnableParentChild.Checked = False
            Beep()
        End If
        mvarProjectProxy.WriteParentChildMappings()
    End Sub

    Private Sub cbxParent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxParent.SelectedIndexChanged
        ' Selecting the blank entry leaves no parent field, and the check that follows then turns
        ' parent/child mapping off.
        mvarProjectProxy.CQParentReferenceField = cbxParent.SelectedItem
        chkEnableParentChild_CheckedChanged(sender, e)
    End Sub

    Private Sub PopulateCQRecordTypes()
        Dim objList As ArrayList = mvarProjectProxy.CQRecordTypes()
        Dim strRecTypeName As String
        ' Sorting puts the combo box in alphabetical order, and index 0 becomes the first type
        ' alphabetically; at least one record type must exist, or setting index 0 throws.
        objList.Sort()
        For Each strRecTypeName In objList
            cbxCQRecordType.Items.Add(strRecTypeName)
        Next
        ' This assignment fires cbxCQRecordType_SelectedIndexChanged, which already fills the list
        ' view; the constructor's later call rebuilds it again from scratch.
        cbxCQRecordType.SelectedIndex = 0
        mvarCurrentCQRecordType = cbxCQRecordType.SelectedItem
    End Sub

    Private Sub cbxCQRecordType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCQRecordType.SelectedIndexChanged
        mvarCurrentCQRecordType = cbxCQRecordType.SelectedItem
        ' The list view is rebuilt from the proxy instead of filtered in place, so it always
        ' reflects the proxy's current mappings.
        PopulateListViewData()
    End Sub

    Private Sub lvMappings_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles lvMappings.SelectedIndexChanged
        ' When the selection is cleared, SelectedItems(0) throws; Resume Next leaves objItem as
        ' Nothing, so the Delete button keeps its last state.
        On Error Resume Next
        Dim objItem As ListViewItem
        Dim strCQFieldName As String
        objItem = lvMappings.SelectedItems(0)

        If objItem IsNot Nothing Then
            strCQFieldName = objItem.SubItems(0).Text
            ' Keeps the Delete button in step with the reserved-field rule that btnDelete_Click
            ' enforces.
            If mvarProjectProxy.IsReservedCQField(strCQFieldName) Then
                btnDelete.Enabled = False
            Else
                btnDelete.Enabled = True
            End If

        End If
    End Sub

End Class
