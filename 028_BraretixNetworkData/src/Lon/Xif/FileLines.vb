Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

	''' <summary>
	''' The lines in a file.
	''' </summary>
	Public Enum FileLines

		''' <summary>
		''' Dimension line
		''' </summary>
		<LinkType(FileLines.Dimension, "Dimension", GetType(MessageTagDimension))>
		Dimension

		''' <summary>
		''' Configuration line
		''' </summary>
		<LinkType(FileLines.Configuration, "Configuration", GetType(MessageTagConfiguration))>
		Configuration

    End Enum

End Namespace
