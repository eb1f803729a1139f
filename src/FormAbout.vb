''' <summary>
''' Fills an about dialog with the product version, company name, the executable's creation date and
''' the runtime version, and handles two actions. The update check requests the configured
''' UpdateServer address with the shown version as a query value. It reads the reply line by line as
''' key=value text and compares the reported version with the shown one. The link label opens
''' whatever its text names.
''' </summary>
Public Class FormAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Version.Text = Application.ProductVersion
        Me.Copyright.Text = Application.CompanyName
        ' The shown date is the executable file's creation time, not a value stored at build.
        Me.BuildDate.Text = System.IO.File.GetCreationTime(Application.ExecutablePath).ToShortDateString
        Me.FwVersion.Text = Environment.Version.ToString
    End Sub

    Private Sub ButtonCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCheck.Click
        ' Without an UpdateServer setting the address is only the query part, which
        ' WebRequest.Create rejects, so the Catch reports it.
        Dim url As String = (System.Configuration.ConfigurationManager.AppSettings("UpdateServer") & "?vn=" & Me.Version.Text)
        Dim response As System.Net.WebResponse
        Dim currentVersion As String = String.Empty
        Dim releaseDate As String = String.Empty
        Dim releaseNotes As String = String.Empty

        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(url)
            response = request.GetResponse()
            Dim dataStream As System.IO.Stream = response.GetResponseStream()
            ' Use encoding UTF-8 to read the Stream.
            Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")

            Dim reader As System.IO.StreamReader = New System.IO.StreamReader(dataStream, encode)
            Dim line As String = reader.ReadLine
            Do While Not line Is Nothing
                If line.StartsWith("CurrentVersion=") Then
                    ' 15 is the length of the CurrentVersion= prefix, so CurrentVersion=2.1 yields
                    ' 2.1.
                    currentVersion = line.Substring(15)
                ElseIf line.StartsWith("ReleaseDate=") Then
                    releaseDate = line.Substring(12)
                ElseIf line.StartsWith("Notes=") Then
                    releaseNotes = line.Substring(6)
                Else
                    ' Unprefixed lines extend the notes only after a non-empty Notes value; lines
                    ' before it, or after a Notes= with nothing following, are dropped.
                    If releaseNotes.Length > 0 Then
                        releaseNotes = releaseNotes & Environment.NewLine & line
                    End If
                End If
                line = reader.ReadLine
            Loop
            reader.Close
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Check Latest Version", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Exit Sub still runs the Finally block, so the response is closed on failure too.
            Exit Sub
        Finally
            ' response stays Nothing when WebRequest.Create or GetResponse throws before it is
            ' assigned.
            If Not response Is Nothing Then
                response.Close
            End If
        End Try

        If currentVersion.Length = 0 Then
            MessageBox.Show("Unable to obtain release information. Check your internet connection.", "Check Latest Version", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf currentVersion = Me.Version.Text Then
            MessageBox.Show("Your Version of SumoCue is up to date", "Check Latest Version", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show( _
                "A more recent version " & currentVersion & " is available for download since " & _
                releaseDate & "." & Environment.NewLine & _
                "Notes:" & Environment.NewLine & _
                releaseNotes, _
                "Check Latest Version", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            System.Diagnostics.Process.Start(Me.LinkLabel1.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Browser Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
