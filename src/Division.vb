Imports System.Collections.Generic
Imports Microsoft.VisualBasic

''' <summary>
''' Holds a fixed array of houses of one HouseType for a puzzle, each created with a back reference
''' to this division and its index. The indexer and enumerator read that array directly, and Size is
''' its length. FullCoverage is true only when there are exactly nine houses, and Enforce is stored
''' as given.
''' </summary>
Public Class Division
  Implements IEnumerable

#Region " Declarations "

  Public Puzzle As Puzzle
  Public Type As HouseType
  Private Houses As House()
  Public Enforce As Boolean

#End Region

#Region " Constructors "

  Public Sub New(ByVal pz As Puzzle, ByVal tp As HouseType, ByVal sz As Integer, ByVal ef As Boolean)
    Me.Puzzle = pz
    ' sz is the house count. An sz of 0 gives an empty array, and the loop below does nothing.
    Me.Houses = New House(sz - 1) {}
    Me.Type = tp
    Me.Enforce = ef


    For i As Integer = 0 To sz - 1
      Me.Houses(i) = New House(Me, i)
    Next
  End Sub

#End Region

#Region " Properties "

  Default Public ReadOnly Property House(ByVal index As Integer) As House
    <DebuggerStepThrough()> _
    Get
      Return Me.Houses(index)
    End Get
  End Property

#End Region

#Region " Methods "

  <DebuggerStepThrough()> _
  Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return Me.Houses.GetEnumerator()
  End Function

#End Region

#Region " Calculated Properties "
  Public ReadOnly Property Size() As Integer
    <DebuggerStepThrough()> _
    Get
      Return Me.Houses.Length
    End Get
  End Property

  Public ReadOnly Property FullCoverage() As Boolean
    <DebuggerStepThrough()> _
    Get
      Return Me.Houses.Length = 9
    End Get
  End Property

#End Region

End Class
