' Stand-in for the two servers SumoCue asks, on this machine: SumoCueStubs serve PORT WORDS RELEASE
' listens on 127.0.0.1:PORT. /anagram...?anagram=letters answers, between <PRE> and </PRE>, the
' words of 2 to 9 letters of the word list WORDS that the letters make; any other path is the
' update server and answers the lines of the release file RELEASE.
Imports System.IO
Imports System.Net
Imports System.Text

Public Module Stubs

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 4 OrElse args(0) <> "serve" Then
            Console.Error.WriteLine("usage: SumoCueStubs serve PORT WORDS RELEASE")
            Return 2
        End If
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(1) & "/")
        listener.Start()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim page As String
            Try
                If context.Request.Url.AbsolutePath.StartsWith("/anagram") Then
                    page = Anagrams(If(context.Request.QueryString("anagram"), String.Empty), args(2))
                Else
                    page = File.ReadAllText(args(3))
                End If
                context.Response.StatusCode = 200
            Catch ex As Exception
                page = ex.Message
                context.Response.StatusCode = 500
            End Try
            Dim body() As Byte = Encoding.UTF8.GetBytes(page)
            context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Function

    ''' <summary>
    ''' The words of the list that use each letter at most as often as letters holds it.
    ''' </summary>
    Public Function Anagrams(ByVal letters As String, ByVal wordList As String) As String
        Dim page As New StringBuilder("<html><body>" & vbLf & "<PRE>" & vbLf)
        Dim have As String = letters.ToLowerInvariant()
        For Each word As String In File.ReadLines(wordList)
            If word.Length >= 2 AndAlso word.Length <= 9 AndAlso word.All(Function(c) c >= "a"c AndAlso c <= "z"c) Then
                Dim rest As String = have
                Dim fits As Boolean = True
                For Each c As Char In word
                    Dim i As Integer = rest.IndexOf(c)
                    If i < 0 Then
                        fits = False
                        Exit For
                    End If
                    rest = rest.Remove(i, 1)
                Next
                If fits Then page.Append(word).Append(vbLf)
            End If
        Next
        Return page.Append("</PRE>" & vbLf & "</body></html>" & vbLf).ToString()
    End Function

End Module
