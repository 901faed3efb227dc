Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

	''' <summary>
	''' The lines in the file MessageTags.
	''' </summary>
	Public Enum MessageTagLines

		''' <summary>
		''' Dimension of the Message Tag:
		''' name | index | average_rate | max_rate | [array_type =] array_size[,]
		''' </summary>
		<LinkType(MessageTagLines.Dimension, "Dimension", GetType(MessageTagDimension))>
		Dimension

		''' <summary>
		''' Configuration of the MessageTag: sequence of [!] offline_only | configuration | bindable | service_type | use_authentication | use_priority | polled | synchronized ;
		''' </summary>
		<LinkType(MessageTagLines.Configuration, "Configuration", GetType(MessageTagConfiguration))>
		Configuration

    End Enum

End Namespace
