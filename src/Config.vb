''' <summary>
''' Pairs one combination with an Enabled flag that starts true.
''' </summary>
Public Class Config
  Public Combi As Combi
  Public Enabled As Boolean

#Region " Constructors "

  Public Sub New(ByVal cb As Combi)
    Me.Combi = cb
    Enabled = True
  End Sub

#End Region

End Class
