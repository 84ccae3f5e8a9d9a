' Stand-in for the add-in designer library (AddInDesignerObjects): the interface through which the
' host (here the example program) starts and stops the add-in. Only what src/Connect.vb and the
' example use.

Namespace AddInDesignerObjects

    ''' <summary>How the host connects the add-in.</summary>
    Public Enum ext_ConnectMode
        ''' <summary>The host is starting up.</summary>
        ext_cm_Startup = 1
    End Enum

    ''' <summary>Why the host disconnects the add-in.</summary>
    Public Enum ext_DisconnectMode
        ''' <summary>The host is shutting down.</summary>
        ext_dm_HostShutdown = 0
    End Enum

    ''' <summary>The five calls a host makes on an add-in.</summary>
    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array)
        Sub OnAddInsUpdate(ByRef custom As System.Array)
        Sub OnStartupComplete(ByRef custom As System.Array)
        Sub OnBeginShutdown(ByRef custom As System.Array)
    End Interface

End Namespace
