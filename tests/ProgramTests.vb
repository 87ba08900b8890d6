Imports System.Net.Sockets

Public Class ProgramTests
    ''' <summary>
    ''' Runs the start's connect step behind a wait view, as Main does, without Main's message box.
    ''' </summary>
    Private Shared Function ConnectTo(ByVal port As Integer, ByVal expected As IStatusView.StatusMessages) As Program.ConnectState
        Dim state As New Program.ConnectState With {.Host = "127.0.0.1", .Port = port}
        Dim view As New WaitView()
        ' Only the delegate and its state are named, and the other InitializeStatus arguments keep
        ' their defaults.
        view.InitializeStatus(theDelegate:=AddressOf Program.Connect, delegateState:=state)
        ' OK is expected on both outcomes, because Connect calls closeDelegate after success and
        ' after failure alike; only Status tells them apart.
        Assert.Equal(DialogResult.OK, view.ShowDialog(Nothing))
        Assert.Equal(expected, view.Status)
        Return state
    End Function

    <Fact>
    Public Sub TheConnectStepReportsAReachedDeviceAndOneThatIsNot()
        Assert.NotNull(ConnectTo(TestDevice.Start("Netsilicon"), IStatusView.StatusMessages.OperationSuccess).Telnet)

        ' Starting and then stopping a listener yields a port with nothing listening, so the
        ' connect is refused. Connect then takes its Catch path, which leaves Telnet Nothing and
        ' fills ErrorMessage.
        Dim unused As TcpListener = TestDevice.Listen()
        Dim port As Integer = TestDevice.PortOf(unused)
        unused.Stop()
        Dim failed As Program.ConnectState = ConnectTo(port, IStatusView.StatusMessages.CommError)
        Assert.Null(failed.Telnet)
        Assert.NotEmpty(failed.ErrorMessage)
    End Sub
End Class
