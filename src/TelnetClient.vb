Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' A telnet connection to the device over a TCP socket. New connects; the device's text is read as
''' it arrives, with its telnet option requests refused.
''' </summary>
Public Class TelnetClient
    Private Const IAC As Byte = 255
    Private Const DONT As Byte = 254
    Private Const DO_OPTION As Byte = 253
    Private Const WONT As Byte = 252
    Private Const WILL As Byte = 251
    Private _client As TcpClient
    Private _stream As NetworkStream

    Public Sub New(ByVal host As String, ByVal port As Integer)
        _client = New TcpClient(host, port)
        _stream = _client.GetStream()
    End Sub

    ''' <summary>
    ''' The number of bytes pending now.
    ''' </summary>
    Public ReadOnly Property Available() As Integer
        Get
            Return _client.Available
        End Get
    End Property

    ''' <summary>
    ''' Answers the user name and password prompts, each awaited up to timeoutMs, and returns what
    ''' the device says next.
    ''' </summary>
    Public Function Login(ByVal user As String, ByVal password As String, ByVal timeoutMs As Integer) As String
        WaitForPrompt("login", timeoutMs)
        WriteLine(user)
        WaitForPrompt("password", timeoutMs)
        WriteLine(password)
        Dim deadline As Date = Now.AddMilliseconds(timeoutMs)
        While Available = 0 AndAlso Now < deadline
            Thread.Sleep(50)
        End While
        Return Read()
    End Function

    Public Sub WriteLine(ByVal text As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(text & vbCrLf)
        _stream.Write(data, 0, data.Length)
    End Sub

    ''' <summary>
    ''' Returns the text pending now, an empty string when there is none, and "**DISCONNECTED**"
    ''' once the device has closed the connection and nothing is left.
    ''' </summary>
    Public Function Read() As String
        If Available = 0 Then
            ' A socket with nothing pending polls readable only once the device has closed it.
            If _client.Client.Poll(0, SelectMode.SelectRead) AndAlso Available = 0 Then Return "**DISCONNECTED**"
            Return String.Empty
        End If
        Dim data(Available - 1) As Byte
        Dim count As Integer = _stream.Read(data, 0, data.Length)
        Dim text As New StringBuilder
        Dim i As Integer = 0
        While i < count
            If data(i) = IAC AndAlso i + 2 < count AndAlso data(i + 1) >= WILL AndAlso data(i + 1) <= DONT Then
                ' Refuse the option: WONT to DO or DONT, DONT to WILL or WONT.
                Dim answer As Byte = If(data(i + 1) >= DO_OPTION, WONT, DONT)
                _stream.Write(New Byte() {IAC, answer, data(i + 2)}, 0, 3)
                i += 3
            Else
                text.Append(ChrW(data(i)))
                i += 1
            End If
        End While
        Return text.ToString()
    End Function

    ''' <summary>
    ''' Reads until the text ends in ':', and throws when it does not within timeoutMs.
    ''' </summary>
    Private Sub WaitForPrompt(ByVal prompt As String, ByVal timeoutMs As Integer)
        Dim deadline As Date = Now.AddMilliseconds(timeoutMs)
        Dim text As String = String.Empty
        Do
            text &= Read()
            If text.TrimEnd().EndsWith(":") Then Exit Sub
            Thread.Sleep(50)
        Loop While Now < deadline
        Throw New TimeoutException(String.Format("The device gave no {0} prompt within {1} ms.", prompt, timeoutMs))
    End Sub
End Class
