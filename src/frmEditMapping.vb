''' <summary>
''' Shows one CQ field and MSP field pair with three radio buttons for which side takes precedence,
''' preselecting the button for the given precedence code and filling the text from localized
''' resources. OK and Cancel only set Cancelled and hide the form, so the caller reads Cancelled
''' once the dialog stops showing.
''' </summary>
Public Class frmEditMapping
    Inherits System.Windows.Forms.Form

    'Local copies of properties
    Private mvarCQField As String
    Private mvarMSPField As String
    Private mvarPrecedence As Integer
    ''' <summary>
    ''' Starts True so that leaving the dialog any way but OK counts as cancelled, and only
    ''' btnOK_Click sets it to False.
    ''' </summary>
    Public Cancelled As Boolean = True

    Public Sub New(ByVal cqfield As String, ByVal mspfield As String, ByVal master As Integer)
        Call InitializeComponent()
        mvarCQField = cqfield
        mvarMSPField = mspfield
        mvarPrecedence = master

        ' A code of 0, 1 or 2 checks Ask, CQ or MSP, and any other value leaves no button checked.
        If mvarPrecedence = 0 Then
            rbtnAsk.Checked = True
        ElseIf mvarPrecedence = 1 Then
            rbtnCQ.Checked = True
        ElseIf mvarPrecedence = 2 Then
            rbtnMSP.Checked = True
        End If

        Call PopulateTextFields()
        btnHelp.Hide()
    End Sub

    Private Sub PopulateTextFields()
        rbtnAsk.Text = I18N.ResString("strPromptUser")
        rbtnCQ.Text = I18N.ResString("strClearQuestTakesPrecedence")
        rbtnMSP.Text = I18N.ResString("strMSPTakesPrecedence")

        btnOK.Text = I18N.ResString("strOK")
        btnCancel.Text = I18N.ResString("strCancel")
        lblCQ.Text = I18N.ResString("strCQField")
        lblMSP.Text = I18N.ResString("strMSPField")

        lblCQField.Text = mvarCQField
        lblMSPField.Text = mvarMSPField

        Me.Text = I18N.ResString("strEditMapping")
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Cancelled = False
        ' Hiding rather than closing leaves the form object alive so the caller can still read
        ' Cancelled.
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Cancelled = True
        Me.Hide()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Help!")
    End Sub

End Class
