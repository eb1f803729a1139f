Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public WithEvents MenuLinesChique As System.Windows.Forms.MenuItem
    Public WithEvents MenuLinesPosh As System.Windows.Forms.MenuItem
#End Region 
End Class
