' Dialog that asks how to handle the user name it is given: map it to an existing project resource
' picked from a list, create one new resource, or create all resources. The constructor stores the
' proxy and name, localizes the form, sets the captions and fills the list with the names of the
' proxy's project resources. Each action button records its choice in a flag, plus the chosen
' resource when mapping, and then hides the form instead of closing it. The caller then reads the
' read-only properties to learn the outcome. Cancel hides the form with every flag still False.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports MSPI = MSProject
Imports System.Runtime.InteropServices

Partial Public Class frmSelectResource
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal proxy As ProjectProxy, ByVal name As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ' These fields must be set before PopulateTextFields, because the explanation label is
        ' formatted with CQUser.
        mvarProjectProxy = proxy
        mvarCQUser = name

        I18N.InternationalizeForm(Me)

        PopulateTextFields()
        PopulateResourceList()

        ' The help button is hidden even though PopulateTextFields still sets its caption.
        btnHelp.Hide()
    End Sub

#Region "Public Properties"
    Public ReadOnly Property CQUser() As String
        Get
            Return mvarCQUser
        End Get
    End Property

    ''' <summary>
    ''' Each of the three choice flags is set only by its own button handler, just before the form
    ''' hides.
    ''' </summary>
    Public ReadOnly Property CreateNewResource() As Boolean
        Get
            Return mvarCreateNewResource
        End Get
    End Property

    Public ReadOnly Property CreateAllResources() As Boolean
        Get
            Return mvarCreateAllResources
        End Get
    End Property

    Public ReadOnly Property MapResource() As Boolean
        Get
            Return mvarMapResource
        End Get
    End Property

    Public ReadOnly Property ResourceToMap() As MSPI.Resource
        Get
            Return mvarResourceToMap
        End Get
    End Property
#End Region

#Region "Class Member Variables"
    Private mvarCQUser As String
    Private mvarCreateNewResource As Boolean = False
    Private mvarCreateAllResources As Boolean = False
    Private mvarMapResource As Boolean = False
    Private mvarProjectProxy As ProjectProxy
    Private mvarResourceToMap As MSPI.Resource
#End Region

#Region "Class Implementation"

    Private Sub PopulateTextFields()
        Me.Text = I18N.ResString("strSelectResource")
        lblExplanation.Text = I18N.ResStringFormatted("strSelectResourceExplanation", CQUser)
        btnMapResource.Text = I18N.ResString("strSelectResourceMapResource")
        btnCreateResource.Text = I18N.ResString("strSelectResourceCreateResource")
        btnCreateAllResources.Text = I18N.ResString("strSelectResourceCreateAllResources")
        btnCancel.Text = I18N.ResString("strCancel")
        btnHelp.Text = I18N.ResString("strHelp")
    End Sub

    Private Sub PopulateResourceList()
        Dim mspiResource As MSPI.Resource

        ' Entries that are Nothing are skipped. The list holds only names, so mapping has to look
        ' the resource up again by name.
        For Each mspiResource In mvarProjectProxy.Project.Resources
            If (Not (mspiResource Is Nothing)) Then
                lbxResources.Items.Add(mspiResource.Name)
            End If
        Next mspiResource

    End Sub

#End Region

    Private Sub btnMapResource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMapResource.Click
        ' With nothing selected, the click only beeps and the dialog stays open.
        If lbxResources.SelectedItem Is Nothing Then
            Beep()
        Else
            ' The proxy resolves the selected display name back to a resource object, which the
            ' caller reads through ResourceToMap.
            mvarResourceToMap = mvarProjectProxy.GetMatchingMSPResource(CType(lbxResources.SelectedItem, String))
            mvarMapResource = True
            Me.Hide()
        End If
    End Sub

    Private Sub btnCreateResource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateResource.Click
        mvarCreateNewResource = True
        Me.Hide()
    End Sub

    Private Sub btnCreateAllResources_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateAllResources.Click
        ' The two style values are added together and cast back to MsgBoxStyle, a cast that Option
        ' Strict requires.
        Dim nResponse As MsgBoxResult = MsgBox(I18N.ResString("strCreateAllResources"), CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Information, Microsoft.VisualBasic.MsgBoxStyle), I18N.ResString("strAppName"))

        ' Choosing Cancel in the confirmation leaves the dialog open with no flag set.
        If (nResponse = MsgBoxResult.Ok) Then
            mvarCreateAllResources = True
            Me.Hide()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Help!")
    End Sub

    Private Sub lbxResources_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxResources.SelectedIndexChanged

    End Sub
End Class
