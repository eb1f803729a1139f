Partial Public Class FormWords
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents ButtonIAS As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents UseCrossWords As System.Windows.Forms.CheckBox
	Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
	Friend WithEvents Letters As System.Windows.Forms.TextBox
	Friend WithEvents ValidWords As System.Windows.Forms.TextBox
	Friend WithEvents ButtonAccept As System.Windows.Forms.Button

	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormWords))
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Letters = New System.Windows.Forms.TextBox()
		Me.UseCrossWords = New System.Windows.Forms.CheckBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
		Me.ValidWords = New System.Windows.Forms.TextBox()
		Me.ButtonAccept = New System.Windows.Forms.Button()
		Me.ButtonCancel = New System.Windows.Forms.Button()
		Me.ButtonIAS = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(16, 44)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(104, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Letters from 1 to 9:"
		'
		'Letters
		'
		Me.Letters.Location = New System.Drawing.Point(124, 40)
		Me.Letters.Name = "Letters"
		Me.Letters.Size = New System.Drawing.Size(80, 20)
		Me.Letters.TabIndex = 1
		Me.Letters.Text = "abcdefghi"
		'
		'UseCrossWords
		'
		Me.UseCrossWords.Location = New System.Drawing.Point(16, 16)
		Me.UseCrossWords.Name = "UseCrossWords"
		Me.UseCrossWords.Size = New System.Drawing.Size(212, 16)
		Me.UseCrossWords.TabIndex = 2
		Me.UseCrossWords.Text = "Enable Crossword Killer functions"
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(16, 68)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(104, 16)
		Me.Label2.TabIndex = 3
		Me.Label2.Text = "Valid words:"
		'
		'LinkLabel1
		'
		Me.LinkLabel1.Location = New System.Drawing.Point(244, 44)
		Me.LinkLabel1.Name = "LinkLabel1"
		Me.LinkLabel1.Size = New System.Drawing.Size(136, 16)
		Me.LinkLabel1.TabIndex = 4
		Me.LinkLabel1.TabStop = True
		Me.LinkLabel1.Text = "Internet Anagram Server"
		'
		'ValidWords
		'
		Me.ValidWords.Location = New System.Drawing.Point(124, 64)
		Me.ValidWords.Multiline = True
		Me.ValidWords.Name = "ValidWords"
		Me.ValidWords.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.ValidWords.Size = New System.Drawing.Size(100, 304)
		Me.ValidWords.TabIndex = 5
		Me.ValidWords.Text = ""
		'
		'ButtonAccept
		'
		Me.ButtonAccept.Location = New System.Drawing.Point(280, 304)
		Me.ButtonAccept.Name = "ButtonAccept"
		Me.ButtonAccept.Size = New System.Drawing.Size(100, 28)
		Me.ButtonAccept.TabIndex = 6
		Me.ButtonAccept.Text = "OK"
		'
		'ButtonCancel
		'
		Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCancel.Location = New System.Drawing.Point(280, 340)
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.Size = New System.Drawing.Size(100, 28)
		Me.ButtonCancel.TabIndex = 7
		Me.ButtonCancel.Text = "Cancel"
		'
		'ButtonIAS
		'
		Me.ButtonIAS.Location = New System.Drawing.Point(276, 72)
		Me.ButtonIAS.Name = "ButtonIAS"
		Me.ButtonIAS.Size = New System.Drawing.Size(104, 28)
		Me.ButtonIAS.TabIndex = 8
		Me.ButtonIAS.Text = "Retrieve Words"
		'
		'FormWords
		'
		Me.AcceptButton = Me.ButtonAccept
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.ButtonCancel
		Me.ClientSize = New System.Drawing.Size(390, 376)
		Me.Controls.Add(Me.ButtonIAS)
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.ButtonAccept)
		Me.Controls.Add(Me.ValidWords)
		Me.Controls.Add(Me.LinkLabel1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.UseCrossWords)
		Me.Controls.Add(Me.Letters)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormWords"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Crossword Killer Settings"
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
