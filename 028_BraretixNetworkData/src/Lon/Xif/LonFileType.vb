Option Explicit On
Option Strict On

Namespace Lon.Xif

	''' <summary>
	''' Defines the Type of a file
	''' </summary>
	Public Enum LonFileType
		''' <summary>
		''' Numbering starts at 1, so zero, the value of an unset variable, names no type.
		''' </summary>
		LonValueFileType = 1
		LonTemplateFileType = 2
		LonDatalogFileType = 3
		LonProgramFileType = 4
		LonConfigurationFileType = 5
		LonBackupFileType = 6
		LonFirmwareUpgradeFileType = 7
		LonBitmapFileType = 8
	End Enum

End Namespace
