Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents pbrPercent As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents filesizeLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents MOTD As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents textlbl As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.pbrPercent = New System.Windows.Forms.ProgressBar()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.filesizeLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.textlbl = New System.Windows.Forms.Label()
        Me.MOTD = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'pbrPercent
        '
        Me.pbrPercent.Location = New System.Drawing.Point(8, 119)
        Me.pbrPercent.Name = "pbrPercent"
        Me.pbrPercent.Size = New System.Drawing.Size(465, 20)
        Me.pbrPercent.TabIndex = 0
        '
        'cmdStart
        '
        Me.cmdStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStart.Location = New System.Drawing.Point(162, 145)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(167, 33)
        Me.cmdStart.TabIndex = 1
        Me.cmdStart.Text = "Check for Update"
        '
        'filesizeLabel
        '
        Me.filesizeLabel.BackColor = System.Drawing.SystemColors.Control
        Me.filesizeLabel.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.filesizeLabel.ForeColor = System.Drawing.Color.Black
        Me.filesizeLabel.Location = New System.Drawing.Point(7, 143)
        Me.filesizeLabel.Name = "filesizeLabel"
        Me.filesizeLabel.Size = New System.Drawing.Size(150, 17)
        Me.filesizeLabel.TabIndex = 4
        '
        'StatusLabel
        '
        Me.StatusLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StatusLabel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(13, 98)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(460, 18)
        Me.StatusLabel.TabIndex = 5
        '
        'textlbl
        '
        Me.textlbl.BackColor = System.Drawing.SystemColors.Control
        Me.textlbl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textlbl.ForeColor = System.Drawing.Color.Red
        Me.textlbl.Location = New System.Drawing.Point(38, 33)
        Me.textlbl.Name = "textlbl"
        Me.textlbl.Size = New System.Drawing.Size(400, 51)
        Me.textlbl.TabIndex = 6
        Me.textlbl.Text = "Before Updating please ensure Prilanix WebSurfer is Closed."
        '
        'MOTD
        '
        Me.MOTD.BackColor = System.Drawing.Color.White
        Me.MOTD.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MOTD.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MOTD.Location = New System.Drawing.Point(8, 203)
        Me.MOTD.Name = "MOTD"
        Me.MOTD.Size = New System.Drawing.Size(465, 56)
        Me.MOTD.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 181)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "About this Update:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(384, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "For Help and Information please visit  www.PrilanixSoftware.com/help/websurfer"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(485, 268)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MOTD)
        Me.Controls.Add(Me.textlbl)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.filesizeLabel)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.pbrPercent)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prilanix WebSurfer Update"
        Me.TransparencyKey = System.Drawing.Color.Firebrick
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
