' Registers an NLog layout renderer, named DcException, that writes the logged exception and its
' inner exceptions, each with its type name and stack trace. Append writes nothing when the event
' has no exception. GetExceptionStackTrace walks the InnerException chain up to the base class's
' MaxInnerExceptionLevel.
Imports System.Text
Imports NLog
Imports NLog.LayoutRenderers

Namespace Logging

	''' <summary>
	''' Renders the exception chain with types and stack traces
	''' </summary>
	<LayoutRenderer("DcException")>
	Public Class ExceptionLayoutRender
		Inherits ExceptionLayoutRenderer

		Protected Overrides Sub Append(ByVal builder As StringBuilder, ByVal logEvent As LogEventInfo)
			Dim result As String = String.Empty

			If logEvent.Exception Is Nothing Then
				Return
			End If

			result &= GetExceptionStackTrace(logEvent.Exception)
			builder.Append(result)
		End Sub

		Private Function GetExceptionStackTrace(ByVal fromException As Exception) As String
			Dim current As Exception
			Dim level As Integer
			Dim text As String = String.Empty

			current = fromException
			' The outer exception counts as level 0, so a limit of 1 writes only the outer
			' exception and a limit of 0 writes nothing.
			Do While current IsNot Nothing AndAlso level < MyBase.MaxInnerExceptionLevel
				text &= Environment.NewLine
				' Only the headers of inner exceptions include their message.
				If level = 0 Then
					text &= "--- EXCEPTION --- "
				Else
					text = text & "--- INNER : " & current.Message
				End If
				text &= Environment.NewLine
				text &= current.GetType().FullName
				text &= Environment.NewLine
				text &= current.StackTrace

				current = current.InnerException
				level += 1
			Loop

			Return text
		End Function

	End Class

End Namespace
