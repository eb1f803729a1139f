''' <summary>
''' Picks the five drawing colors for a cage from four state flags and copies them from the shared
''' GridColors palette into public fields. Empty wins over every other flag and paints all five
''' fields one flat color. Otherwise Done wins over Highlighted and Filtered. Highlighting changes
''' Back and Dash, while Filtered swaps in the Filt colors, whose Lite and Dark stay the same in
''' both highlight states.
''' </summary>
Public Class CageColors
  Public Sub New(ByVal Empty As Boolean, ByVal Done As Boolean, ByVal Highlighted As Boolean, ByVal Filtered As Boolean)
    If Empty Then
      If Done Then
        Back = GridColors.DoneEmpty
        Lite = GridColors.DoneEmpty
        Dark = GridColors.DoneEmpty
        HalfDark = GridColors.DoneEmpty
        Dash = GridColors.DoneEmpty
      Else
        Back = GridColors.EmptyBack
        Lite = GridColors.EmptyBack
        Dark = GridColors.EmptyBack
        HalfDark = GridColors.EmptyBack
        Dash = GridColors.EmptyBack
      End If
    Else
      If Done Then
        Back = GridColors.DoneBack
        Lite = GridColors.DoneLite
        HalfDark = GridColors.DoneDark
        Dark = GridColors.DoneDark
        Dash = GridColors.DashDone
      ElseIf Highlighted Then
        If Filtered Then
          Back = GridColors.FiltBackHi
          Lite = GridColors.FiltLite
          Dark = GridColors.FiltDark
          HalfDark = GridColors.FiltDark
        Else
          Back = GridColors.CageBackHi
          Lite = GridColors.CageLite
          Dark = GridColors.CageDarkHi
          HalfDark = GridColors.CageDarkHi
        End If

        Dash = GridColors.DashHi
      Else
        If Filtered Then
          Back = GridColors.FiltBackLo
          Lite = GridColors.FiltLite
          Dark = GridColors.FiltDark
          HalfDark = GridColors.FiltDark
        Else
          Back = GridColors.CageBackLo
          Lite = GridColors.CageLite
          Dark = GridColors.CageDarkLo
          ' Only in this plain unhighlighted case does HalfDark differ from Dark; it takes the
          ' highlighted dark shade.
          HalfDark = GridColors.CageDarkHi
        End If

        Dash = GridColors.DashLo
      End If
    End If
  End Sub
  Public Back As System.Drawing.Color
  Public Lite As System.Drawing.Color
  Public HalfDark As System.Drawing.Color
  Public Dark As System.Drawing.Color
  Public Dash As System.Drawing.Color
End Class
