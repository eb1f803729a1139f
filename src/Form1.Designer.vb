Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.SBPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.SBPanel2 = New System.Windows.Forms.StatusBarPanel()
        Me.SBPanel3 = New System.Windows.Forms.StatusBarPanel()
        Me.SBPanel4 = New System.Windows.Forms.StatusBarPanel()
        Me.SBPanel5 = New System.Windows.Forms.StatusBarPanel()
        Me.SBPanel6 = New System.Windows.Forms.StatusBarPanel()
        Me.Menu1 = New System.Windows.Forms.MainMenu()
        Me.MenuFile = New System.Windows.Forms.MenuItem()
        Me.MenuNew = New System.Windows.Forms.MenuItem()
        Me.MenuNewJigsaw = New System.Windows.Forms.MenuItem()
        Me.MenuOpen = New System.Windows.Forms.MenuItem()
        Me.MenuSave = New System.Windows.Forms.MenuItem()
        Me.MenuPrint = New System.Windows.Forms.MenuItem()
        Me.MenuPlay = New System.Windows.Forms.MenuItem()
        Me.MenuRestart = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuExit = New System.Windows.Forms.MenuItem()
        Me.MenuEdit = New System.Windows.Forms.MenuItem()
        Me.MenuUndo = New System.Windows.Forms.MenuItem()
        Me.MenuRedo = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuCopyText = New System.Windows.Forms.MenuItem()
        Me.MenuCopyMarks1 = New System.Windows.Forms.MenuItem()
        Me.MenuCopyMarks2 = New System.Windows.Forms.MenuItem()
        Me.MenuCopySQ = New System.Windows.Forms.MenuItem()
        Me.MenuCopyPS = New System.Windows.Forms.MenuItem()
        Me.MenuCopySolved = New System.Windows.Forms.MenuItem()
        Me.MenuPaste = New System.Windows.Forms.MenuItem()
        Me.MenuSetup = New System.Windows.Forms.MenuItem()
        Me.MenuTools = New System.Windows.Forms.MenuItem()
        Me.MenuFilter = New System.Windows.Forms.MenuItem()
        Me.MenuMarkup = New System.Windows.Forms.MenuItem()
        Me.MenuConfig = New System.Windows.Forms.MenuItem()
        Me.MenuPairs = New System.Windows.Forms.MenuItem()
        Me.MenuLetters = New System.Windows.Forms.MenuItem()
        Me.MenuHor = New System.Windows.Forms.MenuItem()
        Me.MenuVer = New System.Windows.Forms.MenuItem()
        Me.MenuSum = New System.Windows.Forms.MenuItem()
        Me.MenuSumClear = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuAddCage = New System.Windows.Forms.MenuItem()
        Me.MenuRemoveCage = New System.Windows.Forms.MenuItem()
        Me.MenuItem14 = New System.Windows.Forms.MenuItem()
        Me.MenuAddCell = New System.Windows.Forms.MenuItem()
        Me.MenuSubtractCell = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.MenuAddBox = New System.Windows.Forms.MenuItem()
        Me.MenuAddRow = New System.Windows.Forms.MenuItem()
        Me.MenuAddCol = New System.Windows.Forms.MenuItem()
        Me.MenuItem15 = New System.Windows.Forms.MenuItem()
        Me.MenuAutoCompare = New System.Windows.Forms.MenuItem()
        Me.MenuCompare45 = New System.Windows.Forms.MenuItem()
        Me.MenuCompare90 = New System.Windows.Forms.MenuItem()
        Me.MenuCompare135 = New System.Windows.Forms.MenuItem()
        Me.MenuCompare180 = New System.Windows.Forms.MenuItem()
        Me.MenuSolver = New System.Windows.Forms.MenuItem()
        Me.MenuHint = New System.Windows.Forms.MenuItem()
        Me.MenuStep = New System.Windows.Forms.MenuItem()
        Me.MenuDLX = New System.Windows.Forms.MenuItem()
        Me.MenuOptions = New System.Windows.Forms.MenuItem()
        Me.MenuBoxes = New System.Windows.Forms.MenuItem()
        Me.MenuJigsaw = New System.Windows.Forms.MenuItem()
        Me.MenuThickBorders = New System.Windows.Forms.MenuItem()
        Me.MenuDiagonals = New System.Windows.Forms.MenuItem()
        Me.MenuLineStyle = New System.Windows.Forms.MenuItem()
        Me.MenuLinesSimple = New System.Windows.Forms.MenuItem()
        Me.MenuLinesNice = New System.Windows.Forms.MenuItem()
        Me.MenuLinesChique = New System.Windows.Forms.MenuItem()
        Me.MenuLinesPosh = New System.Windows.Forms.MenuItem()
        Me.MenuPrintMarkers = New System.Windows.Forms.MenuItem()
        Me.MenuWords = New System.Windows.Forms.MenuItem()
        Me.MenuHelp = New System.Windows.Forms.MenuItem()
        Me.MenuHelpInfo = New System.Windows.Forms.MenuItem()
        Me.MenuAbout = New System.Windows.Forms.MenuItem()
        Me.saveDlg = New System.Windows.Forms.SaveFileDialog()
        Me.OpenDlg = New System.Windows.Forms.OpenFileDialog()
        Me.FilterBox = New System.Windows.Forms.PictureBox()
        Me.MarkerBox = New System.Windows.Forms.PictureBox()
        Me.PairsBox = New System.Windows.Forms.PictureBox()
        Me.PrintDlg = New System.Windows.Forms.PrintDialog()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.MenuPlace1 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace2 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace3 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace4 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace5 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace6 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace7 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace8 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace9 = New System.Windows.Forms.MenuItem()
        Me.MenuPlace0 = New System.Windows.Forms.MenuItem()
        Me.MenuRestrictSep = New System.Windows.Forms.MenuItem()
        Me.MenuRestrict = New System.Windows.Forms.MenuItem()
        Me.MenuToggleSep = New System.Windows.Forms.MenuItem()
        Me.MenuToggle1 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle2 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle3 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle4 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle5 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle6 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle7 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle8 = New System.Windows.Forms.MenuItem()
        Me.MenuToggle9 = New System.Windows.Forms.MenuItem()
        Me.ConfigBox = New System.Windows.Forms.PictureBox()
        Me.GridBox = New System.Windows.Forms.PictureBox()
        CType(Me.SBPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SBPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SBPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SBPanel4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SBPanel5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SBPanel6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 451)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.SBPanel1, Me.SBPanel2, Me.SBPanel3, Me.SBPanel4, Me.SBPanel5, Me.SBPanel6})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(534, 20)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 0
        Me.StatusBar1.Text = "StatusBar1"
        '
        'SBPanel1
        '
        Me.SBPanel1.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.SBPanel1.Text = "Setup"
        Me.SBPanel1.ToolTipText = "Mode"
        Me.SBPanel1.Width = 50
        '
        'SBPanel2
        '
        Me.SBPanel2.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.SBPanel2.Text = "Sum:"
        Me.SBPanel2.Width = 40
        '
        'SBPanel3
        '
        Me.SBPanel3.ToolTipText = "Result of sum calculation"
        Me.SBPanel3.Width = 70
        '
        'SBPanel4
        '
        Me.SBPanel4.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.SBPanel4.Text = "Cage:"
        Me.SBPanel4.Width = 40
        '
        'SBPanel5
        '
        Me.SBPanel5.ToolTipText = "Remaining cage sum"
        Me.SBPanel5.Width = 30
        '
        'SBPanel6
        '
        Me.SBPanel6.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.SBPanel6.Width = 334
        '
        'Menu1
        '
        Me.Menu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuTools, Me.MenuSum, Me.MenuSolver, Me.MenuOptions, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuNew, Me.MenuNewJigsaw, Me.MenuOpen, Me.MenuSave, Me.MenuPrint, Me.MenuPlay, Me.MenuRestart, Me.MenuItem3, Me.MenuExit})
        Me.MenuFile.Text = "File"
        '
        'MenuNew
        '
        Me.MenuNew.Index = 0
        Me.MenuNew.Text = "New"
        '
        'MenuNewJigsaw
        '
        Me.MenuNewJigsaw.Index = 1
        Me.MenuNewJigsaw.Text = "New Jigsaw..."
        '
        'MenuOpen
        '
        Me.MenuOpen.Index = 2
        Me.MenuOpen.Text = "Open..."
        '
        'MenuSave
        '
        Me.MenuSave.Index = 3
        Me.MenuSave.Text = "Save"
        '
        'MenuPrint
        '
        Me.MenuPrint.Index = 4
        Me.MenuPrint.Text = "Print..."
        '
        'MenuPlay
        '
        Me.MenuPlay.Index = 5
        Me.MenuPlay.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.MenuPlay.Text = "Play"
        '
        'MenuRestart
        '
        Me.MenuRestart.Enabled = False
        Me.MenuRestart.Index = 6
        Me.MenuRestart.Text = "Restart"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 7
        Me.MenuItem3.Text = "-"
        '
        'MenuExit
        '
        Me.MenuExit.Index = 8
        Me.MenuExit.Text = "Exit"
        '
        'MenuEdit
        '
        Me.MenuEdit.Index = 1
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuUndo, Me.MenuRedo, Me.MenuItem4, Me.MenuCopyText, Me.MenuCopyMarks1, Me.MenuCopyMarks2, Me.MenuCopySQ, Me.MenuCopyPS, Me.MenuCopySolved, Me.MenuPaste, Me.MenuSetup})
        Me.MenuEdit.Text = "Edit"
        '
        'MenuUndo
        '
        Me.MenuUndo.Enabled = False
        Me.MenuUndo.Index = 0
        Me.MenuUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.MenuUndo.Text = "Undo"
        '
        'MenuRedo
        '
        Me.MenuRedo.Enabled = False
        Me.MenuRedo.Index = 1
        Me.MenuRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY
        Me.MenuRedo.Text = "Redo"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 2
        Me.MenuItem4.Text = "-"
        '
        'MenuCopyText
        '
        Me.MenuCopyText.Enabled = False
        Me.MenuCopyText.Index = 3
        Me.MenuCopyText.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.MenuCopyText.Text = "Copy (Text)"
        '
        'MenuCopyMarks1
        '
        Me.MenuCopyMarks1.Enabled = False
        Me.MenuCopyMarks1.Index = 4
        Me.MenuCopyMarks1.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.MenuCopyMarks1.Text = "Copy (Sums+Marks)"
        '
        'MenuCopyMarks2
        '
        Me.MenuCopyMarks2.Enabled = False
        Me.MenuCopyMarks2.Index = 5
        Me.MenuCopyMarks2.Text = "Copy (Marks only)"
        '
        'MenuCopySQ
        '
        Me.MenuCopySQ.Enabled = False
        Me.MenuCopySQ.Index = 6
        Me.MenuCopySQ.Text = "Copy (SumoCue)"
        '
        'MenuCopyPS
        '
        Me.MenuCopyPS.Enabled = False
        Me.MenuCopyPS.Index = 7
        Me.MenuCopyPS.Text = "Copy (PS)"
        '
        'MenuCopySolved
        '
        Me.MenuCopySolved.Enabled = False
        Me.MenuCopySolved.Index = 8
        Me.MenuCopySolved.Text = "Copy (solution)"
        '
        'MenuPaste
        '
        Me.MenuPaste.Index = 9
        Me.MenuPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.MenuPaste.Text = "Paste"
        '
        'MenuSetup
        '
        Me.MenuSetup.Enabled = False
        Me.MenuSetup.Index = 10
        Me.MenuSetup.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.MenuSetup.Text = "Setup"
        '
        'MenuTools
        '
        Me.MenuTools.Enabled = False
        Me.MenuTools.Index = 2
        Me.MenuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFilter, Me.MenuMarkup, Me.MenuConfig, Me.MenuPairs, Me.MenuLetters, Me.MenuHor, Me.MenuVer})
        Me.MenuTools.Text = "Tools"
        '
        'MenuFilter
        '
        Me.MenuFilter.Index = 0
        Me.MenuFilter.Text = "Filter (F)"
        '
        'MenuMarkup
        '
        Me.MenuMarkup.Index = 1
        Me.MenuMarkup.Text = "Markup (M)"
        '
        'MenuConfig
        '
        Me.MenuConfig.Index = 2
        Me.MenuConfig.Text = "Configurations (X)"
        '
        'MenuPairs
        '
        Me.MenuPairs.Index = 3
        Me.MenuPairs.Text = "Pairs (P)"
        '
        'MenuLetters
        '
        Me.MenuLetters.Index = 4
        Me.MenuLetters.Text = "Letters (L)"
        Me.MenuLetters.Visible = False
        '
        'MenuHor
        '
        Me.MenuHor.Index = 5
        Me.MenuHor.Text = "Horizontal Words (H)"
        Me.MenuHor.Visible = False
        '
        'MenuVer
        '
        Me.MenuVer.Index = 6
        Me.MenuVer.Text = "Vertical Words (V)"
        Me.MenuVer.Visible = False
        '
        'MenuSum
        '
        Me.MenuSum.Enabled = False
        Me.MenuSum.Index = 3
        Me.MenuSum.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuSumClear, Me.MenuItem5, Me.MenuAddCage, Me.MenuRemoveCage, Me.MenuItem14, Me.MenuAddCell, Me.MenuSubtractCell, Me.MenuItem11, Me.MenuAddBox, Me.MenuAddRow, Me.MenuAddCol, Me.MenuItem15, Me.MenuAutoCompare, Me.MenuCompare45, Me.MenuCompare90, Me.MenuCompare135, Me.MenuCompare180})
        Me.MenuSum.Text = "Sum"
        '
        'MenuSumClear
        '
        Me.MenuSumClear.Index = 0
        Me.MenuSumClear.Text = "Clear (Z)"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "-"
        '
        'MenuAddCage
        '
        Me.MenuAddCage.Index = 2
        Me.MenuAddCage.Text = "Add Cage (+)"
        '
        'MenuRemoveCage
        '
        Me.MenuRemoveCage.Index = 3
        Me.MenuRemoveCage.Text = "Remove Cage (-)"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 4
        Me.MenuItem14.Text = "-"
        '
        'MenuAddCell
        '
        Me.MenuAddCell.Index = 5
        Me.MenuAddCell.Text = "Add Cell (A)"
        '
        'MenuSubtractCell
        '
        Me.MenuSubtractCell.Index = 6
        Me.MenuSubtractCell.Text = "Subtract Cell (S)"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 7
        Me.MenuItem11.Text = "-"
        '
        'MenuAddBox
        '
        Me.MenuAddBox.Index = 8
        Me.MenuAddBox.Text = "Add Nonet (N)"
        '
        'MenuAddRow
        '
        Me.MenuAddRow.Index = 9
        Me.MenuAddRow.Text = "Add Row (R)"
        '
        'MenuAddCol
        '
        Me.MenuAddCol.Index = 10
        Me.MenuAddCol.Text = "Add Column (C)"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 11
        Me.MenuItem15.Text = "-"
        '
        'MenuAutoCompare
        '
        Me.MenuAutoCompare.Checked = True
        Me.MenuAutoCompare.Index = 12
        Me.MenuAutoCompare.Text = "Auto Compare"
        '
        'MenuCompare45
        '
        Me.MenuCompare45.Index = 13
        Me.MenuCompare45.Shortcut = System.Windows.Forms.Shortcut.Ctrl1
        Me.MenuCompare45.Text = "Compare to 45"
        '
        'MenuCompare90
        '
        Me.MenuCompare90.Index = 14
        Me.MenuCompare90.Shortcut = System.Windows.Forms.Shortcut.Ctrl2
        Me.MenuCompare90.Text = "Compare to 90"
        '
        'MenuCompare135
        '
        Me.MenuCompare135.Index = 15
        Me.MenuCompare135.Shortcut = System.Windows.Forms.Shortcut.Ctrl3
        Me.MenuCompare135.Text = "Compare to 135"
        '
        'MenuCompare180
        '
        Me.MenuCompare180.Index = 16
        Me.MenuCompare180.Shortcut = System.Windows.Forms.Shortcut.Ctrl4
        Me.MenuCompare180.Text = "Compare to 180"
        '
        'MenuSolver
        '
        Me.MenuSolver.Index = 4
        Me.MenuSolver.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHint, Me.MenuStep, Me.MenuDLX})
        Me.MenuSolver.Text = "Solver"
        '
        'MenuHint
        '
        Me.MenuHint.Enabled = False
        Me.MenuHint.Index = 0
        Me.MenuHint.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.MenuHint.Text = "Hint"
        '
        'MenuStep
        '
        Me.MenuStep.Enabled = False
        Me.MenuStep.Index = 1
        Me.MenuStep.Shortcut = System.Windows.Forms.Shortcut.F11
        Me.MenuStep.Text = "Step"
        '
        'MenuDLX
        '
        Me.MenuDLX.Index = 2
        Me.MenuDLX.Shortcut = System.Windows.Forms.Shortcut.F10
        Me.MenuDLX.Text = "Solve"
        '
        'MenuOptions
        '
        Me.MenuOptions.Index = 5
        Me.MenuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuBoxes, Me.MenuJigsaw, Me.MenuThickBorders, Me.MenuDiagonals, Me.MenuLineStyle, Me.MenuPrintMarkers, Me.MenuWords})
        Me.MenuOptions.Text = "Options"
        '
        'MenuBoxes
        '
        Me.MenuBoxes.Checked = True
        Me.MenuBoxes.Index = 0
        Me.MenuBoxes.Text = "3x3 Nonets"
        '
        'MenuJigsaw
        '
        Me.MenuJigsaw.Enabled = False
        Me.MenuJigsaw.Index = 1
        Me.MenuJigsaw.Text = "Jigsaw Nonets"
        '
        'MenuThickBorders
        '
        Me.MenuThickBorders.Index = 2
        Me.MenuThickBorders.Text = "Thick Nonet Borders"
        '
        'MenuDiagonals
        '
        Me.MenuDiagonals.Index = 3
        Me.MenuDiagonals.Text = "Diagonals"
        '
        'MenuLineStyle
        '
        Me.MenuLineStyle.Index = 4
        Me.MenuLineStyle.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuLinesSimple, Me.MenuLinesNice, Me.MenuLinesChique, Me.MenuLinesPosh})
        Me.MenuLineStyle.Text = "Text Line Style"
        '
        'MenuLinesSimple
        '
        Me.MenuLinesSimple.Index = 0
        Me.MenuLinesSimple.RadioCheck = True
        Me.MenuLinesSimple.Text = "Simple"
        '
        'MenuLinesNice
        '
        Me.MenuLinesNice.Checked = True
        Me.MenuLinesNice.Index = 1
        Me.MenuLinesNice.RadioCheck = True
        Me.MenuLinesNice.Text = "Nice"
        '
        'MenuLinesChique
        '
        Me.MenuLinesChique.Index = 2
        Me.MenuLinesChique.RadioCheck = True
        Me.MenuLinesChique.Text = "Chique"
        '
        'MenuLinesPosh
        '
        Me.MenuLinesPosh.Index = 3
        Me.MenuLinesPosh.RadioCheck = True
        Me.MenuLinesPosh.Text = "Posh"
        '
        'MenuPrintMarkers
        '
        Me.MenuPrintMarkers.Index = 5
        Me.MenuPrintMarkers.Text = "Print Candidates"
        '
        'MenuWords
        '
        Me.MenuWords.Index = 6
        Me.MenuWords.Text = "Crossword Killer..."
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 6
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelpInfo, Me.MenuAbout})
        Me.MenuHelp.Text = "Help"
        '
        'MenuHelpInfo
        '
        Me.MenuHelpInfo.Index = 0
        Me.MenuHelpInfo.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.MenuHelpInfo.Text = "Info..."
        '
        'MenuAbout
        '
        Me.MenuAbout.Index = 1
        Me.MenuAbout.Text = "About..."
        '
        'saveDlg
        '
        Me.saveDlg.DefaultExt = "sum"
        Me.saveDlg.Filter = "SumoCue files|*.sum|All files|*.*"
        Me.saveDlg.Title = "Save Killer Sudoku"
        '
        'OpenDlg
        '
        Me.OpenDlg.DefaultExt = "sum"
        Me.OpenDlg.Filter = "SumoCue files|*.sum|All files|*.*"
        '
        'FilterBox
        '
        Me.FilterBox.BackColor = System.Drawing.SystemColors.Control
        Me.FilterBox.Location = New System.Drawing.Point(8, 424)
        Me.FilterBox.Name = "FilterBox"
        Me.FilterBox.Size = New System.Drawing.Size(180, 21)
        Me.FilterBox.TabIndex = 1
        Me.FilterBox.TabStop = False
        Me.FilterBox.Visible = False
        '
        'MarkerBox
        '
        Me.MarkerBox.Location = New System.Drawing.Point(228, 418)
        Me.MarkerBox.Name = "MarkerBox"
        Me.MarkerBox.Size = New System.Drawing.Size(180, 30)
        Me.MarkerBox.TabIndex = 7
        Me.MarkerBox.TabStop = False
        Me.MarkerBox.Visible = False
        '
        'PairsBox
        '
        Me.PairsBox.BackColor = System.Drawing.SystemColors.Control
        Me.PairsBox.Location = New System.Drawing.Point(416, 336)
        Me.PairsBox.Name = "PairsBox"
        Me.PairsBox.Size = New System.Drawing.Size(112, 112)
        Me.PairsBox.TabIndex = 8
        Me.PairsBox.TabStop = False
        Me.PairsBox.Visible = False
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuPlace1, Me.MenuPlace2, Me.MenuPlace3, Me.MenuPlace4, Me.MenuPlace5, Me.MenuPlace6, Me.MenuPlace7, Me.MenuPlace8, Me.MenuPlace9, Me.MenuPlace0, Me.MenuRestrictSep, Me.MenuRestrict, Me.MenuToggleSep, Me.MenuToggle1, Me.MenuToggle2, Me.MenuToggle3, Me.MenuToggle4, Me.MenuToggle5, Me.MenuToggle6, Me.MenuToggle7, Me.MenuToggle8, Me.MenuToggle9})
        '
        'MenuPlace1
        '
        Me.MenuPlace1.Index = 0
        Me.MenuPlace1.Text = "Place Digit 1"
        '
        'MenuPlace2
        '
        Me.MenuPlace2.Index = 1
        Me.MenuPlace2.Text = "Place Digit 2"
        '
        'MenuPlace3
        '
        Me.MenuPlace3.Index = 2
        Me.MenuPlace3.Text = "Place Digit 3"
        '
        'MenuPlace4
        '
        Me.MenuPlace4.Index = 3
        Me.MenuPlace4.Text = "Place Digit 4"
        '
        'MenuPlace5
        '
        Me.MenuPlace5.Index = 4
        Me.MenuPlace5.Text = "Place Digit 5"
        '
        'MenuPlace6
        '
        Me.MenuPlace6.Index = 5
        Me.MenuPlace6.Text = "Place Digit 6"
        '
        'MenuPlace7
        '
        Me.MenuPlace7.Index = 6
        Me.MenuPlace7.Text = "Place Digit 7"
        '
        'MenuPlace8
        '
        Me.MenuPlace8.Index = 7
        Me.MenuPlace8.Text = "Place Digit 8"
        '
        'MenuPlace9
        '
        Me.MenuPlace9.Index = 8
        Me.MenuPlace9.Text = "Place Digit 9"
        '
        'MenuPlace0
        '
        Me.MenuPlace0.Index = 9
        Me.MenuPlace0.Text = "Clear Digit"
        '
        'MenuRestrictSep
        '
        Me.MenuRestrictSep.Index = 10
        Me.MenuRestrictSep.Text = "-"
        '
        'MenuRestrict
        '
        Me.MenuRestrict.Index = 11
        Me.MenuRestrict.Text = "Restrict"
        '
        'MenuToggleSep
        '
        Me.MenuToggleSep.Index = 12
        Me.MenuToggleSep.Text = "-"
        '
        'MenuToggle1
        '
        Me.MenuToggle1.Index = 13
        Me.MenuToggle1.Text = "Disable 1"
        '
        'MenuToggle2
        '
        Me.MenuToggle2.Index = 14
        Me.MenuToggle2.Text = "Disable 2"
        '
        'MenuToggle3
        '
        Me.MenuToggle3.Index = 15
        Me.MenuToggle3.Text = "Disable 3"
        '
        'MenuToggle4
        '
        Me.MenuToggle4.Index = 16
        Me.MenuToggle4.Text = "Disable 4"
        '
        'MenuToggle5
        '
        Me.MenuToggle5.Index = 17
        Me.MenuToggle5.Text = "Disable 5"
        '
        'MenuToggle6
        '
        Me.MenuToggle6.Index = 18
        Me.MenuToggle6.Text = "Disable 6"
        '
        'MenuToggle7
        '
        Me.MenuToggle7.Index = 19
        Me.MenuToggle7.Text = "Disable 7"
        '
        'MenuToggle8
        '
        Me.MenuToggle8.Index = 20
        Me.MenuToggle8.Text = "Disable 8"
        '
        'MenuToggle9
        '
        Me.MenuToggle9.Index = 21
        Me.MenuToggle9.Text = "Disable 9"
        '
        'ConfigBox
        '
        Me.ConfigBox.Location = New System.Drawing.Point(416, 5)
        Me.ConfigBox.Name = "ConfigBox"
        Me.ConfigBox.Size = New System.Drawing.Size(114, 324)
        Me.ConfigBox.TabIndex = 12
        Me.ConfigBox.TabStop = False
        '
        'GridBox
        '
        Me.GridBox.BackColor = System.Drawing.Color.FromArgb(211, 212, 215)
        Me.GridBox.Location = New System.Drawing.Point(5, 5)
        Me.GridBox.Name = "GridBox"
        Me.GridBox.Size = New System.Drawing.Size(408, 408)
        Me.GridBox.TabIndex = 13
        Me.GridBox.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(534, 471)
        Me.Controls.Add(Me.GridBox)
        Me.Controls.Add(Me.ConfigBox)
        Me.Controls.Add(Me.PairsBox)
        Me.Controls.Add(Me.MarkerBox)
        Me.Controls.Add(Me.FilterBox)
        Me.Controls.Add(Me.StatusBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Menu = Me.Menu1
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SumoCue"
        CType(Me.SBPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SBPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SBPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SBPanel4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SBPanel5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SBPanel6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' GridBox sits at (5,5), so a frame from (4,4) two pixels larger leaves one pixel on each
        ' side.
        System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics, 4, 4, GridBox.Width + 2, GridBox.Height + 2, Windows.Forms.Border3DStyle.SunkenOuter)
    End Sub


    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GridBox.Paint

        Puzzle.Paint(e.Graphics)

    End Sub


    Private Sub Grid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridBox.MouseDown
        ' Errors from either mouse handler are shown in a box instead of escaping the event.
        Try

            If SetupMode Then
                MouseDownSetup(e)
                Exit Sub
            End If
            MouseDownPlay(e)
        Catch exp As Exception
            MessageBox.Show(exp.ToString, "SumoCue", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridBox.DoubleClick
        ' Setup mode ignores double-clicks.
        If SetupMode Then Exit Sub
        AutoFill()
    End Sub

End Class
