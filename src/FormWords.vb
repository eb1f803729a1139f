' Shows the puzzle's word list for its letters so the user can edit it, fetch one from a web
' address the puzzle builds, and write it back to the puzzle. The constructor fills the editor
' from dictionary entries 9 down to 2. Accept passes the letters, the cross-word flag and the
' filtered words to the puzzle. The dialog returns OK only through Accept.
#Region " Imports "

Imports System.IO
Imports System.Net
Imports System.Text

#End Region ' Imports

Partial Public Class FormWords

	Private Puzzle As Puzzle

	Public Sub New(ByVal pz As Puzzle)

		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		Puzzle = pz
		Letters.Text = pz.Letters
		ValidWords.Text = String.Empty
		' Entry 9's words appear first, one per line.
		For ndx As Integer = 9 To 2 Step -1
			Dim word As Word
			For Each word In pz.Dictionary(ndx)
				If ValidWords.Text.Length > 0 Then
					ValidWords.Text &= Environment.NewLine
				End If
				ValidWords.Text &= word.Text
			Next
		Next
		UseCrossWords.Checked = pz.UseCrossWords
		' Cancel is the default, so closing by the Cancel button or the close box reports no
		' change.
		Me.DialogResult = DialogResult.Cancel

	End Sub

	Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
		Dim url As String = Puzzle.GetWordsURL(Letters.Text.ToLower)
		Try
			' Opens the address with the system's default handler, and a failure shows as a
			' warning.
			System.Diagnostics.Process.Start(url)
		Catch ex As Exception
			MessageBox.Show(ex.Message, "Browser Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
		End Try
	End Sub

	Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAccept.Click
		Puzzle.SetCrossWords(Letters.Text, UseCrossWords.Checked)
		Dim st As String
		For Each st In ValidWords.Lines
			' This skips blank lines, one-character lines and lines longer than nine characters.
			If (st.Length > 1) And (st.Length <= 9) Then
				Puzzle.AddWord(st)
			End If
		Next
		' `And` evaluates both flags, and candidates reload only when both are set.
		If Puzzle.HasDictionary And Puzzle.PlayMode Then
			Puzzle.WordCages.LoadCandidates()
		End If
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
		Me.Close()
	End Sub

	Private Sub ButtonIAS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonIAS.Click
		Dim response As WebResponse = Nothing
		Dim url As String = Puzzle.GetWordsURL(Letters.Text.ToLower)
		Try
			Dim request As WebRequest = WebRequest.Create(url)
			response = request.GetResponse()
			Dim responseStream As Stream = response.GetResponseStream()
			Dim responseEncoding As Encoding = Encoding.GetEncoding("utf-8")
			Dim responseReader As New StreamReader(responseStream, responseEncoding)
			Dim printFlag As Boolean = False
			Dim words As String = String.Empty
			Dim line As String = responseReader.ReadLine?.Trim
			While line IsNot Nothing
				' Only lines between exact PRE tag lines are kept, minus one-character lines.
				If line = "<PRE>" Then
					printFlag = True
				ElseIf line = "</PRE>" Then
					printFlag = False
				ElseIf printFlag AndAlso (line.Length > 1) Then
					If words.Length > 0 Then
						words &= Environment.NewLine
					End If
					words &= line
				End If
				line = responseReader.ReadLine
			End While
			responseReader.Close()
			' An empty result still clears the editor after the warning.
			If words = String.Empty Then
				MessageBox.Show("No words found. The anagram server may be busy. Try again later or save the words with the puzzle", "Retrieve Crosswords", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			End If
			ValidWords.Text = words
		Catch ex As Exception
			MessageBox.Show(ex.Message, "Retrieve Crosswords", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' This closes the response even when reading throws.
			If response IsNot Nothing Then response.Close()
		End Try
	End Sub

End Class
