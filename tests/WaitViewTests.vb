Imports System.Threading

Public Class WaitViewTests
    ''' <summary>
    ''' Find with True searches nested controls too, so the bar is found even inside a container.
    ''' </summary>
    Private Shared Function ProgressOf(ByVal view As WaitView) As ProgressBar
        Return CType(view.Controls.Find("uiProgress", True)(0), ProgressBar)
    End Function

    ''' <summary>
    ''' The loop pumps the test thread's message queue while it waits, for at most 10 seconds. It
    ''' returns either way, so callers assert afterwards.
    ''' </summary>
    Private Shared Sub PumpUntil(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(10)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub ShowDialogRunsTheDelegateWhichUpdatesTheViewAndClosesIt()
        Dim view As New WaitView()
        view.InitializeStatus("Working", "Starting", "", True, 10, 3, theDelegate:=
            Sub(close, status, state)
                status.UpdateMessage1("Half way")
                status.PerformProgressStep()
                status.Status = IStatusView.StatusMessages.OperationSuccess
                close()
            End Sub)
        ' Setting OperationSuccess before closing gives DialogResult.OK.
        Assert.Equal(DialogResult.OK, view.ShowDialog(Nothing))
        Assert.Equal("Working", view.Text)
        Assert.Equal("Half way", view.Message1)
        ' One step of 3 on a maximum of 10 leaves the bar at 3.
        Assert.Equal(3, ProgressOf(view).Value)
        Assert.Equal(IStatusView.StatusMessages.OperationSuccess, view.Status)
    End Sub

    <Fact>
    Public Sub StepsAndValuesAreCutAtTheMaximum()
        Dim view As New WaitView()
        Dim bar As ProgressBar = ProgressOf(view)
        ' Before InitializeStatus has been called, setting a value is expected to leave the bar at
        ' 0.
        view.SetProgressValue(5)
        Assert.Equal(0, bar.Value)
        view.InitializeStatus(showProgressBar:=True, progressBarMax:=10, progressBarStep:=4)
        view.PerformProgressStep()
        view.PerformProgressStep()
        view.PerformProgressStep()
        ' With a step of 4, the bar goes 4, then 8, then 12, which is cut to the maximum of 10.
        Assert.Equal(10, bar.Value)
        view.ResetProgressIndication()
        ' After the reset the bar is back at 0, so a step of 7 gives 7. A second step would reach
        ' 14 and is cut to 10.
        view.PerformProgressStep(7)
        Assert.Equal(7, bar.Value)
        view.PerformProgressStep(7)
        Assert.Equal(10, bar.Value)
        view.SetProgressValue(15)
        Assert.Equal(10, bar.Value)
        view.UpdateProgressMax(20)
        view.UpdateProgressStep(6)
        view.SetProgressValue(12)
        view.PerformProgressStep()
        ' After the maximum rises to 20 and the step to 6, the value 12 plus one step gives 18.
        Assert.Equal(18, bar.Value)
    End Sub

    <Fact>
    Public Sub TheDelegateRunsOnceThoughTheViewIsActivatedAgain()
        Dim runs As Integer = 0
        Dim activations As Integer = 0
        Dim view As New WaitView()
        AddHandler view.Activated, Sub() activations += 1
        ' The delegate runs on the worker thread, so the count is raised with Interlocked.
        view.InitializeStatus(theDelegate:=Sub(close, status, state) Interlocked.Increment(runs))
        view.ShowView()
        Using other As New Form()
            other.Show()
            ' The window manager here gives a new window no focus, so each activation is asked for.
            For Each form As Form In {view, other, view}
                form.Activate()
                PumpUntil(Function() form.ContainsFocus)
            Next
            PumpUntil(Function() activations > 1)
        End Using
        view.CloseView()
        Assert.True(activations > 1)
        Assert.Equal(1, runs)
    End Sub

    <Fact>
    Public Sub TheCloseBoxClosesTheViewAndALaterCloseDoesNothing()
        Dim view As New WaitView()
        Dim closingSeen As Boolean
        Dim finished As New ManualResetEvent(False)
        view.InitializeStatus(showCancelButton:=True, theDelegate:=
            Sub(close, status, state)
                ' What the close box does.
                status.ThisForm.Invoke(New MethodInvoker(AddressOf status.ThisForm.Close))
                Dim deadline As Date = Now.AddSeconds(10)
                ' The worker polls until IsClosing turns True, for at most 10 seconds.
                While Not status.IsClosing AndAlso Now < deadline
                    Thread.Sleep(20)
                End While
                closingSeen = status.IsClosing
                close()
                finished.Set()
            End Sub)
        Assert.True(view.ControlBox, "control box")
        ' Closing without any Status being set gives DialogResult.Cancel.
        Assert.Equal(DialogResult.Cancel, view.ShowDialog(Nothing))
        ' The dialog ends as the close box's Close returns, before the worker has looked.
        Assert.True(finished.WaitOne(15000), "worker finished")
        Assert.True(closingSeen, "closing")
    End Sub

    <Fact>
    Public Sub TheViewCentresOnItsOwner()
        ' A manual start position with fixed bounds gives the owner a known place for the expected
        ' values.
        Using owner As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(50, 40, 600, 500)}
            owner.Show()
            Dim view As New WaitView(owner)
            view.InitializeStatus()
            view.ShowView()
            PumpUntil(Function() view.Visible)
            ' The expected values follow CenterChildFormInOwner. For example, a view 300 wide on
            ' this owner gives a Left of 50 + (600 - 300) \ 2, which is 200.
            Assert.Equal(owner.Left + (owner.Width - view.Width) \ 2, view.Left)
            Assert.Equal(owner.Top + (owner.Height - view.Height) \ 2, view.Top)
            view.CloseView()
        End Using
    End Sub
End Class
