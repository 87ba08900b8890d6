<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigureView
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.uiTelnetData = New System.Windows.Forms.TextBox()
        Me.uiResponse = New System.Windows.Forms.TextBox()
        Me.uiResponseLabel = New System.Windows.Forms.Label()
        Me.uiClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'uiTelnetData
        '
        Me.uiTelnetData.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uiTelnetData.Location = New System.Drawing.Point(12, 12)
        Me.uiTelnetData.Multiline = True
        Me.uiTelnetData.Name = "uiTelnetData"
        Me.uiTelnetData.ReadOnly = True
        Me.uiTelnetData.Size = New System.Drawing.Size(485, 212)
        Me.uiTelnetData.TabIndex = 0
        Me.uiTelnetData.TabStop = False
        '
        'uiResponse
        '
        Me.uiResponse.Location = New System.Drawing.Point(12, 243)
        Me.uiResponse.Name = "uiResponse"
        Me.uiResponse.Size = New System.Drawing.Size(230, 20)
        Me.uiResponse.TabIndex = 1
        '
        'uiResponseLabel
        '
        Me.uiResponseLabel.AutoSize = True
        Me.uiResponseLabel.Location = New System.Drawing.Point(12, 227)
        Me.uiResponseLabel.Name = "uiResponseLabel"
        Me.uiResponseLabel.Size = New System.Drawing.Size(55, 13)
        Me.uiResponseLabel.TabIndex = 2
        Me.uiResponseLabel.Text = "Response"
        '
        'uiClose
        '
        Me.uiClose.Location = New System.Drawing.Point(422, 240)
        Me.uiClose.Name = "uiClose"
        Me.uiClose.Size = New System.Drawing.Size(75, 23)
        Me.uiClose.TabIndex = 3
        Me.uiClose.Text = "Close"
        Me.uiClose.UseVisualStyleBackColor = True
        '
        'ConfigureView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 271)
        Me.ControlBox = False
        Me.Controls.Add(Me.uiClose)
        Me.Controls.Add(Me.uiResponseLabel)
        Me.Controls.Add(Me.uiResponse)
        Me.Controls.Add(Me.uiTelnetData)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ConfigureView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ConfigureView"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiTelnetData As System.Windows.Forms.TextBox
    Friend WithEvents uiResponse As System.Windows.Forms.TextBox
    Friend WithEvents uiResponseLabel As System.Windows.Forms.Label
    Friend WithEvents uiClose As System.Windows.Forms.Button
End Class
