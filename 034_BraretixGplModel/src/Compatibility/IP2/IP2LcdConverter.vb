' Specialises the IP LCD converter for IP2 by changing how an about-page display style is
' translated.
Option Explicit On
Option Strict On

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Compatibility.IP

Namespace Compatibility.IP2

  Public Class IP2LcdConverter
    Inherits IPLcdConverter

#Region "Methods"

    Protected Overloads Overrides Function GetAboutScreenStyleFromAboutPageDisplayStyle(ByVal aboutPageDisplayStyle As LcdScreenAboutPageDisplayStyle) As LcdScreenAboutPageDisplayStyle

      ' Values is the only style remapped, to Description; every other style, Description
      ' included, passes through unchanged.
      If aboutPageDisplayStyle = LcdScreenAboutPageDisplayStyle.Values Then
        Return LcdScreenAboutPageDisplayStyle.Description
      Else
        Return aboutPageDisplayStyle
      End If

    End Function

#End Region

  End Class

End Namespace
