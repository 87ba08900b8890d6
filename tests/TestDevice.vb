Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the device stand-in on a free loopback port, and a key press in a dialog.
''' </summary>
Module TestDevice
    Function Start(ByVal password As String) As Integer
        Dim listener As TcpListener = Listen()
        Dim server As New Thread(Sub() DeviceStandIn.DeviceStandIn.Serve(listener, password)) With {.IsBackground = True}
        server.Start()
        Return PortOf(listener)
    End Function

    ''' <summary>
    ''' A started listener on a free loopback port.
    ''' </summary>
    Function Listen() As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Return listener
    End Function

    Function PortOf(ByVal listener As TcpListener) As Integer
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    ''' <summary>
    ''' Types the text into the box and presses Enter, as a person at the dialog does.
    ''' </summary>
    Sub Answer(ByVal box As Control, ByVal text As String)
        box.Text = text
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {New KeyEventArgs(Keys.Enter)})
    End Sub
End Module
