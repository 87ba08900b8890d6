' A Windows Forms wait dialog that runs a caller's work method on a separate thread while showing
' title, two message lines and an optional progress bar. The caller first calls InitializeStatus
' to set the texts and store the work delegate with its state, then shows the form with ShowDialog
' or ShowView. On the first Activated event the delegate starts on a new thread and receives
' CloseForm, the view itself and the state. Each public update method marshals itself onto the
' form's thread with Invoke before touching controls, so the worker can report progress. The
' worker ends the wait through the close delegate, and FormClosing raises _isClosing so later
' close requests do nothing.
Imports System.Threading

Public Class WaitView
    Implements IStatusView
    ''' <summary>
    ''' Gates every progress update. Only InitializeStatus sets it, and only to True, so hiding the
    ''' bar through DisplayProgress does not stop later progress calls from changing its value.
    ''' </summary>
    Private _usingProgressBar As Boolean = False
    Private _delegate As WaitViewDelegate
    Private _delegateState As Object
    ''' <summary>
    ''' Guards _delegateHasRun, which both the UI thread (Activated) and the worker thread (RunCode)
    ''' write.
    ''' </summary>
    Private _lock As New Object
    Private _delegateHasRun As Boolean
    Private _owner As Form = Nothing
    ''' <summary>
    ''' Set by FormClosing and read by CloseForm and IsClosing, so a worker can poll IsClosing to
    ''' learn the user closed the form.
    ''' </summary>
    Private _isClosing As Boolean = False
    Public Delegate Sub CloseFormDelegate()
    Public Delegate Sub WaitViewDelegate(ByVal closeDelegate As CloseFormDelegate, ByVal view As IStatusView, ByVal state As Object)
    ''' <summary>
    ''' Matches InitializeStatus so that method can re-invoke itself on the UI thread; every
    ''' argument, optional or not, must be packed into the Object array in this order.
    ''' </summary>
    Public Delegate Sub InitializeDelegate(ByVal title As String, ByVal messageLine1 As String, ByVal messageLine2 As String, _
                                            ByVal showProgressBar As Boolean, ByVal progressBarMax As Integer, ByVal progressBarStep As Integer, ByVal isTopMost As Boolean, _
                                            ByVal theDelegate As WaitViewDelegate, ByVal delegateState As Object, ByVal showCancelButton As Boolean)
    Private Delegate Sub ProgressVisibleDelegate(ByVal state As Boolean)
    Private Delegate Sub ProgressDelegate(ByVal value As Integer)
    Private Delegate Sub MessageDelegate(ByVal message As String)
    Private Delegate Function ShowDialogDelegate(ByVal owner As Form) As Windows.Forms.DialogResult
    ''' <summary>
    ''' When True, ShowDialog shrinks the form to zero size and full transparency, so the modal loop
    ''' and the worker still run but nothing is seen.
    ''' </summary>
    Public Property HideDisplay As Boolean
    Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' With a Nothing owner, ShowView calls Show(Nothing) and ShowDialog uses the ownerless base
    ''' overload.
    ''' </summary>
    Sub New(ByVal owner As Form)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        _owner = owner

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        uiProgress.Maximum = 10
        uiProgress.Step = 1

    End Sub
    ''' <summary>
    ''' Blocks until the form closes and returns its DialogResult, which is OK when the worker
    ''' closes the form through CloseForm.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal owner As Form) As DialogResult
        Dim _result As DialogResult = DialogResult.OK
        ' Only the owner's thread is checked; when called from another thread the call is re-run
        ' on the owner's thread and its result is passed back.
        If (owner IsNot Nothing) AndAlso owner.InvokeRequired Then
            _result = CType(owner.Invoke(New ShowDialogDelegate(AddressOf ShowDialog), New Object() {owner}), DialogResult)
        Else
            Me.StartPosition = FormStartPosition.CenterScreen
            ' Border, text and size are cleared so nothing flickers on screen before the opacity
            ' takes effect.
            If Me.HideDisplay Then
                Me.Text = String.Empty
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Me.Width = 0
                Me.Height = 0
                Me.BackColor = Color.White
                Me.AllowTransparency = True
                Me.Opacity = 0
            End If
            If owner Is Nothing Then
                _result = MyBase.ShowDialog()
            Else
                _result = MyBase.ShowDialog(owner)
            End If
        End If
        Return _result
    End Function
    ''' <summary>
    ''' Activated fires each time the form regains focus, so the has-run flag limits the delegate to
    ''' one run per view. The flag is read and set under _lock before the worker starts, so a
    ''' second activation cannot start another worker.
    ''' </summary>
    Private Sub WaitView_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _delegate IsNot Nothing Then
            Dim _hasRun As Boolean
            SyncLock _lock
                _hasRun = _delegateHasRun
                _delegateHasRun = True
            End SyncLock
            If Not _hasRun Then
                Dim _thread = New Thread(New ThreadStart(AddressOf RunCode))
                _thread.Start()
            End If
        End If

    End Sub

    Private Sub WaitView_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Load runs before the first Activated, so the form is placed before the worker thread
        ' starts.
        FormUtils.CenterChildFormInOwner(Me, _owner, False)
    End Sub
    Private Sub WaitView_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        _isClosing = True
    End Sub
#Region "Properties"
    ''' <summary>
    ''' These defaults replace any text argument of InitializeStatus equal to the "*EMPTY*" marker.
    ''' </summary>
    Public Shared ReadOnly Property DEFAULT_TITLE() As String
        Get
            Return "Processing, Please Wait..."
        End Get
    End Property

    Public Shared ReadOnly Property DEFAULT_MESS_LINE1() As String
        Get
            Return "Processing"
        End Get
    End Property

    Public Shared ReadOnly Property DEFAULT_MESS_LINE2() As String
        Get
            Return "(Please Wait...)"
        End Get
    End Property

#End Region

#Region "Public Members from IStatusView"

    ''' <summary>
    ''' Plain storage with no marshalling; the worker can record an outcome here for the caller to
    ''' read once the dialog returns.
    ''' </summary>
    Private _status As IStatusView.StatusMessages = IStatusView.StatusMessages.Unknown
    Property Status() As IStatusView.StatusMessages Implements IStatusView.Status
        Get
            Return _status
        End Get
        Set(ByVal value As IStatusView.StatusMessages)
            _status = value
        End Set
    End Property

    ''' <summary>
    ''' The setter marshals through SetProgressVisibleState but leaves _usingProgressBar as it is.
    ''' </summary>
    Property DisplayProgress() As Boolean Implements IStatusView.DisplayProgress
        Get
            Return uiProgress.Visible
        End Get
        Set(ByVal value As Boolean)
            SetProgressVisibleState(value)
        End Set
    End Property

    ReadOnly Property ThisForm() As System.Windows.Forms.Form Implements IStatusView.ThisForm
        Get
            Return Me
        End Get
    End Property

    ReadOnly Property Message1() As String Implements IStatusView.Message1
        Get
            Return uiWaitMessage1.Text
        End Get
    End Property

    ReadOnly Property Message2() As String Implements IStatusView.Message2
        Get
            Return uiWaitMessage2.Text
        End Get
    End Property

    ReadOnly Property IsClosing() As Boolean Implements IStatusView.IsClosing
        Get
            Return _isClosing
        End Get
    End Property
    Public Sub InitializeStatus(Optional ByVal title As String = "*EMPTY*", Optional ByVal messageLine1 As String = "*EMPTY*", Optional ByVal messageLine2 As String = "*EMPTY*", Optional ByVal showProgressBar As Boolean = False, Optional ByVal progressBarMax As Integer = 100, Optional ByVal progressBarStep As Integer = 1, Optional ByVal isTopMost As Boolean = True, Optional ByVal theDelegate As WaitViewDelegate = Nothing, Optional ByVal delegateState As Object = Nothing, Optional ByVal showCancelButton As Boolean = False) Implements IStatusView.InitializeStatus
        If InvokeRequired Then
            Me.Invoke(New InitializeDelegate(AddressOf InitializeStatus), New Object() {title, messageLine1, messageLine2, showProgressBar, progressBarMax, progressBarStep, isTopMost, theDelegate, delegateState, showCancelButton})
        Else
            ' Only the exact marker text selects a default; an empty string is shown as empty. For
            ' example, InitializeStatus("Upload") gives the title "Upload", line one "Processing"
            ' and line two "(Please Wait...)".
            If title = "*EMPTY*" Then title = WaitView.DEFAULT_TITLE
            If messageLine1 = "*EMPTY*" Then messageLine1 = WaitView.DEFAULT_MESS_LINE1
            If messageLine2 = "*EMPTY*" Then messageLine2 = WaitView.DEFAULT_MESS_LINE2
            Me.Text = title
            uiWaitMessage1.Text = messageLine1
            uiWaitMessage2.Text = messageLine2
            ' The bar is hidden and reset first, then shown again only when showProgressBar is
            ' True.
            uiProgress.Visible = False
            uiProgress.Maximum = progressBarMax
            uiProgress.Step = progressBarStep
            uiProgress.Value = 0
            Me.TopMost = isTopMost
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            ' The control box carries the title-bar close button that serves as cancel; closing
            ' through it raises FormClosing and sets _isClosing.
            Me.ControlBox = showCancelButton
            If showProgressBar Then
                _usingProgressBar = True
                uiProgress.Visible = True
            End If
            ' Passing Nothing keeps any delegate and state stored by an earlier call.
            If theDelegate IsNot Nothing Then
                _delegate = theDelegate
                _delegateState = delegateState
            End If
        End If
    End Sub

    Public Sub CloseView() Implements IStatusView.CloseView
        CloseForm()
    End Sub

    Public Sub ShowView() Implements IStatusView.ShowView
        ' Hops first to the owner's thread, then to the form's own thread, before showing the
        ' form.
        If (_owner IsNot Nothing) AndAlso _owner.InvokeRequired Then
            _owner.Invoke(New MethodInvoker(AddressOf ShowView))
            Exit Sub
        End If
        If InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ShowView))
        Else
            ' Show is modeless and returns at once; Refresh paints the texts now rather than
            ' waiting for the message loop.
            Me.Show(_owner)
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' A negative stepValue, such as the default -1, means use the bar's own Step.
    ''' </summary>
    Public Sub PerformProgressStep(Optional ByVal stepValue As Integer = -1) Implements IStatusView.PerformProgressStep
        If InvokeRequired Then
            Me.Invoke(New ProgressDelegate(AddressOf PerformProgressStep), New Object() {stepValue})
        Else
            If _usingProgressBar Then
                ' The room left is used to clamp at Maximum. With Maximum 100 and Value 95, a
                ' stepValue of 10 finds 5 <= 10 and adds 5, so Value ends at 100.
                Dim _difference As Integer = (uiProgress.Maximum - uiProgress.Value)
                If stepValue >= 0 Then
                    If _difference <= stepValue Then
                        uiProgress.Value += _difference
                    Else
                        uiProgress.Value += stepValue
                    End If
                Else
                    If _difference <= uiProgress.Step Then
                        uiProgress.Value += _difference
                    Else
                        uiProgress.PerformStep()
                    End If
                End If
                Me.Refresh()    ' The whole point of this method is to update viwer
            End If
        End If
    End Sub

    Public Sub SetProgressValue(ByVal value As Integer) Implements IStatusView.SetProgressValue
        If InvokeRequired Then
            Me.Invoke(New ProgressDelegate(AddressOf SetProgressValue), New Object() {value})
        Else
            If _usingProgressBar Then
                ' Make sure value is within range
                If value < uiProgress.Maximum Then
                    uiProgress.Value = value
                Else
                    uiProgress.Value = uiProgress.Maximum
                End If
                Me.Refresh()    ' The whole point of this method is to update viwer
            End If
        End If
    End Sub

    Public Sub UpdateMessage1(ByVal message As String) Implements IStatusView.UpdateMessage1
        If InvokeRequired Then
            Me.Invoke(New MessageDelegate(AddressOf UpdateMessage1), New Object() {message})
        Else
            uiWaitMessage1.Text = message
            Me.Refresh()
        End If
    End Sub

    Public Sub UpdateMessage2(ByVal message As String) Implements IStatusView.UpdateMessage2
        If InvokeRequired Then
            Me.Invoke(New MessageDelegate(AddressOf UpdateMessage2), New Object() {message})
        Else
            uiWaitMessage2.Text = message
            Me.Refresh()
        End If
    End Sub

    Public Sub ResetProgressIndication() Implements IStatusView.ResetProgressIndication
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ResetProgressIndication))
        Else
            If _usingProgressBar Then
                uiProgress.Value = 0
                Me.Refresh()
            End If
        End If
    End Sub

    Public Sub UpdateProgressMax(ByVal maxValue As Integer) Implements IStatusView.UpdateProgressMax
        If InvokeRequired Then
            Me.Invoke(New ProgressDelegate(AddressOf UpdateProgressMax), New Object() {maxValue})
        Else
            ' Unlike the progress methods this ignores _usingProgressBar; if the new maximum is
            ' below the current value, the ProgressBar lowers the value to match.
            uiProgress.Maximum = maxValue
        End If
    End Sub

    Public Sub UpdateProgressStep(ByVal stepValue As Integer) Implements IStatusView.UpdateProgressStep
        If InvokeRequired Then
            Me.Invoke(New ProgressDelegate(AddressOf UpdateProgressStep), New Object() {stepValue})
        Else
            uiProgress.Step = stepValue
        End If
    End Sub

#End Region

#Region "Private Procedures"
    ''' <summary>
    ''' This is the close delegate handed to the worker. Setting DialogResult to OK makes ShowDialog
    ''' return OK, and any exception, for example from Invoke after the form is gone, is swallowed.
    ''' </summary>
    Private Sub CloseForm()
        Try
            If Not _isClosing Then
                If InvokeRequired Then
                    Me.Invoke(New CloseFormDelegate(AddressOf CloseForm))
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The work delegate runs entirely on this new thread, so any screen changes it makes must go
    ''' through the view's methods, which marshal themselves.
    ''' </summary>
    Private Sub RunCode()
        SyncLock _lock
            _delegateHasRun = True
        End SyncLock
        _delegate.Invoke(AddressOf CloseForm, Me, _delegateState)
    End Sub
    ''' <summary>
    ''' Used by the DisplayProgress setter to change visibility from any thread.
    ''' </summary>
    Private Sub SetProgressVisibleState(ByVal state As Boolean)
        If InvokeRequired Then
            Me.Invoke(New ProgressVisibleDelegate(AddressOf SetProgressVisibleState), New Object() {state})
        Else
            uiProgress.Visible = state
        End If
    End Sub
#End Region

End Class
