Imports Microsoft.VisualBasic
''' <summary>
''' Groups the digit combinations that share one size and sum. Items is 1-based, so Alternatives is
''' both the count and the last used index. CanContain marks every digit found in some stored
''' combination, and CandidateCount counts the marked digits.
''' </summary>
Public Class CombiSet
  Public Size As Integer
  Public Sum As Integer
  Public Alternatives As Integer
  Public CandidateCount As Integer
  Public Items As Combi()
  Public CanContain As Boolean() = New Boolean(9) {}
  Public CanContainLoose As Boolean() = New Boolean(9) {}

  Public Sub New(ByVal size As Integer, ByVal sum As Integer)
    Me.Size = size
    Me.Sum = sum
    Alternatives = 0
  End Sub

  Public Sub New(ByVal c As Combi, ByVal max As Integer)
    Me.Items = New Combi(max) {}
    Me.Size = c.Size
    Me.Sum = c.Sum
    Me.Alternatives = 0
    Me.CandidateCount = 0
    Add(c)
  End Sub

  Public Sub Add(ByVal c As Combi)
    Me.Alternatives += 1
    c.Parent = Me
    Me.Items(Me.Alternatives) = c
    For i As Integer = 1 To 9
      ' A digit is counted only the first time any combination brings it in.
      If c.Contains(i) And Not CanContain(i) Then
        CanContain(i) = True
        CandidateCount += 1
      End If
    Next
  End Sub

End Class
