<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.txtRoom = New System.Windows.Forms.TextBox()
        Me.txtNick = New System.Windows.Forms.TextBox()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(460, 70)
        Me.lblInfo.TabIndex = 0
        '
        'txtRoom
        '
        Me.txtRoom.Location = New System.Drawing.Point(12, 88)
        Me.txtRoom.Name = "txtRoom"
        Me.txtRoom.Size = New System.Drawing.Size(180, 20)
        Me.txtRoom.TabIndex = 1
        '
        'txtNick
        '
        Me.txtNick.Location = New System.Drawing.Point(198, 88)
        Me.txtNick.Name = "txtNick"
        Me.txtNick.Size = New System.Drawing.Size(150, 20)
        Me.txtNick.TabIndex = 2
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(354, 86)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(118, 23)
        Me.btnFind.TabIndex = 3
        Me.btnFind.Text = "Find nick in room"
        Me.btnFind.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 118)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(460, 20)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "Type a room name and a nick, then find the nick in the room."
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 147)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.txtNick)
        Me.Controls.Add(Me.txtRoom)
        Me.Controls.Add(Me.lblInfo)
        Me.Name = "frmMain"
        Me.Text = "Room Nick Finder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents txtRoom As System.Windows.Forms.TextBox
    Friend WithEvents txtNick As System.Windows.Forms.TextBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label

End Class
