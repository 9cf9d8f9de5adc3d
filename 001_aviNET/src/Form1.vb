' Declares the controls of the main window in a designer-generated form: the constructor builds
' the UI, and Dispose releases the component container before the base form. Alongside the
' controls it holds precompiled regular expressions for percentage-style text: one-to-three-digit
' lines, trailing percentages, percent-and-bracket endings, and lines starting with PROGRESS. It
' also holds a subtitle flag and a second WinForms timer paired with an integer countdown. Field
' initializers create the regexes and that timer when the form is constructed, before
' InitializeComponent runs.
Imports Microsoft.Win32
Imports System.Threading
Imports System.Text.RegularExpressions
Imports avi.NET.vbAccelerator.Components.Shell

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' VB runs instance field initializers after the implicit base constructor and before this
    ''' body, so every Regex field and the CDT timer already exist when InitializeComponent is
    ''' called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, where releasing managed objects is
        ' allowed; the Nothing check covers a form whose container was never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not disposing is True, so the form's own window resources
        ' are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents makes assigning a control attach any handlers declared with Handles on it, and
    ''' reassigning the field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents radioXVID As System.Windows.Forms.RadioButton
    Friend WithEvents radioDIVX As System.Windows.Forms.RadioButton
    Friend WithEvents comboAUDIO As System.Windows.Forms.ComboBox
    Friend WithEvents textSIZE As System.Windows.Forms.TextBox
    Friend WithEvents textBITRATE As System.Windows.Forms.TextBox
    Friend WithEvents comboSIZE As System.Windows.Forms.ComboBox
    Friend WithEvents listBATCH As System.Windows.Forms.ListBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so its handlers can update
    ''' controls directly without Invoke; the same holds for CDT.
    ''' </summary>
    Friend WithEvents TMdisplay As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents comboSUBS As System.Windows.Forms.ComboBox
    Friend WithEvents outD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents inD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents previewSCREEN As System.Windows.Forms.PictureBox
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents bIN As System.Windows.Forms.Button
    Friend WithEvents bOUT As System.Windows.Forms.Button
    Friend WithEvents bSTART As System.Windows.Forms.Button
    Friend WithEvents bADD As System.Windows.Forms.Button
    Friend WithEvents bLOAD As System.Windows.Forms.Button
    Friend WithEvents bSAVE As System.Windows.Forms.Button
    Friend WithEvents textAVI As System.Windows.Forms.TextBox
    Friend WithEvents textMPG As System.Windows.Forms.TextBox
    Friend WithEvents gbMISC As System.Windows.Forms.GroupBox
    Friend WithEvents checkSHUTDOWN As System.Windows.Forms.CheckBox
    Friend WithEvents gbSIZE As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents comboWIDTH As System.Windows.Forms.ComboBox
    Friend WithEvents pCUT_V_MORE As System.Windows.Forms.PictureBox
    Friend WithEvents pCUT_V_LESS As System.Windows.Forms.PictureBox
    Friend WithEvents pCUT_H_MORE As System.Windows.Forms.PictureBox
    Friend WithEvents pCUT_H_LESS As System.Windows.Forms.PictureBox
    Friend WithEvents previewBG As System.Windows.Forms.PictureBox
    Friend WithEvents gbCUT As System.Windows.Forms.GroupBox
    Friend WithEvents gbCODEC As System.Windows.Forms.GroupBox
    Friend WithEvents pAR_MORE As System.Windows.Forms.PictureBox
    Friend WithEvents pAR_LESS As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents checkDELETE As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbPOSITION As System.Windows.Forms.TrackBar
    Friend WithEvents checkINTERLACED As System.Windows.Forms.CheckBox
    Friend WithEvents tbAUTOCROP As System.Windows.Forms.TrackBar
    Friend WithEvents tbSMOOTH As System.Windows.Forms.TrackBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbFILTERS As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lTIME As System.Windows.Forms.Label
    Friend WithEvents lTrimH As System.Windows.Forms.Label
    Friend WithEvents lTrimV As System.Windows.Forms.Label
    Friend WithEvents panelPROGRESS As System.Windows.Forms.Panel
    Friend WithEvents labelPROGRESS As System.Windows.Forms.Label
    Friend WithEvents comboQUANT As System.Windows.Forms.ComboBox
    Friend WithEvents comboBITRATE As System.Windows.Forms.ComboBox
    Friend WithEvents textQUANT As System.Windows.Forms.TextBox
    Friend WithEvents comboSUBSTYPE As System.Windows.Forms.ComboBox
    Friend WithEvents comboAUDIOTYPE As System.Windows.Forms.ComboBox
    Friend WithEvents textAUDIO As System.Windows.Forms.TextBox
    Friend WithEvents textAUDIOTYPE As System.Windows.Forms.TextBox
    Friend WithEvents checkHQ As System.Windows.Forms.CheckBox
    Friend WithEvents labelDEINTMESSAGE As System.Windows.Forms.Label
    Friend WithEvents labelHDTV As System.Windows.Forms.Label
    Friend WithEvents TLP_DISPLAY As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lLENGTH As System.Windows.Forms.Label
    Friend WithEvents lQF As System.Windows.Forms.Label
    Friend WithEvents lDAR As System.Windows.Forms.Label
    Friend WithEvents lSIZE As System.Windows.Forms.Label
    Friend WithEvents lTYPE As System.Windows.Forms.Label
    Friend WithEvents pTYPE As System.Windows.Forms.PictureBox
    Friend WithEvents pSIZE As System.Windows.Forms.PictureBox
    Friend WithEvents pDAR As System.Windows.Forms.PictureBox
    Friend WithEvents pQF As System.Windows.Forms.PictureBox
    Friend WithEvents pLENGTH As System.Windows.Forms.PictureBox
    Friend WithEvents labelDISPLAY As System.Windows.Forms.Label
    Friend WithEvents MenuPreview As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuConvert As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuConvert_MINIMISE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuConvert_LINE1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuConvert_ABOUT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuBatch As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuBatch_UP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuBatch_DELETE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuBatch_DOWN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_PLAY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_PAUSE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_LINE1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuPreview_ADVANCED As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_LINE2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuPreview_RATIO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_LINE3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuPreview_MAX As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_MIN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_MUTE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPreview_ABOUT As System.Windows.Forms.ToolStripMenuItem

#Region "IndexMediaFile"

    'INDEX
    ''' <summary>
    ''' Both anchors require the whole line to be one to three digits: "7" and "100" match, "100%"
    ''' and "1000" do not.
    ''' </summary>
    Dim regexindexCONSOLE As Regex = New Regex("^\d{1,3}$")

    'SUBTITLES
    Dim COMSUB As Boolean

    'SHUTDOWN
    Private WithEvents CDT As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
    ''' <summary>
    ''' As an Integer field with no initializer it starts at 0 until something assigns it.
    ''' </summary>
    Dim COUNTDOWN_TO_SHUTDOWN As Integer

#End Region

#Region "ToAllSystems"
    'AZ_DOLBY_DIGITAL

    Dim regexazidPERCENT As Regex = New Regex("\.\d{1}\%\]$")
    ''' <summary>
    ''' Needs a digit immediately followed by a percent sign at the end of the text: "45%" matches,
    ''' while "45% done" and "%" do not.
    ''' </summary>
    Dim regexnormPERCENT As Regex = New Regex("\d%$")
    ''' <summary>
    ''' Only the end is anchored, so one to three digits are taken before the final percent sign.
    ''' For "7%" the match value is "7%", and for "100%" it is "100%". For "1234%" the engine first
    ''' tries to start at "1" and fails, then starts at "2" and matches "234%", so longer numbers
    ''' are silently cut to their last three digits.
    ''' </summary>
    Dim regexnormNUMBER As Regex = New Regex("\d?\d?\d%$")
    ''' <summary>
    ''' Matches a single digit, a percent sign, a closing parenthesis and a pipe anywhere in the
    ''' text. For "(12%)|" the match is "2%)|", so the match value alone does not carry the full
    ''' number.
    ''' </summary>
    Dim regexlamePERCENT As Regex = New Regex("\d{1}%\)\|")
    ''' <summary>
    ''' Uses the same pattern as the field above but is a separate Regex instance, so each field can
    ''' be matched independently.
    ''' </summary>
    Dim regexlame2PERCENT As Regex = New Regex("\d{1}%\)\|")
    Dim regexlame3PERCENT As Regex = New Regex("\d{1}%\)\|")
#End Region

#Region "DivX"

    ''' <summary>
    ''' Anchored at the start and case-sensitive, so "PROGRESS: 12" matches while " PROGRESS" with a
    ''' leading space and "progress" do not.
    ''' </summary>
    Dim regexpass11PROGRESS As Regex = New Regex("^PROGRESS")
    ''' <summary>
    ''' Uses the same pattern as regexpass11PROGRESS in a separate instance, so the same lines match
    ''' either field.
    ''' </summary>
    Dim regexpass12PROGRESS As Regex = New Regex("^PROGRESS")
    Dim regexpass22PROGRESS As Regex = New Regex("^PROGRESS")
#End Region

#Region "Form"

#End Region

#Region "MencoderMUX"
    'MUX
#End Region

End Class
