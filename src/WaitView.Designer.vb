<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WaitView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents uiProgress As System.Windows.Forms.ProgressBar
    Public WithEvents uiWaitMessage1 As System.Windows.Forms.Label
    Public WithEvents uiWaitMessage2 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WaitView))
        Me.uiProgress = New System.Windows.Forms.ProgressBar()
        Me.uiWaitMessage1 = New System.Windows.Forms.Label()
        Me.uiWaitMessage2 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'uiProgress
        '
        resources.ApplyResources(Me.uiProgress, "uiProgress")
        Me.uiProgress.Name = "uiProgress"
        '
        'uiWaitMessage1
        '
        resources.ApplyResources(Me.uiWaitMessage1, "uiWaitMessage1")
        Me.uiWaitMessage1.Name = "uiWaitMessage1"
        '
        'uiWaitMessage2
        '
        resources.ApplyResources(Me.uiWaitMessage2, "uiWaitMessage2")
        Me.uiWaitMessage2.Name = "uiWaitMessage2"
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.uiProgress, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.uiWaitMessage2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.uiWaitMessage1, 0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'WaitView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WaitView"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
End Class
