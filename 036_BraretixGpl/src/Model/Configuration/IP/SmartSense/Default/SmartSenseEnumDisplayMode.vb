' Defines two integer-backed enumerations, one for a display mode of image, text or both, and one
' for where text sits relative to an image.
Imports System.ComponentModel

Namespace Model.Configuration.IP.SmartSense.Default

	Public Enum SmartSenseEnumDisplayMode As Integer

		<Description("Image Only")>
		ImageOnly = 0

		<Description("Text Only")>
		TextOnly = 1

		<Description("Text And Image")>
		TextAndImage = 2
	End Enum

	Public Enum SmartSenseImageTextPosition As Integer

		<Description("Bellow Image")>
		BellowImage = 0

		<Description("Above Image")>
		AboveImage = 1

		<Description("Left of Image")>
		Left = 2
	End Enum
End Namespace
