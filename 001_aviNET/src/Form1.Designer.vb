Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.comboSUBS = New System.Windows.Forms.ComboBox
        Me.radioXVID = New System.Windows.Forms.RadioButton
        Me.radioDIVX = New System.Windows.Forms.RadioButton
        Me.comboAUDIO = New System.Windows.Forms.ComboBox
        Me.textSIZE = New System.Windows.Forms.TextBox
        Me.textBITRATE = New System.Windows.Forms.TextBox
        Me.comboSIZE = New System.Windows.Forms.ComboBox
        Me.listBATCH = New System.Windows.Forms.ListBox
        Me.MenuBatch = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuBatch_UP = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuBatch_DELETE = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuBatch_DOWN = New System.Windows.Forms.ToolStripMenuItem
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TMdisplay = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.outD = New System.Windows.Forms.SaveFileDialog
        Me.inD = New System.Windows.Forms.OpenFileDialog
        Me.textAVI = New System.Windows.Forms.TextBox
        Me.textMPG = New System.Windows.Forms.TextBox
        Me.bSAVE = New System.Windows.Forms.Button
        Me.bLOAD = New System.Windows.Forms.Button
        Me.bADD = New System.Windows.Forms.Button
        Me.bSTART = New System.Windows.Forms.Button
        Me.bOUT = New System.Windows.Forms.Button
        Me.bIN = New System.Windows.Forms.Button
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.MenuConvert = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuConvert_MINIMISE = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuConvert_LINE1 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuConvert_ABOUT = New System.Windows.Forms.ToolStripMenuItem
        Me.gbMISC = New System.Windows.Forms.GroupBox
        Me.checkDELETE = New System.Windows.Forms.CheckBox
        Me.checkSHUTDOWN = New System.Windows.Forms.CheckBox
        Me.gbSIZE = New System.Windows.Forms.GroupBox
        Me.pAR_MORE = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.comboWIDTH = New System.Windows.Forms.ComboBox
        Me.pAR_LESS = New System.Windows.Forms.PictureBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.textAUDIOTYPE = New System.Windows.Forms.TextBox
        Me.textAUDIO = New System.Windows.Forms.TextBox
        Me.comboAUDIOTYPE = New System.Windows.Forms.ComboBox
        Me.comboSUBSTYPE = New System.Windows.Forms.ComboBox
        Me.textQUANT = New System.Windows.Forms.TextBox
        Me.comboQUANT = New System.Windows.Forms.ComboBox
        Me.comboBITRATE = New System.Windows.Forms.ComboBox
        Me.gbCUT = New System.Windows.Forms.GroupBox
        Me.lTrimV = New System.Windows.Forms.Label
        Me.lTrimH = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.pCUT_V_MORE = New System.Windows.Forms.PictureBox
        Me.pCUT_V_LESS = New System.Windows.Forms.PictureBox
        Me.pCUT_H_MORE = New System.Windows.Forms.PictureBox
        Me.pCUT_H_LESS = New System.Windows.Forms.PictureBox
        Me.gbCODEC = New System.Windows.Forms.GroupBox
        Me.checkHQ = New System.Windows.Forms.CheckBox
        Me.MenuPreview = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuPreview_PLAY = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_PAUSE = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_LINE1 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuPreview_ADVANCED = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_RATIO = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_LINE3 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuPreview_MAX = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_MIN = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_MUTE = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuPreview_LINE2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuPreview_ABOUT = New System.Windows.Forms.ToolStripMenuItem
        Me.tbPOSITION = New System.Windows.Forms.TrackBar
        Me.checkINTERLACED = New System.Windows.Forms.CheckBox
        Me.tbAUTOCROP = New System.Windows.Forms.TrackBar
        Me.tbSMOOTH = New System.Windows.Forms.TrackBar
        Me.Label2 = New System.Windows.Forms.Label
        Me.gbFILTERS = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.lTIME = New System.Windows.Forms.Label
        Me.labelDEINTMESSAGE = New System.Windows.Forms.Label
        Me.labelHDTV = New System.Windows.Forms.Label
        Me.TLP_DISPLAY = New System.Windows.Forms.TableLayoutPanel
        Me.lLENGTH = New System.Windows.Forms.Label
        Me.lQF = New System.Windows.Forms.Label
        Me.lDAR = New System.Windows.Forms.Label
        Me.lSIZE = New System.Windows.Forms.Label
        Me.lTYPE = New System.Windows.Forms.Label
        Me.labelDISPLAY = New System.Windows.Forms.Label
        Me.pLENGTH = New System.Windows.Forms.PictureBox
        Me.pQF = New System.Windows.Forms.PictureBox
        Me.pDAR = New System.Windows.Forms.PictureBox
        Me.pSIZE = New System.Windows.Forms.PictureBox
        Me.pTYPE = New System.Windows.Forms.PictureBox
        Me.panelPROGRESS = New System.Windows.Forms.Panel
        Me.labelPROGRESS = New System.Windows.Forms.Label
        Me.previewSCREEN = New System.Windows.Forms.PictureBox
        Me.previewBG = New System.Windows.Forms.PictureBox
        Me.MenuBatch.SuspendLayout()
        Me.MenuConvert.SuspendLayout()
        Me.gbMISC.SuspendLayout()
        Me.gbSIZE.SuspendLayout()
        CType(Me.pAR_MORE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pAR_LESS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.gbCUT.SuspendLayout()
        CType(Me.pCUT_V_MORE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pCUT_V_LESS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pCUT_H_MORE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pCUT_H_LESS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCODEC.SuspendLayout()
        Me.MenuPreview.SuspendLayout()
        CType(Me.tbPOSITION, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAUTOCROP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbSMOOTH, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFILTERS.SuspendLayout()
        Me.TLP_DISPLAY.SuspendLayout()
        CType(Me.pLENGTH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pQF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pDAR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pSIZE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pTYPE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelPROGRESS.SuspendLayout()
        CType(Me.previewSCREEN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.previewBG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'comboSUBS
        '
        Me.comboSUBS.BackColor = System.Drawing.SystemColors.Window
        Me.comboSUBS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboSUBS.Location = New System.Drawing.Point(5, 166)
        Me.comboSUBS.Name = "comboSUBS"
        Me.comboSUBS.Size = New System.Drawing.Size(188, 21)
        Me.comboSUBS.TabIndex = 18
        '
        'radioXVID
        '
        Me.radioXVID.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.radioXVID.Location = New System.Drawing.Point(120, 16)
        Me.radioXVID.Name = "radioXVID"
        Me.radioXVID.Size = New System.Drawing.Size(76, 16)
        Me.radioXVID.TabIndex = 25
        Me.radioXVID.Text = "XviD 1.2.2"
        '
        'radioDIVX
        '
        Me.radioDIVX.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.radioDIVX.Location = New System.Drawing.Point(5, 16)
        Me.radioDIVX.Name = "radioDIVX"
        Me.radioDIVX.Size = New System.Drawing.Size(92, 16)
        Me.radioDIVX.TabIndex = 24
        Me.radioDIVX.Text = "DivX 7 (6.9.1)"
        '
        'comboAUDIO
        '
        Me.comboAUDIO.BackColor = System.Drawing.SystemColors.Window
        Me.comboAUDIO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAUDIO.Location = New System.Drawing.Point(5, 101)
        Me.comboAUDIO.Name = "comboAUDIO"
        Me.comboAUDIO.Size = New System.Drawing.Size(140, 21)
        Me.comboAUDIO.TabIndex = 14
        '
        'textSIZE
        '
        Me.textSIZE.BackColor = System.Drawing.SystemColors.Window
        Me.textSIZE.Location = New System.Drawing.Point(153, 7)
        Me.textSIZE.MaxLength = 4
        Me.textSIZE.Name = "textSIZE"
        Me.textSIZE.Size = New System.Drawing.Size(40, 22)
        Me.textSIZE.TabIndex = 9
        Me.textSIZE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.textSIZE.WordWrap = False
        '
        'textBITRATE
        '
        Me.textBITRATE.BackColor = System.Drawing.SystemColors.Window
        Me.textBITRATE.Location = New System.Drawing.Point(153, 36)
        Me.textBITRATE.MaxLength = 4
        Me.textBITRATE.Name = "textBITRATE"
        Me.textBITRATE.Size = New System.Drawing.Size(40, 22)
        Me.textBITRATE.TabIndex = 11
        Me.textBITRATE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'comboSIZE
        '
        Me.comboSIZE.BackColor = System.Drawing.SystemColors.Window
        Me.comboSIZE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboSIZE.Items.AddRange(New Object() {" Convert to Size (MB)", "   350 MB       (0.5 CD)", "   700 MB       (1.0 CD)", "   896 MB    (.20 DVD)", " 1120 MB    (.25 DVD)", " 1493 MB    (.33 DVD)", " 2040 MB  (maximum)"})
        Me.comboSIZE.Location = New System.Drawing.Point(5, 7)
        Me.comboSIZE.Name = "comboSIZE"
        Me.comboSIZE.Size = New System.Drawing.Size(140, 21)
        Me.comboSIZE.TabIndex = 8
        '
        'listBATCH
        '
        Me.listBATCH.ContextMenuStrip = Me.MenuBatch
        Me.listBATCH.IntegralHeight = False
        Me.listBATCH.Location = New System.Drawing.Point(5, 134)
        Me.listBATCH.Name = "listBATCH"
        Me.listBATCH.ScrollAlwaysVisible = True
        Me.listBATCH.Size = New System.Drawing.Size(188, 82)
        Me.listBATCH.TabIndex = 7
        '
        'MenuBatch
        '
        Me.MenuBatch.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuBatch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuBatch_UP, Me.MenuBatch_DELETE, Me.MenuBatch_DOWN})
        Me.MenuBatch.Name = "MenuBatch"
        Me.MenuBatch.Size = New System.Drawing.Size(137, 70)
        '
        'MenuBatch_UP
        '
        Me.MenuBatch_UP.Image = My.Resources.Resources.up
        Me.MenuBatch_UP.Name = "MenuBatch_UP"
        Me.MenuBatch_UP.Size = New System.Drawing.Size(136, 22)
        Me.MenuBatch_UP.Text = "Move Up"
        '
        'MenuBatch_DELETE
        '
        Me.MenuBatch_DELETE.Image = My.Resources.Resources.delete
        Me.MenuBatch_DELETE.Name = "MenuBatch_DELETE"
        Me.MenuBatch_DELETE.Size = New System.Drawing.Size(136, 22)
        Me.MenuBatch_DELETE.Text = "Delete"
        '
        'MenuBatch_DOWN
        '
        Me.MenuBatch_DOWN.Image = My.Resources.Resources.down
        Me.MenuBatch_DOWN.Name = "MenuBatch_DOWN"
        Me.MenuBatch_DOWN.Size = New System.Drawing.Size(136, 22)
        Me.MenuBatch_DOWN.Text = "Move Down"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "avi.NET"
        '
        'TMdisplay
        '
        Me.TMdisplay.Interval = 1000
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Job Information"
        '
        'outD
        '
        '
        'inD
        '
        '
        'textAVI
        '
        Me.textAVI.Location = New System.Drawing.Point(5, 70)
        Me.textAVI.Name = "textAVI"
        Me.textAVI.ReadOnly = True
        Me.textAVI.Size = New System.Drawing.Size(188, 22)
        Me.textAVI.TabIndex = 0
        '
        'textMPG
        '
        Me.textMPG.Location = New System.Drawing.Point(5, 40)
        Me.textMPG.Name = "textMPG"
        Me.textMPG.ReadOnly = True
        Me.textMPG.Size = New System.Drawing.Size(188, 22)
        Me.textMPG.TabIndex = 0
        '
        'bSAVE
        '
        Me.bSAVE.Location = New System.Drawing.Point(134, 99)
        Me.bSAVE.Name = "bSAVE"
        Me.bSAVE.Size = New System.Drawing.Size(60, 28)
        Me.bSAVE.TabIndex = 6
        Me.bSAVE.Text = "SAVE"
        Me.bSAVE.UseVisualStyleBackColor = True
        '
        'bLOAD
        '
        Me.bLOAD.Location = New System.Drawing.Point(69, 99)
        Me.bLOAD.Name = "bLOAD"
        Me.bLOAD.Size = New System.Drawing.Size(60, 28)
        Me.bLOAD.TabIndex = 5
        Me.bLOAD.Text = "LOAD"
        Me.bLOAD.UseVisualStyleBackColor = True
        '
        'bADD
        '
        Me.bADD.Location = New System.Drawing.Point(4, 99)
        Me.bADD.Name = "bADD"
        Me.bADD.Size = New System.Drawing.Size(60, 28)
        Me.bADD.TabIndex = 4
        Me.bADD.Text = "ADD"
        Me.bADD.UseVisualStyleBackColor = True
        '
        'bSTART
        '
        Me.bSTART.BackColor = System.Drawing.Color.Transparent
        Me.bSTART.Location = New System.Drawing.Point(134, 6)
        Me.bSTART.Name = "bSTART"
        Me.bSTART.Size = New System.Drawing.Size(60, 27)
        Me.bSTART.TabIndex = 3
        Me.bSTART.Text = "START"
        Me.bSTART.UseVisualStyleBackColor = True
        '
        'bOUT
        '
        Me.bOUT.Location = New System.Drawing.Point(69, 6)
        Me.bOUT.Name = "bOUT"
        Me.bOUT.Size = New System.Drawing.Size(60, 27)
        Me.bOUT.TabIndex = 2
        Me.bOUT.Text = "OUT"
        Me.bOUT.UseVisualStyleBackColor = True
        '
        'bIN
        '
        Me.bIN.Location = New System.Drawing.Point(4, 6)
        Me.bIN.Name = "bIN"
        Me.bIN.Size = New System.Drawing.Size(60, 27)
        Me.bIN.TabIndex = 1
        Me.bIN.Text = "IN"
        Me.bIN.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.BackColor = System.Drawing.Color.Black
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListBox1.ContextMenuStrip = Me.MenuConvert
        Me.ListBox1.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ListBox1.IntegralHeight = False
        Me.ListBox1.ItemHeight = 11
        Me.ListBox1.Location = New System.Drawing.Point(223, 9)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.ScrollAlwaysVisible = True
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ListBox1.Size = New System.Drawing.Size(720, 576)
        Me.ListBox1.TabIndex = 4
        '
        'MenuConvert
        '
        Me.MenuConvert.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuConvert.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuConvert_MINIMISE, Me.MenuConvert_LINE1, Me.MenuConvert_ABOUT})
        Me.MenuConvert.Name = "MenuConvert"
        Me.MenuConvert.Size = New System.Drawing.Size(159, 54)
        '
        'MenuConvert_MINIMISE
        '
        Me.MenuConvert_MINIMISE.Image = My.Resources.Resources.min
        Me.MenuConvert_MINIMISE.Name = "MenuConvert_MINIMISE"
        Me.MenuConvert_MINIMISE.Size = New System.Drawing.Size(158, 22)
        Me.MenuConvert_MINIMISE.Text = "Minimise To Tray"
        '
        'MenuConvert_LINE1
        '
        Me.MenuConvert_LINE1.Name = "MenuConvert_LINE1"
        Me.MenuConvert_LINE1.Size = New System.Drawing.Size(155, 6)
        '
        'MenuConvert_ABOUT
        '
        Me.MenuConvert_ABOUT.Image = My.Resources.Resources.info
        Me.MenuConvert_ABOUT.Name = "MenuConvert_ABOUT"
        Me.MenuConvert_ABOUT.Size = New System.Drawing.Size(158, 22)
        Me.MenuConvert_ABOUT.Text = "About"
        '
        'gbMISC
        '
        Me.gbMISC.Controls.Add(Me.checkDELETE)
        Me.gbMISC.Controls.Add(Me.checkSHUTDOWN)
        Me.gbMISC.Location = New System.Drawing.Point(8, 542)
        Me.gbMISC.Name = "gbMISC"
        Me.gbMISC.Size = New System.Drawing.Size(206, 60)
        Me.gbMISC.TabIndex = 69
        Me.gbMISC.TabStop = False
        Me.gbMISC.Text = "options.MISC"
        '
        'checkDELETE
        '
        Me.checkDELETE.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkDELETE.Location = New System.Drawing.Point(5, 16)
        Me.checkDELETE.Name = "checkDELETE"
        Me.checkDELETE.Size = New System.Drawing.Size(191, 18)
        Me.checkDELETE.TabIndex = 27
        Me.checkDELETE.Text = "Remove .TEMP Files and Folder"
        '
        'checkSHUTDOWN
        '
        Me.checkSHUTDOWN.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkSHUTDOWN.Location = New System.Drawing.Point(5, 36)
        Me.checkSHUTDOWN.Name = "checkSHUTDOWN"
        Me.checkSHUTDOWN.Size = New System.Drawing.Size(191, 18)
        Me.checkSHUTDOWN.TabIndex = 28
        Me.checkSHUTDOWN.Text = "Shutdown PC after Conversion"
        '
        'gbSIZE
        '
        Me.gbSIZE.Controls.Add(Me.pAR_MORE)
        Me.gbSIZE.Controls.Add(Me.Label3)
        Me.gbSIZE.Controls.Add(Me.comboWIDTH)
        Me.gbSIZE.Controls.Add(Me.pAR_LESS)
        Me.gbSIZE.Location = New System.Drawing.Point(8, 289)
        Me.gbSIZE.Name = "gbSIZE"
        Me.gbSIZE.Size = New System.Drawing.Size(206, 48)
        Me.gbSIZE.TabIndex = 70
        Me.gbSIZE.TabStop = False
        Me.gbSIZE.Text = "screen.SIZE"
        '
        'pAR_MORE
        '
        Me.pAR_MORE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pAR_MORE.Image = My.Resources.Resources.plus
        Me.pAR_MORE.Location = New System.Drawing.Point(181, 20)
        Me.pAR_MORE.Name = "pAR_MORE"
        Me.pAR_MORE.Size = New System.Drawing.Size(16, 16)
        Me.pAR_MORE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pAR_MORE.TabIndex = 75
        Me.pAR_MORE.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(114, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 76
        Me.Label3.Text = "Height:"
        '
        'comboWIDTH
        '
        Me.comboWIDTH.BackColor = System.Drawing.SystemColors.Window
        Me.comboWIDTH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboWIDTH.Items.AddRange(New Object() {" Width: 720 ", " Width: 640 ", " Width: 560", " Width: 480 ", " Width: 320 "})
        Me.comboWIDTH.Location = New System.Drawing.Point(9, 18)
        Me.comboWIDTH.Name = "comboWIDTH"
        Me.comboWIDTH.Size = New System.Drawing.Size(88, 21)
        Me.comboWIDTH.TabIndex = 20
        '
        'pAR_LESS
        '
        Me.pAR_LESS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pAR_LESS.Image = My.Resources.Resources.minus
        Me.pAR_LESS.Location = New System.Drawing.Point(161, 20)
        Me.pAR_LESS.Name = "pAR_LESS"
        Me.pAR_LESS.Size = New System.Drawing.Size(16, 16)
        Me.pAR_LESS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pAR_LESS.TabIndex = 74
        Me.pAR_LESS.TabStop = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.ItemSize = New System.Drawing.Size(102, 18)
        Me.TabControl1.Location = New System.Drawing.Point(8, 9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(208, 248)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.bSAVE)
        Me.TabPage1.Controls.Add(Me.textAVI)
        Me.TabPage1.Controls.Add(Me.bIN)
        Me.TabPage1.Controls.Add(Me.listBATCH)
        Me.TabPage1.Controls.Add(Me.bLOAD)
        Me.TabPage1.Controls.Add(Me.textMPG)
        Me.TabPage1.Controls.Add(Me.bOUT)
        Me.TabPage1.Controls.Add(Me.bADD)
        Me.TabPage1.Controls.Add(Me.bSTART)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(200, 222)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "input.FILE"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.textAUDIOTYPE)
        Me.TabPage2.Controls.Add(Me.textAUDIO)
        Me.TabPage2.Controls.Add(Me.comboSUBS)
        Me.TabPage2.Controls.Add(Me.comboAUDIO)
        Me.TabPage2.Controls.Add(Me.comboAUDIOTYPE)
        Me.TabPage2.Controls.Add(Me.comboSUBSTYPE)
        Me.TabPage2.Controls.Add(Me.textQUANT)
        Me.TabPage2.Controls.Add(Me.comboQUANT)
        Me.TabPage2.Controls.Add(Me.comboBITRATE)
        Me.TabPage2.Controls.Add(Me.comboSIZE)
        Me.TabPage2.Controls.Add(Me.textBITRATE)
        Me.TabPage2.Controls.Add(Me.textSIZE)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(200, 222)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "av.OPTIONS"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'textAUDIOTYPE
        '
        Me.textAUDIOTYPE.BackColor = System.Drawing.SystemColors.Window
        Me.textAUDIOTYPE.Location = New System.Drawing.Point(153, 130)
        Me.textAUDIOTYPE.MaxLength = 4
        Me.textAUDIOTYPE.Name = "textAUDIOTYPE"
        Me.textAUDIOTYPE.ReadOnly = True
        Me.textAUDIOTYPE.Size = New System.Drawing.Size(40, 22)
        Me.textAUDIOTYPE.TabIndex = 17
        Me.textAUDIOTYPE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'textAUDIO
        '
        Me.textAUDIO.BackColor = System.Drawing.SystemColors.Window
        Me.textAUDIO.Location = New System.Drawing.Point(153, 101)
        Me.textAUDIO.MaxLength = 4
        Me.textAUDIO.Name = "textAUDIO"
        Me.textAUDIO.ReadOnly = True
        Me.textAUDIO.Size = New System.Drawing.Size(40, 22)
        Me.textAUDIO.TabIndex = 15
        Me.textAUDIO.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'comboAUDIOTYPE
        '
        Me.comboAUDIOTYPE.BackColor = System.Drawing.SystemColors.Window
        Me.comboAUDIOTYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAUDIOTYPE.Location = New System.Drawing.Point(5, 130)
        Me.comboAUDIOTYPE.Name = "comboAUDIOTYPE"
        Me.comboAUDIOTYPE.Size = New System.Drawing.Size(140, 21)
        Me.comboAUDIOTYPE.TabIndex = 16
        '
        'comboSUBSTYPE
        '
        Me.comboSUBSTYPE.BackColor = System.Drawing.SystemColors.Window
        Me.comboSUBSTYPE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboSUBSTYPE.Location = New System.Drawing.Point(5, 195)
        Me.comboSUBSTYPE.Name = "comboSUBSTYPE"
        Me.comboSUBSTYPE.Size = New System.Drawing.Size(188, 21)
        Me.comboSUBSTYPE.TabIndex = 19
        '
        'textQUANT
        '
        Me.textQUANT.BackColor = System.Drawing.SystemColors.Window
        Me.textQUANT.Location = New System.Drawing.Point(153, 65)
        Me.textQUANT.MaxLength = 4
        Me.textQUANT.Name = "textQUANT"
        Me.textQUANT.ReadOnly = True
        Me.textQUANT.Size = New System.Drawing.Size(40, 22)
        Me.textQUANT.TabIndex = 13
        Me.textQUANT.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'comboQUANT
        '
        Me.comboQUANT.BackColor = System.Drawing.SystemColors.Window
        Me.comboQUANT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboQUANT.Items.AddRange(New Object() {" Constant Quality (CQ)", "  1.5", "  2.0", "  2.5", "  3.0", "  3.5", "  4.0", "  4.5", "  5.0", "  5.5", "  6.0", "  6.5", "  7.0"})
        Me.comboQUANT.Location = New System.Drawing.Point(5, 65)
        Me.comboQUANT.Name = "comboQUANT"
        Me.comboQUANT.Size = New System.Drawing.Size(140, 21)
        Me.comboQUANT.TabIndex = 12
        '
        'comboBITRATE
        '
        Me.comboBITRATE.BackColor = System.Drawing.SystemColors.Window
        Me.comboBITRATE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBITRATE.Items.AddRange(New Object() {" Bitrate Mode (Kbps)", "    128", "    256", "    384", "    512", "    768", "  1024", "  1280", "  1536", "  1792", "  2048", "  2560", "  3072", "  3584", "  4096"})
        Me.comboBITRATE.Location = New System.Drawing.Point(5, 36)
        Me.comboBITRATE.Name = "comboBITRATE"
        Me.comboBITRATE.Size = New System.Drawing.Size(140, 21)
        Me.comboBITRATE.TabIndex = 10
        '
        'gbCUT
        '
        Me.gbCUT.Controls.Add(Me.lTrimV)
        Me.gbCUT.Controls.Add(Me.lTrimH)
        Me.gbCUT.Controls.Add(Me.Label1)
        Me.gbCUT.Controls.Add(Me.Label4)
        Me.gbCUT.Controls.Add(Me.pCUT_V_MORE)
        Me.gbCUT.Controls.Add(Me.pCUT_V_LESS)
        Me.gbCUT.Controls.Add(Me.pCUT_H_MORE)
        Me.gbCUT.Controls.Add(Me.pCUT_H_LESS)
        Me.gbCUT.Location = New System.Drawing.Point(8, 338)
        Me.gbCUT.Name = "gbCUT"
        Me.gbCUT.Size = New System.Drawing.Size(206, 60)
        Me.gbCUT.TabIndex = 75
        Me.gbCUT.TabStop = False
        Me.gbCUT.Text = "screen.CUT"
        '
        'lTrimV
        '
        Me.lTrimV.AutoSize = True
        Me.lTrimV.Location = New System.Drawing.Point(138, 36)
        Me.lTrimV.Name = "lTrimV"
        Me.lTrimV.Size = New System.Drawing.Size(13, 13)
        Me.lTrimV.TabIndex = 80
        Me.lTrimV.Text = "0"
        '
        'lTrimH
        '
        Me.lTrimH.AutoSize = True
        Me.lTrimH.Location = New System.Drawing.Point(138, 16)
        Me.lTrimH.Name = "lTrimH"
        Me.lTrimH.Size = New System.Drawing.Size(13, 13)
        Me.lTrimH.TabIndex = 79
        Me.lTrimH.Text = "0"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 13)
        Me.Label1.TabIndex = 78
        Me.Label1.Text = "Trim Edges [Vertical]"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(125, 13)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Trim Edges [Horizontal]"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pCUT_V_MORE
        '
        Me.pCUT_V_MORE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pCUT_V_MORE.Image = My.Resources.Resources.plus
        Me.pCUT_V_MORE.Location = New System.Drawing.Point(181, 36)
        Me.pCUT_V_MORE.Name = "pCUT_V_MORE"
        Me.pCUT_V_MORE.Size = New System.Drawing.Size(16, 16)
        Me.pCUT_V_MORE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pCUT_V_MORE.TabIndex = 75
        Me.pCUT_V_MORE.TabStop = False
        '
        'pCUT_V_LESS
        '
        Me.pCUT_V_LESS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pCUT_V_LESS.Image = My.Resources.Resources.minus
        Me.pCUT_V_LESS.Location = New System.Drawing.Point(161, 36)
        Me.pCUT_V_LESS.Name = "pCUT_V_LESS"
        Me.pCUT_V_LESS.Size = New System.Drawing.Size(16, 16)
        Me.pCUT_V_LESS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pCUT_V_LESS.TabIndex = 74
        Me.pCUT_V_LESS.TabStop = False
        '
        'pCUT_H_MORE
        '
        Me.pCUT_H_MORE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pCUT_H_MORE.Image = My.Resources.Resources.plus
        Me.pCUT_H_MORE.Location = New System.Drawing.Point(181, 15)
        Me.pCUT_H_MORE.Name = "pCUT_H_MORE"
        Me.pCUT_H_MORE.Size = New System.Drawing.Size(16, 16)
        Me.pCUT_H_MORE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pCUT_H_MORE.TabIndex = 74
        Me.pCUT_H_MORE.TabStop = False
        '
        'pCUT_H_LESS
        '
        Me.pCUT_H_LESS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pCUT_H_LESS.Image = My.Resources.Resources.minus
        Me.pCUT_H_LESS.Location = New System.Drawing.Point(161, 15)
        Me.pCUT_H_LESS.Name = "pCUT_H_LESS"
        Me.pCUT_H_LESS.Size = New System.Drawing.Size(16, 16)
        Me.pCUT_H_LESS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pCUT_H_LESS.TabIndex = 73
        Me.pCUT_H_LESS.TabStop = False
        '
        'gbCODEC
        '
        Me.gbCODEC.Controls.Add(Me.checkHQ)
        Me.gbCODEC.Controls.Add(Me.radioDIVX)
        Me.gbCODEC.Controls.Add(Me.radioXVID)
        Me.gbCODEC.Location = New System.Drawing.Point(8, 480)
        Me.gbCODEC.Name = "gbCODEC"
        Me.gbCODEC.Size = New System.Drawing.Size(206, 61)
        Me.gbCODEC.TabIndex = 76
        Me.gbCODEC.TabStop = False
        Me.gbCODEC.Text = "avi.CODEC"
        '
        'checkHQ
        '
        Me.checkHQ.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkHQ.Location = New System.Drawing.Point(5, 37)
        Me.checkHQ.Name = "checkHQ"
        Me.checkHQ.Size = New System.Drawing.Size(191, 18)
        Me.checkHQ.TabIndex = 26
        Me.checkHQ.Text = "Slower Encoding Mode [HQ]"
        '
        'MenuPreview
        '
        Me.MenuPreview.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuPreview.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuPreview_PLAY, Me.MenuPreview_PAUSE, Me.MenuPreview_LINE1, Me.MenuPreview_ADVANCED, Me.MenuPreview_LINE2, Me.MenuPreview_ABOUT})
        Me.MenuPreview.Name = "MenuPreview"
        Me.MenuPreview.Size = New System.Drawing.Size(125, 104)
        '
        'MenuPreview_PLAY
        '
        Me.MenuPreview_PLAY.Image = My.Resources.Resources.but_play
        Me.MenuPreview_PLAY.Name = "MenuPreview_PLAY"
        Me.MenuPreview_PLAY.Size = New System.Drawing.Size(124, 22)
        Me.MenuPreview_PLAY.Text = "Play"
        '
        'MenuPreview_PAUSE
        '
        Me.MenuPreview_PAUSE.Image = My.Resources.Resources.but_pause
        Me.MenuPreview_PAUSE.Name = "MenuPreview_PAUSE"
        Me.MenuPreview_PAUSE.Size = New System.Drawing.Size(124, 22)
        Me.MenuPreview_PAUSE.Text = "Pause"
        '
        'MenuPreview_LINE1
        '
        Me.MenuPreview_LINE1.Name = "MenuPreview_LINE1"
        Me.MenuPreview_LINE1.Size = New System.Drawing.Size(121, 6)
        '
        'MenuPreview_ADVANCED
        '
        Me.MenuPreview_ADVANCED.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuPreview_RATIO, Me.MenuPreview_LINE3, Me.MenuPreview_MAX, Me.MenuPreview_MIN, Me.MenuPreview_MUTE})
        Me.MenuPreview_ADVANCED.Image = My.Resources.Resources.advanced
        Me.MenuPreview_ADVANCED.Name = "MenuPreview_ADVANCED"
        Me.MenuPreview_ADVANCED.Size = New System.Drawing.Size(124, 22)
        Me.MenuPreview_ADVANCED.Text = "Advanced"
        '
        'MenuPreview_RATIO
        '
        Me.MenuPreview_RATIO.Enabled = False
        Me.MenuPreview_RATIO.Image = My.Resources.Resources.ratio
        Me.MenuPreview_RATIO.Name = "MenuPreview_RATIO"
        Me.MenuPreview_RATIO.Size = New System.Drawing.Size(192, 22)
        Me.MenuPreview_RATIO.Text = "Force 4:3 input to 16:9"
        Me.MenuPreview_RATIO.ToolTipText = "This option is not recommended." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Only use this option if the source file has signalled o" & _
            "ne" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ratio when it is quite obvious it should be another."
        '
        'MenuPreview_LINE3
        '
        Me.MenuPreview_LINE3.Name = "MenuPreview_LINE3"
        Me.MenuPreview_LINE3.Size = New System.Drawing.Size(189, 6)
        '
        'MenuPreview_MAX
        '
        Me.MenuPreview_MAX.Image = My.Resources.Resources.vol_full
        Me.MenuPreview_MAX.Name = "MenuPreview_MAX"
        Me.MenuPreview_MAX.Size = New System.Drawing.Size(192, 22)
        Me.MenuPreview_MAX.Text = "Default System Volume"
        '
        'MenuPreview_MIN
        '
        Me.MenuPreview_MIN.Image = My.Resources.Resources.vol_half
        Me.MenuPreview_MIN.Name = "MenuPreview_MIN"
        Me.MenuPreview_MIN.Size = New System.Drawing.Size(192, 22)
        Me.MenuPreview_MIN.Text = "Low Preview Volume"
        '
        'MenuPreview_MUTE
        '
        Me.MenuPreview_MUTE.Image = My.Resources.Resources.vol_mute
        Me.MenuPreview_MUTE.Name = "MenuPreview_MUTE"
        Me.MenuPreview_MUTE.Size = New System.Drawing.Size(192, 22)
        Me.MenuPreview_MUTE.Text = "Mute Preview Volume"
        '
        'MenuPreview_LINE2
        '
        Me.MenuPreview_LINE2.Name = "MenuPreview_LINE2"
        Me.MenuPreview_LINE2.Size = New System.Drawing.Size(121, 6)
        '
        'MenuPreview_ABOUT
        '
        Me.MenuPreview_ABOUT.Image = CType(resources.GetObject("MenuPreview_ABOUT.Image"), System.Drawing.Image)
        Me.MenuPreview_ABOUT.Name = "MenuPreview_ABOUT"
        Me.MenuPreview_ABOUT.Size = New System.Drawing.Size(124, 22)
        Me.MenuPreview_ABOUT.Text = "About"
        '
        'tbPOSITION
        '
        Me.tbPOSITION.AutoSize = False
        Me.tbPOSITION.LargeChange = 1
        Me.tbPOSITION.Location = New System.Drawing.Point(214, 586)
        Me.tbPOSITION.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.tbPOSITION.Maximum = 2000
        Me.tbPOSITION.Name = "tbPOSITION"
        Me.tbPOSITION.Size = New System.Drawing.Size(695, 23)
        Me.tbPOSITION.TabIndex = 29
        Me.tbPOSITION.TickFrequency = 0
        Me.tbPOSITION.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbPOSITION.Value = 1
        '
        'checkINTERLACED
        '
        Me.checkINTERLACED.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkINTERLACED.Location = New System.Drawing.Point(7, 16)
        Me.checkINTERLACED.Name = "checkINTERLACED"
        Me.checkINTERLACED.Size = New System.Drawing.Size(189, 17)
        Me.checkINTERLACED.TabIndex = 21
        Me.checkINTERLACED.Text = "Deinterlace Movie"
        '
        'tbAUTOCROP
        '
        Me.tbAUTOCROP.AutoSize = False
        Me.tbAUTOCROP.LargeChange = 1
        Me.tbAUTOCROP.Location = New System.Drawing.Point(135, 53)
        Me.tbAUTOCROP.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.tbAUTOCROP.Maximum = 4
        Me.tbAUTOCROP.Name = "tbAUTOCROP"
        Me.tbAUTOCROP.Size = New System.Drawing.Size(70, 23)
        Me.tbAUTOCROP.TabIndex = 23
        Me.tbAUTOCROP.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbAUTOCROP.Value = 2
        '
        'tbSMOOTH
        '
        Me.tbSMOOTH.AutoSize = False
        Me.tbSMOOTH.LargeChange = 1
        Me.tbSMOOTH.Location = New System.Drawing.Point(135, 32)
        Me.tbSMOOTH.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.tbSMOOTH.Maximum = 4
        Me.tbSMOOTH.Name = "tbSMOOTH"
        Me.tbSMOOTH.Size = New System.Drawing.Size(70, 23)
        Me.tbSMOOTH.TabIndex = 22
        Me.tbSMOOTH.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbSMOOTH.Value = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 19)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Smooth/Sharp"
        '
        'gbFILTERS
        '
        Me.gbFILTERS.Controls.Add(Me.checkINTERLACED)
        Me.gbFILTERS.Controls.Add(Me.tbSMOOTH)
        Me.gbFILTERS.Controls.Add(Me.Label5)
        Me.gbFILTERS.Controls.Add(Me.tbAUTOCROP)
        Me.gbFILTERS.Controls.Add(Me.Label2)
        Me.gbFILTERS.Location = New System.Drawing.Point(8, 399)
        Me.gbFILTERS.Name = "gbFILTERS"
        Me.gbFILTERS.Size = New System.Drawing.Size(206, 80)
        Me.gbFILTERS.TabIndex = 68
        Me.gbFILTERS.TabStop = False
        Me.gbFILTERS.Text = "avs.FILTERS"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(130, 19)
        Me.Label5.TabIndex = 78
        Me.Label5.Text = "Autocrop Threshold"
        '
        'lTIME
        '
        Me.lTIME.Location = New System.Drawing.Point(905, 590)
        Me.lTIME.Name = "lTIME"
        Me.lTIME.Size = New System.Drawing.Size(44, 13)
        Me.lTIME.TabIndex = 0
        Me.lTIME.Text = "0:00:00"
        '
        'labelDEINTMESSAGE
        '
        Me.labelDEINTMESSAGE.AutoSize = True
        Me.labelDEINTMESSAGE.BackColor = System.Drawing.Color.DimGray
        Me.labelDEINTMESSAGE.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDEINTMESSAGE.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.labelDEINTMESSAGE.Location = New System.Drawing.Point(264, 11)
        Me.labelDEINTMESSAGE.Name = "labelDEINTMESSAGE"
        Me.labelDEINTMESSAGE.Size = New System.Drawing.Size(640, 12)
        Me.labelDEINTMESSAGE.TabIndex = 86
        Me.labelDEINTMESSAGE.Text = "MOVIE MAY APPEAR CHOPPY DURING PREVIEW DEPENDING ON THE DEINTERLACE METHOD BEING " & _
            "EMPLOYED. YOUR FINAL ENCODE WILL NOT BE AFFECTED."
        Me.labelDEINTMESSAGE.Visible = False
        '
        'labelHDTV
        '
        Me.labelHDTV.AutoSize = True
        Me.labelHDTV.BackColor = System.Drawing.Color.DimGray
        Me.labelHDTV.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHDTV.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.labelHDTV.Location = New System.Drawing.Point(264, 570)
        Me.labelHDTV.Name = "labelHDTV"
        Me.labelHDTV.Size = New System.Drawing.Size(643, 12)
        Me.labelHDTV.TabIndex = 87
        Me.labelHDTV.Text = "MOVIE MAY APPEAR CHOPPY DURING PREVIEW DUE TO IT BEING A HDTV SOURCE. YOUR FINAL E" & _
            "NCODE, ALTHOUGH TAKING LONGER, WILL NOT BE AFFECTED."
        Me.labelHDTV.Visible = False
        '
        'TLP_DISPLAY
        '
        Me.TLP_DISPLAY.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TLP_DISPLAY.ColumnCount = 5
        Me.TLP_DISPLAY.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TLP_DISPLAY.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TLP_DISPLAY.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TLP_DISPLAY.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TLP_DISPLAY.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.TLP_DISPLAY.Controls.Add(Me.lLENGTH, 4, 0)
        Me.TLP_DISPLAY.Controls.Add(Me.lQF, 3, 0)
        Me.TLP_DISPLAY.Controls.Add(Me.lDAR, 2, 0)
        Me.TLP_DISPLAY.Controls.Add(Me.lSIZE, 1, 0)
        Me.TLP_DISPLAY.Controls.Add(Me.lTYPE, 0, 0)
        Me.TLP_DISPLAY.Location = New System.Drawing.Point(12, 273)
        Me.TLP_DISPLAY.Name = "TLP_DISPLAY"
        Me.TLP_DISPLAY.RowCount = 1
        Me.TLP_DISPLAY.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLP_DISPLAY.Size = New System.Drawing.Size(198, 16)
        Me.TLP_DISPLAY.TabIndex = 94
        '
        'lLENGTH
        '
        Me.lLENGTH.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lLENGTH.ForeColor = System.Drawing.Color.Blue
        Me.lLENGTH.Location = New System.Drawing.Point(156, 0)
        Me.lLENGTH.Name = "lLENGTH"
        Me.lLENGTH.Size = New System.Drawing.Size(40, 13)
        Me.lLENGTH.TabIndex = 4
        Me.lLENGTH.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lQF
        '
        Me.lQF.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lQF.ForeColor = System.Drawing.Color.DarkCyan
        Me.lQF.Location = New System.Drawing.Point(128, 0)
        Me.lQF.Name = "lQF"
        Me.lQF.Size = New System.Drawing.Size(22, 13)
        Me.lQF.TabIndex = 3
        Me.lQF.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lDAR
        '
        Me.lDAR.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lDAR.ForeColor = System.Drawing.Color.Green
        Me.lDAR.Location = New System.Drawing.Point(88, 0)
        Me.lDAR.Name = "lDAR"
        Me.lDAR.Size = New System.Drawing.Size(34, 13)
        Me.lDAR.TabIndex = 2
        Me.lDAR.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lSIZE
        '
        Me.lSIZE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lSIZE.ForeColor = System.Drawing.Color.DarkGoldenrod
        Me.lSIZE.Location = New System.Drawing.Point(38, 0)
        Me.lSIZE.Name = "lSIZE"
        Me.lSIZE.Size = New System.Drawing.Size(44, 13)
        Me.lSIZE.TabIndex = 1
        Me.lSIZE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTYPE
        '
        Me.lTYPE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lTYPE.ForeColor = System.Drawing.Color.DarkRed
        Me.lTYPE.Location = New System.Drawing.Point(3, 0)
        Me.lTYPE.Name = "lTYPE"
        Me.lTYPE.Size = New System.Drawing.Size(29, 13)
        Me.lTYPE.TabIndex = 0
        Me.lTYPE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labelDISPLAY
        '
        Me.labelDISPLAY.ForeColor = System.Drawing.Color.DarkGreen
        Me.labelDISPLAY.Location = New System.Drawing.Point(8, 263)
        Me.labelDISPLAY.Name = "labelDISPLAY"
        Me.labelDISPLAY.Size = New System.Drawing.Size(206, 22)
        Me.labelDISPLAY.TabIndex = 100
        Me.labelDISPLAY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pLENGTH
        '
        Me.pLENGTH.Image = My.Resources.Resources.tiny_length
        Me.pLENGTH.Location = New System.Drawing.Point(170, 260)
        Me.pLENGTH.Name = "pLENGTH"
        Me.pLENGTH.Size = New System.Drawing.Size(41, 9)
        Me.pLENGTH.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pLENGTH.TabIndex = 99
        Me.pLENGTH.TabStop = False
        '
        'pQF
        '
        Me.pQF.Image = My.Resources.Resources.tiny_qf
        Me.pQF.Location = New System.Drawing.Point(142, 260)
        Me.pQF.Name = "pQF"
        Me.pQF.Size = New System.Drawing.Size(17, 9)
        Me.pQF.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pQF.TabIndex = 98
        Me.pQF.TabStop = False
        '
        'pDAR
        '
        Me.pDAR.Image = My.Resources.Resources.tiny_dar
        Me.pDAR.Location = New System.Drawing.Point(104, 260)
        Me.pDAR.Name = "pDAR"
        Me.pDAR.Size = New System.Drawing.Size(23, 9)
        Me.pDAR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pDAR.TabIndex = 97
        Me.pDAR.TabStop = False
        '
        'pSIZE
        '
        Me.pSIZE.Image = My.Resources.Resources.tiny_size
        Me.pSIZE.Location = New System.Drawing.Point(60, 260)
        Me.pSIZE.Name = "pSIZE"
        Me.pSIZE.Size = New System.Drawing.Size(25, 9)
        Me.pSIZE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pSIZE.TabIndex = 96
        Me.pSIZE.TabStop = False
        '
        'pTYPE
        '
        Me.pTYPE.Image = My.Resources.Resources.tiny_type
        Me.pTYPE.Location = New System.Drawing.Point(14, 260)
        Me.pTYPE.Name = "pTYPE"
        Me.pTYPE.Size = New System.Drawing.Size(28, 9)
        Me.pTYPE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pTYPE.TabIndex = 95
        Me.pTYPE.TabStop = False
        '
        'panelPROGRESS
        '
        Me.panelPROGRESS.BackgroundImage = My.Resources.Resources.panelG
        Me.panelPROGRESS.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.panelPROGRESS.Controls.Add(Me.labelPROGRESS)
        Me.panelPROGRESS.Location = New System.Drawing.Point(391, 269)
        Me.panelPROGRESS.Name = "panelPROGRESS"
        Me.panelPROGRESS.Size = New System.Drawing.Size(378, 37)
        Me.panelPROGRESS.TabIndex = 84
        Me.panelPROGRESS.Visible = False
        '
        'labelPROGRESS
        '
        Me.labelPROGRESS.BackColor = System.Drawing.Color.Transparent
        Me.labelPROGRESS.ForeColor = System.Drawing.Color.White
        Me.labelPROGRESS.Location = New System.Drawing.Point(12, 11)
        Me.labelPROGRESS.Name = "labelPROGRESS"
        Me.labelPROGRESS.Size = New System.Drawing.Size(354, 13)
        Me.labelPROGRESS.TabIndex = 0
        Me.labelPROGRESS.Text = "labelPROGRESS"
        Me.labelPROGRESS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'previewSCREEN
        '
        Me.previewSCREEN.BackColor = System.Drawing.Color.Black
        Me.previewSCREEN.ContextMenuStrip = Me.MenuPreview
        Me.previewSCREEN.Location = New System.Drawing.Point(223, 9)
        Me.previewSCREEN.Name = "previewSCREEN"
        Me.previewSCREEN.Size = New System.Drawing.Size(720, 576)
        Me.previewSCREEN.TabIndex = 0
        Me.previewSCREEN.TabStop = False
        '
        'previewBG
        '
        Me.previewBG.BackColor = System.Drawing.Color.DimGray
        Me.previewBG.ContextMenuStrip = Me.MenuConvert
        Me.previewBG.Location = New System.Drawing.Point(223, 9)
        Me.previewBG.Name = "previewBG"
        Me.previewBG.Size = New System.Drawing.Size(720, 576)
        Me.previewBG.TabIndex = 73
        Me.previewBG.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(951, 608)
        Me.Controls.Add(Me.labelDISPLAY)
        Me.Controls.Add(Me.pLENGTH)
        Me.Controls.Add(Me.pQF)
        Me.Controls.Add(Me.pDAR)
        Me.Controls.Add(Me.pSIZE)
        Me.Controls.Add(Me.pTYPE)
        Me.Controls.Add(Me.labelDEINTMESSAGE)
        Me.Controls.Add(Me.panelPROGRESS)
        Me.Controls.Add(Me.lTIME)
        Me.Controls.Add(Me.TLP_DISPLAY)
        Me.Controls.Add(Me.labelHDTV)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.gbCODEC)
        Me.Controls.Add(Me.gbCUT)
        Me.Controls.Add(Me.gbSIZE)
        Me.Controls.Add(Me.previewSCREEN)
        Me.Controls.Add(Me.gbMISC)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.gbFILTERS)
        Me.Controls.Add(Me.previewBG)
        Me.Controls.Add(Me.tbPOSITION)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "avi.NET"
        Me.MenuBatch.ResumeLayout(False)
        Me.MenuConvert.ResumeLayout(False)
        Me.gbMISC.ResumeLayout(False)
        Me.gbSIZE.ResumeLayout(False)
        Me.gbSIZE.PerformLayout()
        CType(Me.pAR_MORE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pAR_LESS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.gbCUT.ResumeLayout(False)
        Me.gbCUT.PerformLayout()
        CType(Me.pCUT_V_MORE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pCUT_V_LESS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pCUT_H_MORE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pCUT_H_LESS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCODEC.ResumeLayout(False)
        Me.MenuPreview.ResumeLayout(False)
        CType(Me.tbPOSITION, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAUTOCROP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbSMOOTH, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFILTERS.ResumeLayout(False)
        Me.TLP_DISPLAY.ResumeLayout(False)
        CType(Me.pLENGTH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pQF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pDAR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pSIZE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pTYPE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelPROGRESS.ResumeLayout(False)
        CType(Me.previewSCREEN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.previewBG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
