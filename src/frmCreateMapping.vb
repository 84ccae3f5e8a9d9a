' Lets the user pair one unmapped ClearQuest field with one unmapped, type-compatible Project task
' field and choose which side takes precedence. The constructor loads both valid-field tables from
' the ProjectProxy and fills the ClearQuest list. Selecting a ClearQuest field refills the Project
' list, filtered by that field's data type, and updates the data type label. OK writes the public
' CQField, MSPField, Master and DType results and clears Cancelled. Both buttons only hide the
' form, so callers read those public fields afterwards.
Partial Public Class frmCreateMapping

    ''' <summary>
    ''' Only a successful OK, with an item chosen in both lists, sets this to False; any other way
    ''' of dismissing the form leaves it True.
    ''' </summary>
    Public Cancelled As Boolean = True  '-- Initialise to True.
    Public CQField As String = ""
    Public MSPField As Integer = 0
    Public Master As Integer = 0
    Public DType As Integer = DTYPE_STRING
    Private mvarProjectProxy As ProjectProxy
    ''' <summary>
    ''' Keyed by ClearQuest field name; each value is that field's data type code.
    ''' </summary>
    Private mvarValidCQFields As System.Collections.Hashtable
    ''' <summary>
    ''' Keyed by Project field id rather than name; each value is that field's data type code.
    ''' </summary>
    Private mvarValidMSPFields As System.Collections.Hashtable
    Private mvarCQRecordType As String
    Private mvarWeChanged As Boolean = False

    '-- Class constructor
    Public Sub New(ByVal proxy As ProjectProxy, _
            ByVal CQRecordType As String)
        MyBase.New()
        InitializeComponent()
       'I18N ...
        Call I18N.InternationalizeForm(Me)
        btnHelp.Hide()
        Call PopulateTextFields()
        'Save params
        mvarProjectProxy = proxy
        mvarCQRecordType = CQRecordType
        mvarValidCQFields = mvarProjectProxy.FindMappableCQTaskFields(CQRecordType)
        mvarValidMSPFields = mvarProjectProxy.FindMappableMSPTaskFields(CQRecordType)
        ' This must run after the proxy, record type and ClearQuest table above are assigned,
        ' because it reads all three.
        Call PopulateCQFields()
        rbtnCQ.Checked = True
    End Sub

    Private Sub PopulateTextFields()
        rbtnAsk.Text = I18N.ResString("strPromptUser")
        rbtnCQ.Text = I18N.ResString("strClearQuestTakesPrecedence")
        rbtnMSP.Text = I18N.ResString("strMSPTakesPrecedence")
        btnOK.Text = I18N.ResString("strOK")
        btnCancel.Text = I18N.ResString("strCancel")
        btnHelp.Text = I18N.ResString("strHelp")
        lblCQField.Text = I18N.ResString("strCQFieldHeader")
        lblMSPField.Text = I18N.ResString("strMSPFieldHeader")
        lblDataType.Text = I18N.ResString("strCurrentDataType") & ": " & I18N.ResString("strDataTypeNA")
    End Sub

    Private Sub PopulateCQFields()
        Dim fieldname As String
        lbxCQFields.Items.Clear()
        ' Fields the proxy already reports as mapped for this record type are skipped, so a field
        ' cannot be mapped twice.
        For Each fieldname In mvarValidCQFields.Keys
            If Not mvarProjectProxy.ClearQuestTaskFieldIsMapped _
                    (mvarCQRecordType, fieldname) Then
                lbxCQFields.Items.Add(fieldname)
            End If
        Next
    End Sub

    Private Sub PopulateMSPFields(ByVal dtype As Integer)
        Dim fieldname As String
        Dim fieldid As Integer
        lbxMSPFields.Items.Clear()
        For Each fieldid In mvarValidMSPFields.Keys
            If Not mvarProjectProxy.ProjectTaskFieldIsMapped _
                    (mvarCQRecordType, fieldid) Then
                ' A Project field is offered on an exact type match, or if it is special and the
                ' ClearQuest type is not date/time, or if it is a percentage and the ClearQuest
                ' type is integer.
                If mvarValidMSPFields.Item(fieldid) = dtype _
                        Or (mvarValidMSPFields.Item(fieldid) = DTYPE_SPECIAL And dtype <> DTYPE_DATE_TIME) _
                        Or (mvarValidMSPFields.Item(fieldid) = DTYPE_PERCENTAGE And dtype = DTYPE_INT) Then
                    fieldname = mvarProjectProxy.GetFieldName(fieldid)
                    lbxMSPFields.Items.Add(fieldname)
                End If
            End If
        Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles btnCancel.Click
        Cancelled = True
        Me.Hide()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles btnOK.Click
        Dim fieldname As String
        Dim fieldid As Integer
        If lbxCQFields.SelectedItem Is Nothing Or _
                lbxMSPFields.SelectedItem Is Nothing Then
            Beep()
        Else
            CQField = CStr(lbxCQFields.SelectedItem)
            fieldname = CStr(lbxMSPFields.SelectedItem)
            'Convert MSPField from String to Integer
            For Each fieldid In mvarValidMSPFields.Keys
                If mvarProjectProxy.GetFieldName(fieldid) = fieldname Then
                    Exit For
                End If
            Next
            MSPField = fieldid
            ' 0 means prompt the user, 1 means ClearQuest wins and 2 means Project wins, following
            ' the radio button captions.
            Master = 0
            If rbtnCQ.Checked Then Master = 1
            If rbtnMSP.Checked Then Master = 2
            'Set DType, the CQDatatype (TypeName) of the CQField
            '(MSP is implicitly compatible)
            If mvarValidCQFields.Item(CQField) = DTYPE_SPECIAL Then
                DType = DTYPE_STRING
            Else
                DType = CType(mvarValidCQFields.Item(CQField), Integer)
                ' An integer ClearQuest field paired with a percentage Project field is stored as
                ' percentage, matching the extra case allowed in PopulateMSPFields.
                If DType = DTYPE_INT _
                        And mvarValidMSPFields.Item(MSPField) = DTYPE_PERCENTAGE Then
                    'DType=3 maps to DType=5
                    DType = DTYPE_PERCENTAGE
                End If
            End If
            Cancelled = False
            Me.Hide()
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Help!")
    End Sub

    Private Sub lbxCQFields_SelectedIndexChanged(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles lbxCQFields.SelectedIndexChanged
        Dim dtype As Integer = CInt(mvarValidCQFields.Item(lbxCQFields.SelectedItem))
        Dim dtypename As String
        ' The Project list is rebuilt for each new selection, so any earlier Project choice is
        ' cleared.
        PopulateMSPFields(dtype)
        ' Integer and percentage share one label, since both are whole numbers to the user.
        If dtype = DTYPE_INT Or dtype = DTYPE_PERCENTAGE Then
            dtypename = I18N.ResString("strDataTypeInteger")
        ElseIf dtype = DTYPE_STRING Then
            dtypename = I18N.ResString("strDataTypeString")
        ElseIf dtype = DTYPE_DATE_TIME Then
            dtypename = I18N.ResString("strDataTypeDateTime")
        ElseIf dtype = DTYPE_SPECIAL Then
            dtypename = I18N.ResString("strDataTypeSpecial")
        Else
            dtypename = I18N.ResString("strDataTypeNA")
        End If
        lblDataType.Text = I18N.ResString("strCurrentDataType") & ": " & dtypename
    End Sub

End Class
