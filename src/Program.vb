''' <summary>
''' The start: connects to the device behind a wait view, then opens the configure dialog on that
''' connection.
''' </summary>
Public Module Program
    ''' <summary>
    ''' What the connect step is given, and what it hands back.
    ''' </summary>
    Public Class ConnectState
        Public Host As String
        Public Port As Integer
        Public Telnet As TelnetClient
        Public ErrorMessage As String
    End Class

    Public Sub Main(ByVal args As String())
        If args.Length = 0 Then
            MessageBox.Show("Usage: ModbusTCPDiscovery.exe HOST [PORT]")
            Exit Sub
        End If
        Dim state As New ConnectState With {.Host = args(0), .Port = If(args.Length > 1, CInt(args(1)), 23)}
        Dim view As New WaitView()
        view.InitializeStatus("Connecting", "Connecting to " & state.Host, theDelegate:=AddressOf Connect, delegateState:=state)
        view.ShowDialog(Nothing)
        If view.Status = IStatusView.StatusMessages.OperationSuccess Then
            Dim configure As New ConfigureView(state.Telnet)
            configure.ShowDialog()
        Else
            MessageBox.Show(String.Format("Could not connect to {0}:{1}. {2}", state.Host, state.Port, state.ErrorMessage))
        End If
    End Sub

    ''' <summary>
    ''' The wait view's delegate: connects on the worker thread and reports the outcome.
    ''' </summary>
    Public Sub Connect(ByVal closeDelegate As WaitView.CloseFormDelegate, ByVal view As IStatusView, ByVal state As Object)
        Dim request As ConnectState = CType(state, ConnectState)
        Try
            request.Telnet = New TelnetClient(request.Host, request.Port)
            view.Status = IStatusView.StatusMessages.OperationSuccess
        Catch ex As Exception
            request.ErrorMessage = ex.Message
            view.Status = IStatusView.StatusMessages.CommError
        End Try
        closeDelegate()
    End Sub
End Module
