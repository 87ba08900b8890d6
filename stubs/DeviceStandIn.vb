' A plain stand-in for the gateway's telnet server, not the device: it lets ConfigureView log in and
' answer a few setting questions on this machine. It serves 127.0.0.1 at the port given first on its
' command line and takes root with Netsilicon, or with the password given second.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module DeviceStandIn
    Private ReadOnly SettingNames As String() = {"IP address", "Subnet mask", "Default gateway", "Modbus unit id"}

    Public Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Serve(listener, If(args.Length > 1, args(1), "Netsilicon"))
    End Sub

    ''' <summary>
    ''' Serves one connection after another, for ever.
    ''' </summary>
    Public Sub Serve(ByVal listener As TcpListener, ByVal password As String)
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Converse(client.GetStream(), password)
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Logs the user in, then asks for each setting in turn and says back what it stored, until
    ''' told to save; it then returns, and the connection is closed.
    ''' </summary>
    Private Sub Converse(ByVal stream As NetworkStream, ByVal password As String)
        ' IAC DO TERMINAL-TYPE, the option request a telnet server opens with.
        stream.Write(New Byte() {255, 253, 24}, 0, 3)
        Dim reply As String = String.Empty
        Do
            Send(stream, reply & "login: ")
            Dim user As String = ReadLine(stream)
            If user Is Nothing Then Exit Sub
            reply = String.Empty
            If user <> String.Empty Then
                Send(stream, "Password: ")
                Dim given As String = ReadLine(stream)
                If given Is Nothing Then Exit Sub
                If user = "root" AndAlso given = password Then Exit Do
                reply = vbCrLf & "Login incorrect" & vbCrLf
            End If
        Loop
        reply = "Logged in as root. Answer each setting; type save to store them and close." & vbCrLf
        Dim index As Integer = 0
        Do
            Send(stream, String.Format("{0}{1}: ", reply, SettingNames(index)))
            Dim answer As String = ReadLine(stream)
            If answer Is Nothing OrElse answer = "save" Then Exit Sub
            reply = String.Format("Stored {0} = {1}{2}", SettingNames(index), answer, vbCrLf)
            index = (index + 1) Mod SettingNames.Length
        Loop
    End Sub

    Private Sub Send(ByVal stream As NetworkStream, ByVal text As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(data, 0, data.Length)
    End Sub

    ''' <summary>
    ''' Reads one line without its CR LF, leaving out the client's answers to option requests;
    ''' Nothing once the client has gone.
    ''' </summary>
    Private Function ReadLine(ByVal stream As NetworkStream) As String
        Dim line As New StringBuilder
        Do
            Dim value As Integer = stream.ReadByte()
            If value < 0 Then Return Nothing
            If value = 255 Then
                stream.ReadByte()
                stream.ReadByte()
            ElseIf value = 10 Then
                Return line.ToString().TrimEnd(ChrW(13))
            Else
                line.Append(ChrW(value))
            End If
        Loop
    End Function
End Module
