Option Strict On
Partial Public Class Form1     ' Main Form
    Inherits System.Windows.Forms.Form

#Region " Component Designer generated code " ' ========================

#End Region ' Component Designer generated code ====================

End Class
