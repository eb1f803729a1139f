' Typed list of BorderSet objects; Item casts each stored entry back to BorderSet.
Option Explicit
Option Strict

Public Class BorderSetCollection
   Inherits System.Collections.CollectionBase

   Public Sub New()
      MyBase.New()
   End Sub

   Public ReadOnly Property Item(ByVal index As Integer) As BorderSet
      Get
         Return CType(List(index), BorderSet)
      End Get
   End Property

   Public Sub Add(ByVal ds As BorderSet)
      List.Add(ds)
   End Sub

End Class
