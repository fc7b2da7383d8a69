<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ModesList = New System.Windows.Forms.ListBox()
        Me.WindowedCheckBox = New System.Windows.Forms.CheckBox()
        Me.PlayButton = New System.Windows.Forms.Button()
        Me.EditorButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ModesList
        '
        Me.ModesList.Location = New System.Drawing.Point(12, 12)
        Me.ModesList.Name = "ModesList"
        Me.ModesList.Size = New System.Drawing.Size(200, 134)
        Me.ModesList.TabIndex = 0
        '
        'WindowedCheckBox
        '
        Me.WindowedCheckBox.Location = New System.Drawing.Point(12, 152)
        Me.WindowedCheckBox.Name = "WindowedCheckBox"
        Me.WindowedCheckBox.Size = New System.Drawing.Size(200, 24)
        Me.WindowedCheckBox.TabIndex = 1
        Me.WindowedCheckBox.Text = "Windowed"
        '
        'PlayButton
        '
        Me.PlayButton.Location = New System.Drawing.Point(12, 182)
        Me.PlayButton.Name = "PlayButton"
        Me.PlayButton.Size = New System.Drawing.Size(97, 28)
        Me.PlayButton.TabIndex = 2
        Me.PlayButton.Text = "Play"
        '
        'EditorButton
        '
        Me.EditorButton.Location = New System.Drawing.Point(115, 182)
        Me.EditorButton.Name = "EditorButton"
        Me.EditorButton.Size = New System.Drawing.Size(97, 28)
        Me.EditorButton.TabIndex = 3
        Me.EditorButton.Text = "Map editor"
        '
        'MainForm
        '
        Me.AcceptButton = Me.PlayButton
        Me.ClientSize = New System.Drawing.Size(224, 222)
        Me.Controls.Add(Me.ModesList)
        Me.Controls.Add(Me.WindowedCheckBox)
        Me.Controls.Add(Me.PlayButton)
        Me.Controls.Add(Me.EditorButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Geek fight"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ModesList As System.Windows.Forms.ListBox
    Friend WithEvents WindowedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents EditorButton As System.Windows.Forms.Button

End Class
