Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

	''' <summary>
	''' The optional copyright info of a file
	''' </summary>
	''' <description>
	''' Optional Copyright info is a named info tag in Xif hex file
	''' </description>
    Public Enum OptionalCopyrightInfo

		''' <summary>
		''' Optional info
		''' </summary>
		<StringValue(OptionalCopyrightInfo.OptionalInfo, "Copyright Optional Info", 50, "All Rights Reserved.")>
		OptionalInfo = 0

		''' <summary>
		''' Run On: followed by the Created Date
		''' </summary>
		<ConstantStringValue(OptionalCopyrightInfo.RunOn, "Run on", "Run on")>
		RunOn

		''' <summary>
		''' Date Info
		''' </summary>
		<DateTypeWithFormatAttribute(OptionalCopyrightInfo.DateInfo, "Date Info", GetType(System.DateTime), "ddd MMM dd HH:mm:ss yyyy", "{0}")>
		DateInfo

    End Enum

End Namespace
