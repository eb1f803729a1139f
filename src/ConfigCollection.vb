''' <summary>
''' Typed list of Config wrappers rebuilt from one CombiSet by Reload. List index ix holds the set's
''' 1-based Items(ix + 1).
''' </summary>
Public Class ConfigCollection
  Inherits CollectionBase

  Public [Set] As CombiSet

  Public Sub New()
  End Sub

  Public Sub Reload(ByVal cs As CombiSet)
    Me.[Set] = cs
    Me.InnerList.Clear()

    For i As Integer = 1 To cs.Alternatives
      Me.InnerList.Add(New Config(cs.Items(i)))
    Next
  End Sub

  Default Public ReadOnly Property Item(ByVal ix As Integer) As Config
    Get
      Return DirectCast(Me.InnerList(ix), Config)
    End Get
  End Property

End Class
