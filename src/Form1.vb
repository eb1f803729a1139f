' Main window of the puzzle program and its entry point. Main runs the form on a single-threaded
' apartment thread. The constructor prepares two shared helpers, builds an empty puzzle and loads
' the jigsaw patterns. If a file path is passed on the command line, it then tries to open that
' file and switches to play mode. The fields keep the editing state that the event handlers share,
' and the designer-declared controls supply the menus, status bar panels, picture boxes and
' dialogs.
Option Explicit On 

Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports System.Drawing.Imaging

Imports System.Security.Cryptography

Imports System.Drawing.Printing


Partial Public Class Form1

Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Windows Forms needs a single-threaded apartment for the clipboard and the common file and
   ''' print dialogs, so the attribute must stay on the entry point.
   ''' </summary>
   <STAThread()> _
   Public Shared Sub Main()
       ' Application.Run blocks until this form closes, and the process ends when it returns.
       Application.Run(New Form1)
End Sub

''' <summary>
''' Puzzle is the model that the handlers read and change, and it is replaced by the one loaded from
''' a file.
''' </summary>
Dim Puzzle As Puzzle
   ''' <summary>
   ''' SetupMode starts True, so the form opens for entering a puzzle rather than playing one.
   ''' </summary>
   Dim SetupMode As Boolean

   ''' <summary>
   ''' These fields carry editing state from one event to the next, such as whether markers or
   ''' config are being edited and where the last word cage entry stopped.
   ''' </summary>
   Dim SettingMarkers As Boolean
   Dim ConfigActive As Boolean
   Dim ConfigCategory As Integer
   Dim LastWordCage As WordCage
   Dim LastWordOffset As Integer

   ''' <summary>
   ''' JigsawPatterns is loaded once at startup from a text file next to the executable.
   ''' </summary>
   Dim JigsawPatterns As JigsawPatterns
   ''' <summary>
   ''' PrintDoc is declared WithEvents so that print event handlers can be bound with Handles
   ''' clauses.
   ''' </summary>
   Private WithEvents PrintDoc As Drawing.Printing.PrintDocument

Public Sub New()
	MyBase.New()

	InitializeComponent()
	' Both static helpers are initialised before any Puzzle object exists.
	Hashes.Initialize()
	BitMask.Initialize()

	Puzzle = New Puzzle
	SetupMode = True

       ' The path is the executable's folder with the file name appended. For example, an
       ' executable in C:\Apps gives C:\Apps\JigsawPatterns.txt.
       JigsawPatterns = New JigsawPatterns(Path.GetDirectoryName(Application.ExecutablePath) + "\JigsawPatterns.txt")

	' args(0) is the program path, so args(1) is the first real argument, and any arguments after
	' it are ignored.
	Dim args() As String = Environment.GetCommandLineArgs()
	If args.Length > 1 Then
		Try
			' Storing the path in the open dialog makes a later Open start from this file.
			OpenDlg.FileName = args(1)
			' The title, save path and mode change only when OpenFromFile reports success. On
			' failure the form stays in setup mode with the empty puzzle.
			If Puzzle.OpenFromFile(OpenDlg.FileName) Then
				' For example, an argument of C:\p\abc.txt gives the title "SumoCue [abc]".
				Me.Text = "SumoCue [" + Path.GetFileNameWithoutExtension(OpenDlg.FileName) + "]"
				' Copying the path to the save dialog makes a later Save write back to the same
				' file.
				saveDlg.FileName = OpenDlg.FileName
				' Play mode is set up first, and the crossword check then runs against the loaded
				' puzzle.
				InitPlayMode()
				CheckCrossWordMode()
			End If
		Catch ex As Exception
			' The full exception text, including the stack trace, is shown, and the form still
			' opens because the error is not rethrown.
			MessageBox.Show(ex.ToString, "SumoCue", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End If
End Sub


''' <summary>
''' This follows the standard dispose pattern: designer components are released only when disposing
''' is True, and the base form is disposed in both cases.
''' </summary>
Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
	If disposing Then
		If Not (components Is Nothing) Then
			components.Dispose()
		End If
	End If
	MyBase.Dispose(disposing)
End Sub


#Region " Windows Form Designer generated code "

'Required by the Windows Form Designer
Private components As System.ComponentModel.IContainer

''' <summary>
''' These controls are created in the designer's InitializeComponent, and WithEvents lets their
''' Handles clauses attach click and paint handlers.
''' </summary>
Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
Friend WithEvents MenuNew As System.Windows.Forms.MenuItem
Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
Friend WithEvents MenuExit As System.Windows.Forms.MenuItem
Friend WithEvents Menu1 As System.Windows.Forms.MainMenu
Friend WithEvents MenuSave As System.Windows.Forms.MenuItem
Friend WithEvents SBPanel1 As System.Windows.Forms.StatusBarPanel
Friend WithEvents saveDlg As System.Windows.Forms.SaveFileDialog
Friend WithEvents OpenDlg As System.Windows.Forms.OpenFileDialog
Friend WithEvents MenuOpen As System.Windows.Forms.MenuItem
Friend WithEvents MenuFilter As System.Windows.Forms.MenuItem
Friend WithEvents FilterBox As System.Windows.Forms.PictureBox
Friend WithEvents MenuMarkup As System.Windows.Forms.MenuItem
Friend WithEvents SBPanel2 As System.Windows.Forms.StatusBarPanel
Friend WithEvents SBPanel3 As System.Windows.Forms.StatusBarPanel
Friend WithEvents MenuTools As System.Windows.Forms.MenuItem
Friend WithEvents MenuSum As System.Windows.Forms.MenuItem
Friend WithEvents MenuSumClear As System.Windows.Forms.MenuItem
Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
Friend WithEvents MenuAddCage As System.Windows.Forms.MenuItem
Friend WithEvents MenuAddCell As System.Windows.Forms.MenuItem
Friend WithEvents MenuAddBox As System.Windows.Forms.MenuItem
Friend WithEvents MenuAddRow As System.Windows.Forms.MenuItem
Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
Friend WithEvents MenuRemoveCage As System.Windows.Forms.MenuItem
Friend WithEvents MenuSubtractCell As System.Windows.Forms.MenuItem
Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
Friend WithEvents MenuCompare45 As System.Windows.Forms.MenuItem
Friend WithEvents MenuCompare90 As System.Windows.Forms.MenuItem
Friend WithEvents MenuCompare135 As System.Windows.Forms.MenuItem
Friend WithEvents MenuAddCol As System.Windows.Forms.MenuItem
Friend WithEvents MenuRestart As System.Windows.Forms.MenuItem
Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
Friend WithEvents MenuPaste As System.Windows.Forms.MenuItem
Friend WithEvents MenuOptions As System.Windows.Forms.MenuItem
Friend WithEvents MenuBoxes As System.Windows.Forms.MenuItem
Friend WithEvents MenuConfig As System.Windows.Forms.MenuItem
Friend WithEvents SBPanel4 As System.Windows.Forms.StatusBarPanel
Friend WithEvents SBPanel5 As System.Windows.Forms.StatusBarPanel
Friend WithEvents MarkerBox As System.Windows.Forms.PictureBox
Friend WithEvents MenuCopyPS As System.Windows.Forms.MenuItem
Friend WithEvents MenuCopySolved As System.Windows.Forms.MenuItem
Friend WithEvents MenuSetup As System.Windows.Forms.MenuItem
Friend WithEvents MenuSolver As System.Windows.Forms.MenuItem
Friend WithEvents MenuStep As System.Windows.Forms.MenuItem
Friend WithEvents SBPanel6 As System.Windows.Forms.StatusBarPanel
Friend WithEvents MenuCopyText As System.Windows.Forms.MenuItem
Friend WithEvents MenuHint As System.Windows.Forms.MenuItem
Friend WithEvents MenuCompare180 As System.Windows.Forms.MenuItem
Friend WithEvents MenuDLX As System.Windows.Forms.MenuItem
Friend WithEvents MenuJigsaw As System.Windows.Forms.MenuItem
Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
Friend WithEvents MenuHelpInfo As System.Windows.Forms.MenuItem
Friend WithEvents MenuThickBorders As System.Windows.Forms.MenuItem
Friend WithEvents MenuAbout As System.Windows.Forms.MenuItem
Friend WithEvents MenuDiagonals As System.Windows.Forms.MenuItem
Friend WithEvents MenuLineStyle As System.Windows.Forms.MenuItem
Friend WithEvents MenuCopyMarks2 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlay As System.Windows.Forms.MenuItem
Friend WithEvents MenuCopyMarks1 As System.Windows.Forms.MenuItem
Friend WithEvents PairsBox As System.Windows.Forms.PictureBox
Friend WithEvents MenuPairs As System.Windows.Forms.MenuItem
Friend WithEvents MenuAutoCompare As System.Windows.Forms.MenuItem
Friend WithEvents MenuPrint As System.Windows.Forms.MenuItem
Friend WithEvents PrintDlg As System.Windows.Forms.PrintDialog
Friend WithEvents MenuPrintMarkers As System.Windows.Forms.MenuItem
Friend WithEvents MenuCopySQ As System.Windows.Forms.MenuItem
Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
''' <summary>
''' MenuPlace0 through MenuPlace9 and MenuToggle1 through MenuToggle9 are context menu entries, one
''' for each digit.
''' </summary>
Friend WithEvents MenuPlace1 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace2 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace3 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace4 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace5 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace6 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace7 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace8 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace9 As System.Windows.Forms.MenuItem
Friend WithEvents MenuPlace0 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggleSep As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle1 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle2 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle3 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle4 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle5 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle6 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle7 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle8 As System.Windows.Forms.MenuItem
Friend WithEvents MenuToggle9 As System.Windows.Forms.MenuItem
Friend WithEvents MenuRestrictSep As System.Windows.Forms.MenuItem
Friend WithEvents MenuRestrict As System.Windows.Forms.MenuItem
Friend WithEvents MenuWords As System.Windows.Forms.MenuItem
Friend WithEvents MenuNewJigsaw As System.Windows.Forms.MenuItem
''' <summary>
''' ConfigBox and GridBox are picture boxes that the form draws into.
''' </summary>
Friend WithEvents ConfigBox As System.Windows.Forms.PictureBox
Friend WithEvents GridBox As System.Windows.Forms.PictureBox

#End Region

End Class
