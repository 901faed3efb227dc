Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif
	''' <summary>
	''' The dimension of a file
	''' </summary>
    Public Enum FileDimension

		''' <summary>
		''' File Name
		''' </summary>
		<StringValue(FileDimension.Name, "Name", 16)>
		Name

		''' <summary>
		''' File Index
		''' </summary>
		<LinkTypeRange(FileDimension.Index, "Index", GetType(Byte), 0, 2)>
		Index

		''' <summary>
		''' File Type
		''' </summary>
		<LinkTypeRange(FileDimension.Type, "Type", GetType(Byte), 1, 2)>
		Type

		''' <summary>
		''' File Size
		''' </summary>
		<LinkTypeRange(FileDimension.Length, "Length", GetType(UInteger), 0, UInt32.MaxValue)>
		Length

    End Enum

End Namespace
