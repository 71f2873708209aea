<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides Dispose to clean up the component list.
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FullScreenCheckBox = New System.Windows.Forms.CheckBox
        Me.PlayButton = New System.Windows.Forms.Button
        Me.EditorButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'FullScreenCheckBox
        '
        Me.FullScreenCheckBox.Location = New System.Drawing.Point(12, 12)
        Me.FullScreenCheckBox.Name = "FullScreenCheckBox"
        Me.FullScreenCheckBox.Size = New System.Drawing.Size(160, 24)
        Me.FullScreenCheckBox.TabIndex = 0
        Me.FullScreenCheckBox.Text = "Full screen"
        Me.FullScreenCheckBox.UseVisualStyleBackColor = True
        '
        'PlayButton
        '
        Me.PlayButton.Location = New System.Drawing.Point(12, 42)
        Me.PlayButton.Name = "PlayButton"
        Me.PlayButton.Size = New System.Drawing.Size(77, 34)
        Me.PlayButton.TabIndex = 1
        Me.PlayButton.Text = "Play"
        Me.PlayButton.UseVisualStyleBackColor = True
        '
        'EditorButton
        '
        Me.EditorButton.Location = New System.Drawing.Point(95, 42)
        Me.EditorButton.Name = "EditorButton"
        Me.EditorButton.Size = New System.Drawing.Size(77, 34)
        Me.EditorButton.TabIndex = 2
        Me.EditorButton.Text = "Map editor"
        Me.EditorButton.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(184, 88)
        Me.Controls.Add(Me.EditorButton)
        Me.Controls.Add(Me.PlayButton)
        Me.Controls.Add(Me.FullScreenCheckBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Geek fight"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FullScreenCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents EditorButton As System.Windows.Forms.Button
End Class
