''' <summary>
''' The contract a worker delegate gets for driving the wait view. WaitView moves most members onto
''' the UI thread itself, but Status and IsClosing are read and written without that.
''' </summary>
Public Interface IStatusView
    ''' <summary>
    ''' Unknown is the first member, value 0, and WaitView's starting status. Members keep their
    ''' numbers only while the order stays, so add new ones at the end.
    ''' </summary>
    Enum StatusMessages
        Unknown
        OperationSuccess
        UploadSuccess
        UploadFailed
        CommError
        ProgrammingError
        ApplicationError
        ApplicationAbortRequest
        AccessDenied
        FileNotCompatible
        InvalidDevice
        InvalidDeviceResponse
        StyleUpgradeSuccess
        StyleUpgradeFailed
        SerialNumberError
        StyleNumberError
    End Enum

    Property Status() As StatusMessages
    Property DisplayProgress() As Boolean
    ReadOnly Property ThisForm() As System.Windows.Forms.Form
    ReadOnly Property Message1() As String
    ReadOnly Property Message2() As String
    ''' <summary>
    ''' Turns true once the form starts closing, including through the close box, so a long delegate
    ''' can poll it and stop early.
    ''' </summary>
    ReadOnly Property IsClosing() As Boolean
    ''' <summary>
    ''' Set up all parameters on screen with these values
    ''' </summary>
    ''' <param name="title">Text to be displayed on the form's title bar</param>
    ''' <param name="messageLine1">Text to be displayed in the first (or only) line of the message on the viewer</param>
    ''' <param name="messageLine2">Text to be displayed in the second line of the message on the viewer</param>
    ''' <param name="showProgressBar">If true, a progress bar will be displayed</param>
    ''' <param name="progressBarMax">The value at which the progress bar will be 100%</param>
    ''' <param name="progressBarStep">The amount that the progress bar will be incremented when it is stepped</param>
    ''' <param name="isTopMost">If true, the viwer will be always on top of other forms</param>
    ''' <param name="theDelegate">The method that will be run in a separate thread once the viewer is activated.</param>
    ''' <param name="delegateState">The object that will passed to the given method when run</param>
    ''' <param name="showCancelButton">If true, a cancel button will be displayed on the form's title bar</param>
    ''' <remarks>
    ''' Parameter passed must be as follows:
    ''' <list type="bullet">
    ''' <item>theDelegate must be of type Studio.Common.StatusViewWaitForm.WaitViewDelegate</item>
    ''' <item>  That method is a "procedure", takes 3 parameters.
    ''' <list type="number">
    ''' <item>The first is a delegate that probably should be invoked when it's work is done, almost certainly this delegate will close the WaitForm</item>
    ''' <item>The second parameter is a Studio.Common.StatusViewWaitForm given to the method so that it can, if needed, interact with the form between
    ''' when it is shown until it is closed.</item>
    ''' <item>The third parameter is the state used by the object calling ShowView and can be whatever the calling object will accept.</item>
    ''' </list>
    ''' </item>
    ''' <item>
    ''' If the calling object, which, realistically will be this WaitForm which has been instanciated, modified and displayed, requires information from the
    ''' method to continue, the method must pass the information back to the caller.  For that reason, you likely always want to pass a "state" object to
    ''' the method which has placeholder(s) or can be modified to hold the necessary information
    ''' </item>
    ''' </list>
    ''' </remarks>
    Sub InitializeStatus(Optional ByVal title As String = "*EMPTY*", Optional ByVal messageLine1 As String = "*EMPTY*", Optional ByVal messageLine2 As String = "*EMPTY*", Optional ByVal showProgressBar As Boolean = False, Optional ByVal progressBarMax As Integer = 100, Optional ByVal progressBarStep As Integer = 1, Optional ByVal isTopMost As Boolean = True, Optional ByVal theDelegate As WaitView.WaitViewDelegate = Nothing, Optional ByVal delegateState As Object = Nothing, Optional ByVal showCancelButton As Boolean = False)
    ''' <summary>
    ''' Shows the view without blocking the caller.
    ''' </summary>
    Sub ShowView()
    Sub CloseView()
    ''' <summary>
    ''' Any negative stepValue, -1 by default, steps by the amount set with UpdateProgressStep or
    ''' InitializeStatus.
    ''' </summary>
    Sub PerformProgressStep(Optional ByVal stepValue As Integer = -1)
    ''' <summary>
    ''' Values past the maximum are clamped to it.
    ''' </summary>
    Sub SetProgressValue(ByVal value As Integer)
    Sub UpdateMessage1(ByVal message As String)
    Sub UpdateMessage2(ByVal message As String)
    Sub UpdateProgressMax(ByVal maxValue As Integer)
    Sub UpdateProgressStep(ByVal stepValue As Integer)
    Sub ResetProgressIndication()
End Interface
