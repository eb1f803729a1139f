Imports System.IO

Public Class JigsawPatterns
    Public Sub New(ByVal fn As String)
        MyBase.New()

        Dim Pat As String, Nam As String

        Dim myReader As StreamReader
        myReader = New StreamReader(fn)

        ' Each N= line names every following J= line until the next N= line; patterns before any
        ' N= line get the default. Other lines are ignored.
        Try
            Nam = "N=Unnamed;Unknown" : Pat = myReader.ReadLine()
            While Pat IsNot Nothing
                If Pat.StartsWith("N=") Then
                    Nam = Pat
                ElseIf Pat.StartsWith("J=") Then
                    Items.Add(New JigsawPattern(Nam, Pat))
                End If
                Pat = myReader.ReadLine()
            End While
        Finally
            myReader.Close()
        End Try
        myReader = Nothing

    End Sub
    Public Items As New ArrayList
End Class

Public Class JigsawPattern
    Public Sub New(ByVal nl As String, ByVal ln As String)
        MyBase.New()

        Dim n As Integer
        Dim c As Char

        nl = nl.Substring(2) : ln = ln.Substring(2)

        n = nl.IndexOf(";")
        ' A name without an author takes an empty one.
        If n < 0 Then n = nl.Length : nl &= ";"

        Name = nl.Substring(0, n)
        Author = nl.Substring(n + 1)

        n = 0
        For Each c In ln
            ' Only digits 1 to 9 count, stored as pieces 0 to 8; IsValid needs exactly 81 of them,
            ' and digits past the 81st are counted but not stored.
            If Char.IsDigit(c) And c <> "0" Then
                If n <= 80 Then Pieces(n) = Integer.Parse(c) - 1
                n = n + 1
            End If
        Next
        IsValid = (n = 81)
    End Sub

    Public Name, Author As String
    Public Pieces(80) As Integer
    Public IsValid As Boolean

End Class
