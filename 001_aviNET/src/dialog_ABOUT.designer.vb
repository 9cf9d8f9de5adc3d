<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dialog_ABOUT
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dialog_ABOUT))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.picEMAIL = New System.Windows.Forms.PictureBox
        Me.picWWW = New System.Windows.Forms.PictureBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.picDONATE = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel1.SuspendLayout()
        CType(Me.picEMAIL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWWW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDONATE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.Panel1.Controls.Add(Me.picEMAIL)
        Me.Panel1.Controls.Add(Me.picWWW)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.picDONATE)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(2, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(419, 131)
        Me.Panel1.TabIndex = 0
        '
        'picEMAIL
        '
        Me.picEMAIL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picEMAIL.Image = CType(resources.GetObject("picEMAIL.Image"), System.Drawing.Image)
        Me.picEMAIL.Location = New System.Drawing.Point(351, 66)
        Me.picEMAIL.Name = "picEMAIL"
        Me.picEMAIL.Size = New System.Drawing.Size(60, 21)
        Me.picEMAIL.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picEMAIL.TabIndex = 37
        Me.picEMAIL.TabStop = False
        '
        'picWWW
        '
        Me.picWWW.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picWWW.Image = CType(resources.GetObject("picWWW.Image"), System.Drawing.Image)
        Me.picWWW.Location = New System.Drawing.Point(351, 40)
        Me.picWWW.Name = "picWWW"
        Me.picWWW.Size = New System.Drawing.Size(60, 21)
        Me.picWWW.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picWWW.TabIndex = 36
        Me.picWWW.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(351, 98)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(60, 27)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(135, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(264, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Name:"
        '
        'picDONATE
        '
        Me.picDONATE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picDONATE.Image = My.Resources.Resources.paypal
        Me.picDONATE.Location = New System.Drawing.Point(137, 10)
        Me.picDONATE.Name = "picDONATE"
        Me.picDONATE.Size = New System.Drawing.Size(62, 31)
        Me.picDONATE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picDONATE.TabIndex = 39
        Me.picDONATE.TabStop = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(204, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(207, 44)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "Please consider making a donation for avi.NET, Thank You."
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(135, 92)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(210, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Name:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.iconTV
        Me.PictureBox1.Location = New System.Drawing.Point(6, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(128, 128)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'dialog_ABOUT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(422, 135)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dialog_ABOUT"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picEMAIL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWWW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDONATE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picEMAIL As System.Windows.Forms.PictureBox
    Friend WithEvents picWWW As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents picDONATE As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
