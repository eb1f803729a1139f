''' <summary>
''' Holds the shared palette for the grid drawing as static Color fields. Each field is built with
''' FromArgb from three components, so it is fully opaque, except the Dash colors, which are
''' predefined named colors. The fields are writable, so a change here is seen by every CageColors
''' built afterwards. A CageColors built earlier keeps its old colors, because Color is a value type
''' copied on assignment.
''' </summary>
Public Class GridColors
  Public Shared CageLite As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255)
  Public Shared CageBackHi As System.Drawing.Color = System.Drawing.Color.FromArgb(244, 244, 255)
  Public Shared CageBackLo As System.Drawing.Color = System.Drawing.Color.FromArgb(241, 242, 245)
  Public Shared CageDarkHi As System.Drawing.Color = System.Drawing.Color.FromArgb(231, 232, 235)
  Public Shared CageDarkLo As System.Drawing.Color = System.Drawing.Color.FromArgb(221, 222, 225)
  Public Shared EmptyBack As System.Drawing.Color = System.Drawing.Color.FromArgb(211, 212, 215)
  Public Shared CellBorder As System.Drawing.Color = System.Drawing.Color.FromArgb(233, 234, 237)
  ''' <summary>
  ''' CageColors uses the Filt group for filtered cages: FiltLite and FiltDark in both highlight
  ''' states, with FiltBackLo or FiltBackHi as the background.
  ''' </summary>
  Public Shared FiltLite As System.Drawing.Color = System.Drawing.Color.FromArgb(206, 251, 200)
  Public Shared FiltBackLo As System.Drawing.Color = System.Drawing.Color.FromArgb(186, 241, 180)
  Public Shared FiltBackHi As System.Drawing.Color = System.Drawing.Color.FromArgb(181, 236, 194)
  Public Shared FiltDark As System.Drawing.Color = System.Drawing.Color.FromArgb(166, 221, 160)
  Public Shared SeleBack As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 180)
  Public Shared SeleEdge As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 40, 40)
  ''' <summary>
  ''' CageColors uses the Done group once a cage is done, and DoneEmpty fills every field of an
  ''' empty done cage.
  ''' </summary>
  Public Shared DoneBack As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 240)
  Public Shared DoneLite As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255)
  Public Shared DoneDark As System.Drawing.Color = System.Drawing.Color.FromArgb(240, 240, 190)
  Public Shared DoneEmpty As System.Drawing.Color = System.Drawing.Color.FromArgb(220, 220, 200)
  Public Shared EdgeErase As System.Drawing.Color = System.Drawing.Color.FromArgb(228, 227, 230)
  Public Shared EdgeBack As System.Drawing.Color = System.Drawing.Color.FromArgb(210, 210, 213)
  Public Shared EdgeDark As System.Drawing.Color = System.Drawing.Color.FromArgb(196, 196, 199)
  Public Shared NonetBorderLo As System.Drawing.Color = System.Drawing.Color.FromArgb(0, 0, 128)
  Public Shared NonetBorderHi As System.Drawing.Color = System.Drawing.Color.FromArgb(170, 170, 210)
  Public Shared Diagonal As System.Drawing.Color = System.Drawing.Color.FromArgb(191, 192, 195)
  Public Shared DashLo As System.Drawing.Color = System.Drawing.Color.DimGray
  Public Shared DashHi As System.Drawing.Color = System.Drawing.Color.Blue
  Public Shared DashDone As System.Drawing.Color = System.Drawing.Color.DarkKhaki
End Class
