''' <summary>
''' Lets the user pick two task text fields of the active Microsoft Project plan and passes their
''' ids to the proxy's file-format conversion. The constructor fills two list boxes from thirty
''' candidate fields, and each list box has a paired Hashtable that maps item text to field id.
''' Clicking an entry moves it to the other list in id order, and OK is enabled only while at least
''' two entries are selected. On OK the ids are taken from the selected list,
''' ProjectProxy.ConvertFileFormat runs, and ConvertedSuccessfully reports its result once the form
''' hides.
''' </summary>
Public Class frmConvertFileFormat

	Const NUM_REQUIRED_NEW_FIELDS = 2

    Private mvarProxy As ProjectProxy
	Private mvarApp As MSProject.Application
	Private mvarConvertedSuccessfully As Boolean = False
    Private taskCQData2 As Integer
    Private taskCQData3 As Integer
	Private lstSelectedData As Hashtable
	Private lstAvailableData As Hashtable

	Public Sub New(ByVal proxy As ProjectProxy)
		MyBase.New()

		mvarProxy = proxy
		mvarApp = proxy.Project.Application

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		I18N.InternationalizeForm(Me)
		PopulateTextFields()
		
		btnOK.Enabled = False

		' The Hashtables must exist before InitializeListBoxes, because LoadTaskField adds to
		' them.
		lstSelectedData = New Hashtable
		lstAvailableData = New Hashtable
		InitializeListBoxes()

        ' This resets the ids that LoadTaskField may have stored, so btnOK_Click sees both as zero
        ' and fills them from the top two selected entries.
        taskCQData2 = 0
        taskCQData3 = 0

        btnHelp.Hide()
	End Sub

    '''<summary>
    '''Get a boolean flag to indicate whether or not a file format
    '''conversion took place.
    '''</summary>
    '''<returns>True if the active project file was converted</returns>
	ReadOnly Property ConvertedSuccessfully() As Boolean
		Get
			ConvertedSuccessfully = mvarConvertedSuccessfully
		End Get
	End Property

	Private Sub PopulateTextFields()
		Me.Text = I18N.ResString("strConvertProjectPlan")
		Me.btnOK.Text = I18N.ResString("strOK")
		Me.btnCancel.Text = I18N.ResString("strCancel")
		Me.btnHelp.Text = I18N.ResString("strHelp")
		Me.lblExplanation.Text = I18N.ResString("strConvertProjectPlanExplanation")
		Me.lblAvailable.Text = I18N.ResString("strSelectTaskColumnsAvailable")
		Me.lblSelected.Text = I18N.ResString("strSelectTaskColumnsSelected")
	End Sub

	''' <summary>
	''' Each field's numeric id is paired with the name shown in the list. The id order of these
	''' calls sets the initial order within each list.
	''' </summary>
	Private Sub InitializeListBoxes()
		lstAvailable.Items.Clear()
		lstSelected.Items.Clear()

		LoadTaskField(188743731, "Text1")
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

		btnOK.Enabled = (lstSelected.Items.Count >= NUM_REQUIRED_NEW_FIELDS)
	End Sub

	Private Sub LoadTaskField(ByVal id As Integer, ByVal name As String)
		' Skips any id that is already recorded as one of the two chosen fields.
		If (id = taskCQData2) Or (id = taskCQData3) Then
			Return
		End If

		Dim caption As String
		caption = mvarApp.CustomFieldGetName(id)

		' An unnamed field is offered only if it has no formula, no value list and no task data.
		' Each getter that raises an error jumps to the next label, and that test counts as
		' passed.
		If caption = "" Then
			'Too dangerous to map fields that have a custom formula.
			On Error GoTo NextTest1
			Dim str As String = mvarApp.CustomFieldGetFormula(id)
			If Not str = "" Then Exit Sub

NextTest1:
			' Clears an error that jumped here, so the next handler is armed.
			On Error GoTo -1
			'Too dangerous to map fields that can be selected only
			'from a list of values.
			On Error GoTo NextTest2
			str = mvarApp.CustomFieldValueListGetItem(id, MSProject.PjValueListItem.pjValueListValue, 0)
			If Not str = "" Then Exit Sub

NextTest2:
			On Error GoTo -1
			'Too dangerous to map fields that already contain user-supplied
			'data.
			On Error GoTo SafeToMap
			Dim proj As MSProject.Project = mvarApp.ActiveProject
			Dim task As MSProject.Task
			For Each task In proj.Tasks
				str = task.GetField(id)
				If Not str = "" Then Exit Sub
			Next task

SafeToMap:
            'fall through to add this field to the Available field list
		Else
			' Among named fields, only those captioned with the strData2 or strData3 resource are
			' preselected, and every other named field is left out of both lists.
			If caption = I18N.ResString("strRecordID") Then
				Exit Sub
			ElseIf caption = I18N.ResString("strRecordType") Then
				Exit Sub
			ElseIf caption = I18N.ResString("strData") Then
				Exit Sub
			ElseIf caption = I18N.ResString("strData2") Then
				taskCQData2 = id
			ElseIf caption = I18N.ResString("strData3") Then
				taskCQData3 = id
			Else	
                Exit Sub
			End If

			lstSelected.Items.Add(name)
			lstSelectedData.Add(name, id)
			Exit Sub
		End If

		lstAvailable.Items.Add(name)
		lstAvailableData.Add(name, id)
	End Sub

	Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
		MsgBox("Help!")
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		' The form is only hidden, so the caller can still read ConvertedSuccessfully afterwards.
		mvarConvertedSuccessfully = False
		Me.Hide()
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Me.Hide()

		' RemoveField keeps an id that it finds in the selected list and removes that entry, but
		' it resets an id it cannot find to zero. Either way, a zero id is then filled from the
		' current top entry. For example, with both ids zero and the selected list holding Text5
		' and Text8, taskCQData2 gets Text5's id and taskCQData3 gets Text8's.
		If Not taskCQData2 = 0 Then
			RemoveField(taskCQData2)
		End If

		If Not taskCQData3 = 0 Then
			RemoveField(taskCQData3)
		End If

        If taskCQData2 = 0 Then
            AssignField(taskCQData2)
        End If

        If taskCQData3 = 0 Then
            AssignField(taskCQData3)
        End If

		mvarConvertedSuccessfully = mvarProxy.ConvertFileFormat(taskCQData2, taskCQData3)
		' Assigning the property to itself runs the proxy's Project setter again after the
		' conversion.
		mvarProxy.Project = mvarProxy.Project
	End Sub

	Private Sub lstSelected_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSelected.SelectedIndexChanged
		Dim index As Integer = lstSelected.SelectedIndex
		' This returns when nothing is selected, including the event raised after an entry is
		' removed from this list.
		If index < 0 Then
			Return
		End If

		Dim item As String = CStr(lstSelected.Items(index))
		Dim id As Integer = CInt(lstSelectedData(item))

		lstSelected.Items.RemoveAt(index)
		lstSelectedData.Remove(item)

		Dim newIndex As Integer = GetAvailableListIndex(id)
		lstAvailable.Items.Insert(newIndex, item)
		lstAvailableData.Add(item, id)

		btnOK.Enabled = (lstSelected.Items.Count >= NUM_REQUIRED_NEW_FIELDS)
	End Sub

	Private Sub lstAvailable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAvailable.SelectedIndexChanged
		' At most two entries may be selected, and a further click only beeps.
		If lstSelected.Items.Count >= NUM_REQUIRED_NEW_FIELDS Then
			Beep()
		Else
			Dim index As Integer = lstAvailable.SelectedIndex
			If index < 0 Then
				Return
			End If

			Dim item As String = CStr(lstAvailable.Items(index))
			Dim id As Integer = CInt(lstAvailableData(item))

			lstAvailable.Items.RemoveAt(index)
			lstAvailableData.Remove(item)

			Dim newIndex As Integer = GetSelectedListIndex(id)
			lstSelected.Items.Insert(newIndex, item)
			lstSelectedData.Add(item, id)

			btnOK.Enabled = (lstSelected.Items.Count >= NUM_REQUIRED_NEW_FIELDS)
		End If
	End Sub

	''' <summary>
	''' The entry is removed only from the list box. Its Hashtable key stays, so AssignField can
	''' still look up the ids of the remaining entries.
	''' </summary>
	Private Sub RemoveField(ByRef id As Integer)
		Dim count As Integer = lstSelected.Items.Count
		Dim iCtr As Integer

		For iCtr = 0 To count - 1 Step 1
			If CInt(lstSelectedData(lstSelected.Items(iCtr))) = id Then
				lstSelected.Items.RemoveAt(iCtr)
				Return
			End If
		Next iCtr

		id = 0
	End Sub

    ''' <summary>
    ''' This needs at least one selected entry, which the OK button's enable rule ensures for both
    ''' calls. It writes the top entry's id back through id and then drops that entry.
    ''' </summary>
    Private Sub AssignField(ByRef id As Long)
        id = CLng(lstSelectedData(lstSelected.Items(0)))
        lstSelected.Items.RemoveAt(0)
	End Sub

	''' <summary>
	''' This returns the first position whose id is at least the given one, or Count if there is
	''' none. For example, with ids 10, 20 and 30, an id of 25 gives 2, and an id of 40 ends the
	''' loop with iCtr at 3.
	''' </summary>
	Private Function GetSelectedListIndex(ByVal id As Integer) As Integer
		Dim index As Integer
		Dim iCtr As Integer

		For iCtr = 0 To lstSelected.Items.Count - 1 Step 1
			index = CInt(lstSelectedData(lstSelected.Items(iCtr)))
			If index >= id Then Exit For
		Next iCtr
		GetSelectedListIndex = iCtr
	End Function

	''' <summary>
	''' This works like GetSelectedListIndex, so entries moved back to the available list stay in
	''' ascending id order.
	''' </summary>
	Private Function GetAvailableListIndex(ByVal id As Integer) As Integer
		Dim index As Integer
		Dim iCtr As Integer

		For iCtr = 0 To lstAvailable.Items.Count - 1 Step 1
			index = CInt(lstAvailableData(lstAvailable.Items(iCtr)))
			If index >= id Then Exit For
		Next iCtr
		GetAvailableListIndex = iCtr
	End Function

End Class
