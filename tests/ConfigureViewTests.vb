Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The tests drive ConfigureView over real loopback sockets. The peer is either the scripted server
''' that TestDevice.Start runs or a listener the test writes to itself, so every check goes through
''' TelnetClient's actual reads and writes.
''' </summary>
Public Class ConfigureViewTests
    <Fact>
    Public Sub TheDialogLogsInSendsAnAnswerAndEnablesCloseOnceTheDeviceCloses()
        ' TestDevice.Start returns the port of a listener that is already served on a background
        ' thread. The assertions below rely on the dialog logging in as root with this same
        ' password.
        Dim view As New ConfigureView(New TelnetClient("127.0.0.1", TestDevice.Start("Netsilicon")))
        Dim data As Control = view.Controls("uiTelnetData")
        Dim close As Control = view.Controls("uiClose")
        ' seen keeps the data box's text after each step, and closeEnabled keeps the Close
        ' button's state before and after the device hangs up.
        Dim seen As New List(Of String)
        Dim closeEnabled As New List(Of Boolean)
        ' The dialog's own Shown handler logs in first; this one then acts as the person.
        AddHandler view.Shown, Sub()
                                   seen.Add(data.Text)
                                   closeEnabled.Add(close.Enabled)
                                   ' Answer sets the text and raises KeyUp with Enter. The server
                                   ' replies with its Stored line and the next prompt, and seen(1)
                                   ' expects that reply to replace the earlier text, not be added
                                   ' to it.
                                   TestDevice.Answer(view.Controls("uiResponse"), "10.0.0.7")
                                   seen.Add(data.Text)
                                   ' On "save" the server's Converse returns and the connection is
                                   ' closed, so the next Read reports "**DISCONNECTED**".
                                   TestDevice.Answer(view.Controls("uiResponse"), "save")
                                   seen.Add(data.Text)
                                   closeEnabled.Add(close.Enabled)
                                   ' Clicking Close ends ShowDialog, which lets the assertions
                                   ' below run.
                                   CType(close, Button).PerformClick()
                               End Sub
        view.ShowDialog()
        Assert.StartsWith("Logged in as root.", seen(0))
        Assert.EndsWith("IP address: ", seen(0))
        Assert.Equal("Stored IP address = 10.0.0.7" & vbCrLf & "Subnet mask: ", seen(1))
        Assert.Equal("**DISCONNECTED**", seen(2))
        Assert.Equal({False, True}, closeEnabled)
    End Sub

    <Fact>
    Public Sub LoginFailsWithoutAPromptAndReportsAWrongPassword()
        ' A started listener completes the connection from its backlog even though nothing accepts
        ' it, and it never sends a byte.
        Dim silent As TcpListener = TestDevice.Listen()
        Dim quiet As New TelnetClient("127.0.0.1", TestDevice.PortOf(silent))
        ' With no text ending in ':', WaitForPrompt gives up after 300 ms and Login throws.
        Assert.Throws(Of TimeoutException)(Function() quiet.Login("root", "Netsilicon", 300))
        silent.Stop()

        ' The server expects "other", so the password Login sends is refused, and the text Login
        ' returns after the password carries "Login incorrect".
        Dim other As New TelnetClient("127.0.0.1", TestDevice.Start("other"))
        Assert.Contains("Login incorrect", other.Login("root", "Netsilicon", 1000))
    End Sub

    <Fact>
    Public Sub ReadTakesOutOptionRequestsAndRefusesThem()
        Dim listener As TcpListener = TestDevice.Listen()
        Dim telnet As New TelnetClient("127.0.0.1", TestDevice.PortOf(listener))
        Using device As TcpClient = listener.AcceptTcpClient()
            Dim stream As NetworkStream = device.GetStream()
            ' IAC DO TERMINAL-TYPE, then IAC WILL ECHO around the text.
            stream.Write(New Byte() {255, 253, 24, 104, 105, 255, 251, 1}, 0, 8)
            ' Waiting for all 8 bytes lets one Read see both commands whole. Read treats IAC as a
            ' command only when two more bytes follow it in the same read.
            While telnet.Available < 8
                Thread.Sleep(20)
            End While
            Assert.Equal("hi", telnet.Read())
            Dim answers(5) As Byte
            ' The timeout makes a missing refusal fail the test instead of blocking it.
            stream.ReadTimeout = 2000
            Assert.Equal(6, stream.Read(answers, 0, 6))
            Assert.Equal(New Byte() {255, 252, 24, 255, 254, 1}, answers)
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub AnAnswerEndsWhenTheDeviceSendsNoReplyOrResetsTheConnection()
        ' The first pass keeps the connection open but leaves the device silent after the IP
        ' address prompt, and the second pass aborts the connection.
        For Each reset As Boolean In {False, True}
            Dim listener As TcpListener = TestDevice.Listen()
            Dim device As TcpClient = Nothing
            Dim server As New Thread(Sub()
                                         device = listener.AcceptTcpClient()
                                         Dim reader As New IO.StreamReader(device.GetStream())
                                         For Each prompt As String In {"login: ", "Password: ", "IP address: "}
                                             ' The login prompt goes out unasked, and each later
                                             ' prompt waits for the client's next line: first the
                                             ' user name, then the password.
                                             If prompt <> "login: " Then reader.ReadLine()
                                             Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(prompt)
                                             device.GetStream().Write(bytes, 0, bytes.Length)
                                         Next
                                     End Sub) With {.IsBackground = True}
            server.Start()
            Dim view As New ConfigureView(New TelnetClient("127.0.0.1", TestDevice.PortOf(listener)))
            Dim thrown As Exception = Nothing
            Dim shown As String = Nothing
            Dim responseEnabled, closeEnabled As Boolean
            AddHandler view.Shown, Sub()
                                       If reset Then
                                           ' A zero linger time makes Close reset the connection
                                           ' instead of ending it normally. The sleep gives the
                                           ' reset time to reach the client before the answer is
                                           ' sent.
                                           device.LingerState = New LingerOption(True, 0)
                                           device.Close()
                                           Thread.Sleep(200)
                                       End If
                                       ' Record.Exception captures any throw, so both cases check
                                       ' that the dialog copes without an exception escaping.
                                       thrown = Record.Exception(Sub() TestDevice.Answer(view.Controls("uiResponse"), "10.0.0.7"))
                                       shown = view.Controls("uiTelnetData").Text
                                       responseEnabled = view.Controls("uiResponse").Enabled
                                       closeEnabled = view.Controls("uiClose").Enabled
                                       ' Closing the view from Shown ends ShowDialog.
                                       view.Close()
                                   End Sub
            view.ShowDialog()
            listener.Stop()
            Assert.Null(thrown)
            ' A silent device leaves the answer open to send again; a lost connection enables Close.
            Assert.Equal({Not reset, reset}, {responseEnabled, closeEnabled})
            If Not reset Then Assert.Equal("The device sent no reply.", shown)
        Next
    End Sub
End Class
