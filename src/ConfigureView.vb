Imports System.Threading

Public Class ConfigureView
    Private _telnet As TelnetClient

#Region "Form Events"
    Public Sub New(telnet As TelnetClient)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _telnet = telnet
        ' The form has no control box, so until Close is enabled the dialog ends only through a
        ' login error.
        uiClose.Enabled = False
        uiResponse.Enabled = False
    End Sub

    Private Sub ConfigureView_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        uiTelnetData.Text = "Connecting..."
        ' Repaint now, because the login below blocks the UI thread.
        Refresh()
        Try
            Dim response As String = _telnet.Login("root", "Netsilicon", 1000)
            If response.ToUpper.Contains("Login incorrect".ToUpper) Then
                'Press return key to get response
                _telnet.WriteLine("")
                Thread.Sleep(1000)
                response = _telnet.Read
            End If
            uiTelnetData.Text = response
            uiResponse.Enabled = True
            uiResponse.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Me.Close()
        End Try
    End Sub

    Private Sub uiResponse_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles uiResponse.KeyUp
        If e.KeyCode = Keys.Enter AndAlso uiResponse.Text.Length > 0 Then
            ' Disabled until the reply arrives, so a second Enter cannot send another answer
            ' early.
            uiResponse.Enabled = False
            Dim responseText As String = uiResponse.Text
            uiResponse.Text = ""
            Try
                SendResponse(responseText)
            Catch ex As Exception
                ' The connection is lost, so no answer can go through; Close ends the dialog.
                uiTelnetData.Text = ex.Message
                uiClose.Enabled = True
            End Try
        End If
    End Sub

    Private Sub SendResponse(response As String)
        uiTelnetData.Text = String.Format("Sending: {0}{1}Waiting for response...", response, Environment.NewLine)
        Refresh()
        _telnet.WriteLine(response)
        Thread.Sleep(1000)
        Dim readString As String = String.Empty
        ' Reads until some text has arrived, or 5 s have passed without any, and no bytes remain
        ' pending; the 500 ms pause gives the rest of a reply time to arrive between checks.
        Dim deadline As Date = Now.AddSeconds(5)
        While (String.IsNullOrEmpty(readString) AndAlso Now < deadline) Or _telnet.Available > 0
            readString += _telnet.Read
            Thread.Sleep(500)
        End While
        If readString = String.Empty Then readString = "The device sent no reply."
        If readString.ToUpper.Contains("Login incorrect".ToUpper) Then
            'Press return key to get response
            _telnet.WriteLine("")
            Thread.Sleep(1000)
            readString = _telnet.Read
        End If
        ' Only an exact disconnect reply enables Close; any other reply reopens input for the next
        ' answer.
        If readString = "**DISCONNECTED**" Then
            uiClose.Enabled = True
        Else
            uiResponse.Enabled = True
            uiResponse.Focus()
        End If
        uiTelnetData.Text = readString
    End Sub

    Private Sub uiClose_Click(sender As System.Object, e As System.EventArgs) Handles uiClose.Click
        Me.Close()
    End Sub

#End Region

End Class
