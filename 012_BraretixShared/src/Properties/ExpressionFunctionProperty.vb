' Holds an expression as a property value and parses or runs it through an attached handler,
' keeping the last parse or run failure for error queries. Setting the expression or the handler
' reparses when a handler is present. Each change raises an event and is passed on to an owner
' that implements IExpressionPropertyContainer. ExecuteExpression guards re-entry with a
' per-instance recursion monitor, and Serialize and Deserialize store only the expression text.
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Properties
	<ObjectXmlReader(GetType(ExpressionFunctionPropertyXmlReader))>
	<ObjectXmlWriter(GetType(ExpressionFunctionPropertyXmlWriter))>
	Public Class ExpressionFunctionProperty

		Inherits GenericProperty(Of Expressions.IExpression)
		Implements IExpressionFunctionProperty

#Region "Constants"

		''' <summary>
		''' Bounds how deep ExecuteExpression may re-enter on the same instance; the setter clamps
		''' any value into 0..100, so 250 becomes 100 and -3 becomes 0.
		''' </summary>
		Private Const DefaultExecutionRecursionThreshold	As Integer = 0
		Private Const MinExecutionRecursionThreshold		As Integer = 0
		Private Const MaxExecutionRecursionThreshold		As Integer = 100

#End Region

#Region "Fields"

		Private m_ExpressionHandler					As IExpressionPropertyHandler
		''' <summary>
		''' Shared by every ExecuteExpression call on this instance, so nested executions of the
		''' same property see each other's depth.
		''' </summary>
		Private m_ExecutionRecursionMonitor			As New RecursionMonitor()
		Private m_ExecutionRecursionThreshold		As Integer = DefaultExecutionRecursionThreshold
		''' <summary>
		''' Last failure from parsing or execution; Nothing means the last attempt succeeded or none
		''' has run. TryParseExpression clears it first, and ExecuteExpression clears it just before
		''' resolving.
		''' </summary>
		Private m_ExpressionException				As Exception

#End Region

#Region "Base Implementations"
		''' <summary>
		''' Overridden only so the base name can also implement IExpressionFunctionProperty.Name.
		''' </summary>
		Public Overrides ReadOnly Property Name() As String Implements IExpressionFunctionProperty.Name
			Get
				Return MyBase.Name
			End Get
		End Property
#End Region

#Region "IExpressionProperty Support"

		Private ReadOnly Property ExpressionException() As Exception Implements IExpressionProperty.ExpressionException
			Get
				Return m_ExpressionException
			End Get
		End Property

		Private ReadOnly Property IsExpressionInError() As Boolean Implements IExpressionProperty.IsExpressionInError
			Get
				Return ExpressionException IsNot Nothing
			End Get
		End Property

		Public Property Expression() As Expressions.IExpression Implements IExpressionProperty.Expression
			Get
				Return Value
			End Get
			Set(value As Expressions.IExpression)
				' Reference comparison: assigning the same instance does nothing, while an equal
				' but distinct expression still reparses and notifies.
				If value IsNot Me.Value Then
					Dim old As Expressions.IExpression = Me.Value
					Me.Value = value
					' Without a handler the new value is stored unparsed, and any previously
					' recorded error stays until a later parse.
					If ExpressionHandler IsNot Nothing Then
						TryParseExpression()
					End If
					OnExpressionChanged(old, Me.Value)
				End If
			End Set
		End Property

		Public Event ExpressionChanged As IExpressionProperty.ExpressionChangedEventHandler Implements IExpressionProperty.ExpressionChanged

		Public Property ExpressionHandler() As IExpressionPropertyHandler Implements IExpressionProperty.ExpressionHandler
			Get
				Return m_ExpressionHandler
			End Get
			Set(value As IExpressionPropertyHandler)
				If value IsNot m_ExpressionHandler Then
					Dim old As IExpressionPropertyHandler = m_ExpressionHandler
					m_ExpressionHandler = value
					' Listeners are notified before the reparse, so during the event the error
					' state still reflects the old handler.
					OnExpressionHandlerChanged(old, m_ExpressionHandler)
					If m_ExpressionHandler IsNot Nothing Then
						TryParseExpression()
					End If
				End If
			End Set
		End Property

		Public Event ExpressionHandlerChanged As IExpressionProperty.ExpressionHandlerChangedEventHandler Implements IExpressionProperty.ExpressionHandlerChanged

#End Region

		Public Property ExecutionRecursionThreshold() As Integer
			Get
				Return m_ExecutionRecursionThreshold
			End Get
			Set(value As Integer)
				m_ExecutionRecursionThreshold = Math.Max(Math.Min(value, MaxExecutionRecursionThreshold), MinExecutionRecursionThreshold)
			End Set
		End Property

		Public Sub New(owner As Object, name As String)
			MyBase.New(owner, name)
		End Sub

		Public Sub New(owner As Object, name As String, [expression] As Expressions.IExpression)
			MyBase.New(owner, name, [expression])
		End Sub

		Public Overrides Sub Serialize(info As System.Runtime.Serialization.SerializationInfo)
			MyBase.Serialize(info)

			' Nothing is written for a missing expression or one with empty text, so Deserialize
			' then finds no element and leaves the current value.
			If Expression IsNot Nothing AndAlso Not String.IsNullOrEmpty(Expression.Text) Then
				Dim name As String = Me.Name
				If Me.HasAttribute(Of Braretix.Shared.Serialization.XmlElementNameAttribute)() Then
					name = Me.GetAttribute(Of Braretix.Shared.Serialization.XmlElementNameAttribute)().Name
				End If
				info.AddValue(name, Expression.Text)
			End If
		End Sub

		Public Overrides Sub Deserialize(info As System.Runtime.Serialization.SerializationInfo)
			MyBase.Deserialize(info)

			' The key must be derived exactly as in Serialize for the text to be found again.
			Dim name As String = Me.Name
			If Me.HasAttribute(Of Braretix.Shared.Serialization.XmlElementNameAttribute)() Then
				name = Me.GetAttribute(Of Braretix.Shared.Serialization.XmlElementNameAttribute)().Name
			End If

			Dim expressionAsText As String = String.Empty
			If Serialization.SerializationTools.TryGetElementInSerializationInfo(info, name, expressionAsText, String.Empty) AndAlso Not String.IsNullOrEmpty(expressionAsText) Then
				' The expression is rebuilt from its text only; no parse happens here, so errors
				' surface on the next TryParseExpression, handler assignment or execution.
				Me.FastSetValue(New Expressions.Expression(expressionAsText))
				Me.Save()
			End If
		End Sub

		Protected Overridable Sub OnExpressionChanged(oldExpression As Expressions.IExpression, newExpression As Expressions.IExpression)
			Dim e As PropertyExpressionChangedEventArgs = New PropertyExpressionChangedEventArgs(Me, oldExpression, newExpression)

			RaiseEvent ExpressionChanged(Me, e)

			If TypeOf Owner Is IExpressionPropertyContainer Then
				DirectCast(Owner, IExpressionPropertyContainer).NotifyPropertyExpressionChanged(e)
			End If
		End Sub

		Protected Overridable Sub OnExpressionHandlerChanged(oldHandler As IExpressionPropertyHandler, newHandler As IExpressionPropertyHandler)
			Dim e As PropertyExpressionHandlerChangedEventArgs = New PropertyExpressionHandlerChangedEventArgs(Me, oldHandler, newHandler)

			RaiseEvent ExpressionHandlerChanged(Me, e)

			If TypeOf Owner Is IExpressionPropertyContainer Then
				DirectCast(Owner, IExpressionPropertyContainer).NotifyPropertyExpressionHandlerChanged(e)
			End If
		End Sub

		Protected Overrides Sub SetValue(value As Object)
			If value IsNot Me.Value Then
				Dim old As Expressions.IExpression = Me.Value
				MyBase.SetValue(value)
				OnExpressionChanged(old, DirectCast(value, Expressions.IExpression))
			End If
		End Sub

		Public Function ExecuteExpression() As Object Implements IExpressionFunctionProperty.ExecuteExpression
			Using scope As New RecursionScope(m_ExecutionRecursionMonitor)
				Try
					' Each of these InvalidOperationExceptions lands in the general catch below
					' and reaches the caller wrapped in an ExpressionResolveException.
					If Expression Is Nothing Then
						Throw New InvalidOperationException("Missing expression object.")
					End If

					If ExpressionHandler Is Nothing Then
						Throw New InvalidOperationException("Missing expression handler object.")
					End If

					' With the default threshold of 0, any depth above zero read from the monitor
					' is treated as circular.
					If scope.Monitor.RecursionDepth > ExecutionRecursionThreshold Then
						Throw New InvalidOperationException("Circular execution detected.")
					End If

					m_ExpressionException = Nothing
					Return ExpressionHandler.Resolve(Me)
				Catch ex As Expressions.ExpressionParseException
					m_ExpressionException = ex
					Throw
				Catch ex As Expressions.ExpressionResolveException
					m_ExpressionException = ex
					Throw
				Catch ex As Exception
					' Any other failure is wrapped with the current expression, so every failure
					' raised inside the try reaches the caller as a parse or resolve exception.
					m_ExpressionException = New Expressions.ExpressionResolveException(Expression, ex.Message, ex)
					Throw m_ExpressionException
				End Try
			End Using
		End Function

		Public Function TryParseExpression() As Boolean Implements IExpressionFunctionProperty.TryParseExpression
			m_ExpressionException = Nothing

			' An absent expression counts as parsed successfully and leaves the error cleared.
			If Expression Is Nothing Then
				Return True
			End If

			Try

				' Thrown only to be caught below, so a missing handler becomes a recorded
				' ExpressionResolveException and a False result rather than an exception.
				If ExpressionHandler Is Nothing Then
					Throw New InvalidOperationException("Missing expression handler object.")
				End If

				ExpressionHandler.Parse(Me)

				Return True
			Catch ex As Expressions.ExpressionParseException
				m_ExpressionException = ex
			Catch ex As Expressions.ExpressionResolveException
				m_ExpressionException = ex
			Catch ex As Exception
				m_ExpressionException = New Expressions.ExpressionResolveException(Expression, ex.Message, ex)
			End Try

			Return False
		End Function

	End Class
End Namespace
