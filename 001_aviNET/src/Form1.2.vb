Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Form"

#End Region

End Class
