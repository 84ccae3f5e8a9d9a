Option Explicit On 
''' <summary>
''' Lets the user pick five free text task fields (Text1 to Text30) for tracking record data. Each
''' public slot field holds the chosen field ID, with 0 meaning unassigned; the caller reads them
''' after the dialog hides.
''' </summary>
Public Class frmSelectTaskColumns

    ''' <summary>
    ''' OK is enabled only when Selected holds at least this many fields, and moves into Selected
    ''' beep once it does.
    ''' </summary>
    Private Const NUM_REQUIRED_FIELDS As Integer = 5

    Private mvarApp As MSProject.Application
    '  Store SelectedData table in Dictionary of Task field IDs, keyed by field NAME
    '  format is lstTaskColumnsSelectedData.add(taskField.Name, taskField.ID)
    '  We need access by both ID and Name
    Private lstSelectedData As Hashtable
    '  Store AvailableData table in Dictionary of Task field IDs, keyed by option NAME
    '  We need access by both ID and Name
    Private lstAvailableData As Hashtable

    '  The IDs to assign to the CQ fields
    Public taskCQID As Integer
    Public taskCQType As Integer
    Public taskCQData As Integer
    Public taskCQData2 As Integer
    Public taskCQData3 As Integer

    Public Sub New(ByVal app As MSProject.Application)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mvarApp = app

        '  Push strings into UI
        I18N.InternationalizeForm(Me)

        PopulateTextFields()

        '  Force user to change the default settings (don't leave OK active)
        btnOK.Enabled = False

        '  Initialize the hashtables to hold the item NAME and item ID
        lstSelectedData = New Hashtable
        lstAvailableData = New Hashtable

        '  The IDs to assign to the CQ fields- set them to zero before loading, which fills in
        '  the slots of fields already named for them
        taskCQID = 0
        taskCQType = 0
        taskCQData = 0
        taskCQData2 = 0
        taskCQData3 = 0

        ' Must follow the Hashtable creation, because LoadTaskField adds to both tables.
        InitializeListBoxes()

        '  Hide buttons that aren't needed yet
        btnHelp.Hide()

    End Sub

    Private Sub PopulateTextFields()
        Me.Text = I18N.ResString("strSelectTaskColumns")
        btnOK.Text = I18N.ResString("strOK")
        btnCancel.Text = I18N.ResString("strCancel")
        btnHelp.Text = I18N.ResString("strHelp")
        lblExplanation.Text = I18N.ResString("strSelectTaskColumnsExplanation")
        lblAvailable.Text = I18N.ResString("strSelectTaskColumnsAvailable")
        lblSelected.Text = I18N.ResString("strSelectTaskColumnsSelected")
    End Sub
    
    ''' <summary>
    ''' Fields are loaded in ascending ID order. The index helpers insert by ID, so both boxes stay
    ''' sorted only if this starting order holds.
    ''' </summary>
    Private Sub InitializeListBoxes()
        '  Clear both listboxes
        lstAvailable.Items.Clear()
        lstSelected.Items.Clear()

        '  1 through 30
        LoadTaskField(188743731, "Text1") '  188743731 is equal to first ID
        LoadTaskField(188743734, "Text2")
        LoadTaskField(188743737, "Text3")
        LoadTaskField(188743740, "Text4")
        LoadTaskField(188743743, "Text5")
        LoadTaskField(188743746, "Text6")
        LoadTaskField(188743747, "Text7")
        LoadTaskField(188743748, "Text8")
        LoadTaskField(188743749, "Text9")
        LoadTaskField(188743750, "Text10")
        LoadTaskField(188743997, "Text11")
        LoadTaskField(188743998, "Text12")
        LoadTaskField(188743999, "Text13")
        LoadTaskField(188744000, "Text14")
        LoadTaskField(188744001, "Text15")
        LoadTaskField(188744002, "Text16")
        LoadTaskField(188744003, "Text17")
        LoadTaskField(188744004, "Text18")
        LoadTaskField(188744005, "Text19")
        LoadTaskField(188744006, "Text20")
        LoadTaskField(188744007, "Text21")
        LoadTaskField(188744008, "Text22")
        LoadTaskField(188744009, "Text23")
        LoadTaskField(188744010, "Text24")
        LoadTaskField(188744011, "Text25")
        LoadTaskField(188744012, "Text26")
        LoadTaskField(188744013, "Text27")
        LoadTaskField(188744014, "Text28")
        LoadTaskField(188744015, "Text29")
        LoadTaskField(188744016, "Text30")

        '  Allow the user to press OK
        btnOK.Enabled = (lstSelected.Items.Count >= NUM_REQUIRED_FIELDS)
    End Sub

    '  LoadTaskField
    '
    '  Utility function that accepts the ID of the task field and its name,
    '  and puts it in the appropriate list (or assigns it to a required field)
    Private Sub LoadTaskField(ByVal id As Integer, ByVal name As String)
        ' A field whose ID already sits in a slot goes straight to Selected. Slots at 0 never
        ' match, because no loaded ID is 0.
        If id = taskCQID Or id = taskCQData Or id = taskCQType Or _
           id = taskCQData2 Or id = taskCQData3 Then
            '  field has already been assigned, so put it in the selected box
        Else
            '  Does the field exist as a rollup field?
            Dim strFormula As String
            '  field validation-
            '      rollup field is empty
            '      lookup table is empty
            '      all of the tasks have data
            Dim tskFld As MSProject.Task
            ' A field whose custom name matches one of the five localized slot names claims that
            ' slot and is listed as selected.
            strFormula = mvarApp.CustomFieldGetName(CType(id, MSProject.PjCustomField))
            If strFormula <> "" Then
                If strFormula = I18N.ResString("strRecordID") Then
                    taskCQID = id
                ElseIf strFormula = I18N.ResString("strRecordType") Then
                    taskCQType = id
                ElseIf strFormula = I18N.ResString("strData") Then
                    taskCQData = id
                ElseIf strFormula = I18N.ResString("strData2") Then
                    taskCQData2 = id
                ElseIf strFormula = I18N.ResString("strData3") Then
                    taskCQData3 = id
                Else
                    ' A field with any other custom name is kept out of both boxes.
                    Exit Sub
                End If
            Else
                ' An unnamed field with a formula, a value list entry or a value on any task is in
                ' use and is skipped. If an interop call raises, control jumps to the next check,
                ' so a failed check counts as unused.
                On Error GoTo NextStep
                strFormula = mvarApp.CustomFieldGetFormula(CType(id, MSProject.PjCustomField))
                If strFormula <> "" Then
                    Exit Sub
                End If
NextStep:
                ' Clears an error that jumped here, so the next handler is armed.
                On Error GoTo -1
                '  Does the field have a valid lookup table (may not be its type)?
                On Error GoTo NextStep2
                strFormula = mvarApp.CustomFieldValueListGetItem( _
                    CType(id, MSProject.PjCustomField), _
                    MSProject.PjValueListItem.pjValueListValue, 0)
                If strFormula <> "" Then
                    Exit Sub
                End If
NextStep2:
                On Error GoTo -1
                '  Does any task have a filled-in value?
                On Error GoTo NextStep3
                ' Stops at the first task with a non-empty value. Nothing entries in the Tasks
                ' collection are skipped.
                For Each tskFld In mvarApp.ActiveProject.Tasks
                    If Not tskFld Is Nothing Then
                        strFormula = tskFld.GetField(CType(id, MSProject.PjField))
                    End If
                    If strFormula <> "" Then
                        Exit Sub
                    End If
                Next
NextStep3:
                ' Only unnamed fields that passed every check reach Available.
                lstAvailable.Items.Add(name)
                lstAvailableData.Add(name, id)
                Exit Sub
            End If
        End If
        ' Hashtable.Add throws on a duplicate key, so field names must stay unique in the load
        ' list.
        lstSelected.Items.Add(name)
        lstSelectedData.Add(name, id)
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Removals must run before assignments, so kept fields leave the list before AssignField
        ' takes entries from its top.
        Me.Hide()

        '  Remove any of our fields that the user unchecked from the MSP view
        If taskCQID <> 0 Then RemoveField(taskCQID)
        If taskCQType <> 0 Then RemoveField(taskCQType)
        If taskCQData <> 0 Then RemoveField(taskCQData)
        If taskCQData2 <> 0 Then RemoveField(taskCQData2)
        If taskCQData3 <> 0 Then RemoveField(taskCQData3)

        '  The remaining fields in the Selected box were just checked. If these 5 aren't
        '  set, choose the first ones available and split them.
        If taskCQID = 0 Then AssignField(taskCQID)
        If taskCQType = 0 Then AssignField(taskCQType)
        If taskCQData = 0 Then AssignField(taskCQData)
        If taskCQData2 = 0 Then AssignField(taskCQData2)
        If taskCQData3 = 0 Then AssignField(taskCQData3)

    End Sub

    '  Tell the caller that we didn't assign our required fields
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' All slots at 0 make HasFields return False.
        taskCQID = 0
        taskCQType = 0
        taskCQData = 0
        taskCQData2 = 0
        taskCQData3 = 0
        Me.Hide()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Need To Add Help Here")
    End Sub

    '  Move an item from Available to Selected
    '  Find the item in the correct location based on its ID
    Private Sub lstAvailable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAvailable.SelectedIndexChanged
        Dim intAvailIndex As Integer
        Dim intSelectIndex As Integer
        Dim intItemID As Integer
        Dim strItemText As String

        ' Blocks a sixth selection. Moving an item back out of Selected reopens room.
        If lstSelected.Items.Count >= NUM_REQUIRED_FIELDS Then
            Beep()
            Exit Sub
        End If
        intAvailIndex = lstAvailable.SelectedIndex
        ' SelectedIndex is -1 when nothing is selected.
        If intAvailIndex < 0 Then Exit Sub
        strItemText = CStr(lstAvailable.Items(intAvailIndex))
        intItemID = CInt(lstAvailableData(strItemText))

        '  Remove the item from the available tables
        lstAvailable.Items.RemoveAt(intAvailIndex)
        lstAvailableData.Remove(strItemText)

        '  find the appropriate index to put the item back in, and put it
        intSelectIndex = GetSelectedListIndex(intItemID)
        lstSelected.Items.Insert(intSelectIndex, strItemText)
        lstSelectedData.Add(strItemText, intItemID)

        '  Check to see if we have enough selected yet
        btnOK.Enabled = (lstSelected.Items.Count >= NUM_REQUIRED_FIELDS)
    End Sub

    '  When we select an item from the 'Selected' box, we want to remove it and 
    '  move it back to the 'Available' box
    Private Sub lstSelected_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSelected.SelectedIndexChanged
        Dim intSelectIndex As Integer
        Dim intAvailIndex As Integer
        Dim intItemID As Integer
        Dim strItemText As String

        intSelectIndex = lstSelected.SelectedIndex
        If intSelectIndex < 0 Then Exit Sub
        strItemText = CStr(lstSelected.Items(intSelectIndex))
        intItemID = CInt(lstSelectedData(strItemText))

        '  remove from lists
        lstSelected.Items.RemoveAt(intSelectIndex)
        lstSelectedData.Remove(strItemText)

        '  find the appropriate index to put the item back in, and put it
        intAvailIndex = GetAvailableListIndex(intItemID)
        lstAvailable.Items.Insert(intAvailIndex, strItemText)
        lstAvailableData.Add(strItemText, intItemID)

        '  Check to see if we have enough selected yet
        btnOK.Enabled = (lstSelected.Items.Count >= NUM_REQUIRED_FIELDS)
    End Sub

    ''' <summary>
    ''' Returns the first index whose ID is at least id. If there is none, the For loop leaves i at
    ''' Count, so the item is appended; an empty list gives 0.
    ''' </summary>
    Private Function GetSelectedListIndex(ByVal id As Integer) As Integer
        Dim i As Integer
        For i = 0 To lstSelected.Items.Count - 1
            If lstSelectedData(lstSelected.Items(i)) >= id Then Exit For
        Next
        GetSelectedListIndex = i
    End Function

    Private Function GetAvailableListIndex(ByVal id As Integer) As Integer
        Dim i As Integer
        For i = 0 To lstAvailable.Items.Count - 1
            If lstAvailableData(lstAvailable.Items(i)) >= id Then Exit For
        Next
        GetAvailableListIndex = i
    End Function

    '  Remove the field from the list (used to remove the selected fields from 
    '  a task view)
    Private Sub RemoveField(ByRef id As Integer)
        Dim intCount As Integer = lstSelected.Items.Count
        Dim i As Integer
        For i = 0 To intCount - 1
            ' A slot whose field is still in Selected keeps its ID. Taking the item out of the
            ' list stops AssignField from handing it to another slot.
            If lstSelectedData(lstSelected.Items(i)) = id Then
                lstSelected.Items.RemoveAt(i)
                Return
            End If
        Next i
        ' The field was moved back to Available, so the slot is reset and filled by AssignField.
        id = 0
    End Sub

    '  Assign Field will take the first field in the Selected list and assign
    '  it to the requested item
    Private Sub AssignField(ByRef id As Long)
        ' OK needs at least five Selected entries, and every kept or assigned slot removes one, so
        ' Items(0) exists for each call. This is the lowest remaining ID.
        id = CLng(lstSelectedData(lstSelected.Items(0)))
        lstSelected.Items.RemoveAt(0)
    End Sub

    ''' <summary>
    ''' Only the ID, type and first data slots must be non-zero. Data2 and Data3 are not checked.
    ''' </summary>
    Public Function HasFields() As Boolean
        HasFields = ((Me.taskCQData <> 0) And (Me.taskCQID <> 0) And (Me.taskCQType <> 0))
    End Function

End Class
