' COM add-in entry point. When the host connects, it stores the application and add-in instance,
' loads localized strings, then builds the ClearQuest menu. At shutdown it releases the menu
' references and disconnects from the ClearQuest server, and the other extensibility events do
' nothing.
Imports System.Runtime.InteropServices

''' <summary>
''' The GUID and ProgId identify this class in COM registration.
''' </summary>
<Guid("613456BA-3993-4962-8B59-EDA561807DF3"), ProgId("CQMSPInt.Connect")> _
Public Class Connect
    Implements AddInDesignerObjects.IDTExtensibility2

    Private applicationObject As Object
    Private addInInstance As Object

#Region " IDTExtensibility2 Members "

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements AddInDesignerObjects.IDTExtensibility2.OnBeginShutdown
        ' Resume Next lets the server disconnect run even if menu teardown fails.
        On Error Resume Next
        ClearQuestMenu.DestroyClearQuestMenu(applicationObject, addInInstance)
        ClearQuestInterface.DisconnectFromClearQuestServer()
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements AddInDesignerObjects.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements AddInDesignerObjects.IDTExtensibility2.OnStartupComplete

    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As AddInDesignerObjects.ext_DisconnectMode, ByRef custom As System.Array) Implements AddInDesignerObjects.IDTExtensibility2.OnDisconnection

    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As AddInDesignerObjects.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements AddInDesignerObjects.IDTExtensibility2.OnConnection
        Me.applicationObject = application
        Me.addInInstance = addInInst
        Try
            ' Strings load first because every menu caption comes from them, and each step has its
            ' own Try, so a failure here still lets the menu be attempted.
            I18N.InitializeI18N()
        Catch ex As Exception
            MsgBox("Exception: " & ex.ToString())
        End Try
        Try
            ClearQuestMenu.CreateClearQuestMenu(applicationObject, addInInstance)
        Catch ex As Exception
            MsgBox("Exception: " & ex.ToString())
        End Try
    End Sub

#End Region

End Class
