Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

	''' <summary>
	''' The tags in the MessageTags.
	''' </summary>
    Public Enum MessageTagDimension

		''' <summary>
		''' Name of the MessageTag
		''' </summary>
		<StringValue(MessageTagDimension.Name, "Name", 16)>
		Name

		''' <summary>
		''' Index is the position of the MessageTag in the dimension section
		''' </summary>
		<LinkTypeRange(MessageTagDimension.Index, "Index", GetType(Integer), 0, 14)>
		Index

		''' <summary>
		''' Average Rate
		''' </summary>
		<LinkTypeRange(MessageTagDimension.AverageRate, "Average Rate", GetType(Byte), 0, 250, 0)>
		AverageRate

		''' <summary>
		''' Max Rate
		''' </summary>
		<LinkTypeRange(MessageTagDimension.MaxRate, "Max Rate", GetType(Byte), 0, 250, 0)>
		MaxRate

		''' <summary>
		''' Array Size
		''' </summary>
		''' <remarks>
		''' Constant Value = 0
		''' </remarks>
		<ConstantValue(MessageTagDimension.ArraySize, 0, "Array Size")>
		ArraySize

    End Enum

End Namespace
