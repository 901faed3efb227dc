Imports System
Imports System.Reflection
Imports System.ComponentModel

Namespace Commands

	''' <summary>
	''' <para>Represents an action caused by changing a property of an object.</para>
	''' </summary>
	Public Class ChangeObjectProperty
		Inherits Command

		#Region "Fields"

		''' <summary>
		''' With a descriptor, the value is set through it; without one, through reflection on the
		''' public instance property named in the event.
		''' </summary>
		Private m_ChangeEvent As PropertyChangedEventArgs
		Private m_Descriptor As PropertyDescriptor

		#End Region

		#Region "Properties"

		''' <summary>
		''' <para>Gets the <see cref="PropertyChangedEventArgs"/> that was raised when the change occured.</para>
		''' </summary>
		Public ReadOnly Property ChangeEvent() As PropertyChangedEventArgs
			Get
				Return m_ChangeEvent
			End Get
		End Property

		#End Region

		#Region "Methods"

		''' <summary>
		''' <para>Un-does the change by reinstating the original value.</para>
		''' </summary>
		Public Overrides Sub Undo()
			' Undo writes OldValue and Execute writes NewValue, both into the object held by the
			' event.
			SetObjectValue(m_ChangeEvent.OldValue)
		End Sub

		''' <summary>
		''' <para>Re-does the change.</para>
		''' </summary>
		Public Overrides Sub Execute()
			SetObjectValue(m_ChangeEvent.NewValue)
		End Sub

		Protected Sub SetObjectValue(ByVal value As Object)

			' Nothing is never written, so undoing back to or redoing to a null value leaves the
			' property as it is.
			If (Not m_Descriptor Is Nothing) Then
				If Not value Is Nothing Then
					m_Descriptor.SetValue(m_ChangeEvent.ModifiedObject, value)
				End If
			Else
				' Looked up by name on the runtime type of the modified object. When no public
				' instance property has that name, the call does nothing.
				Dim p As PropertyInfo = m_ChangeEvent.ModifiedObject.GetType().GetProperty(m_ChangeEvent.PropertyName, BindingFlags.Instance Or BindingFlags.Public)
				If Not p Is Nothing AndAlso Not value Is Nothing Then
					p.SetValue(m_ChangeEvent.ModifiedObject, value, Nothing)
				End If
			End If
		End Sub

		''' <summary>
		'''     Creates a new instance of the object.
		''' </summary>
		''' <param name="changeEvent">The <see cref="PropertyChangedEventArgs"/>.</param>
		Protected Sub New(ByVal changeEvent As PropertyChangedEventArgs)
			' Without a descriptor, every undo and redo goes through reflection.
			m_ChangeEvent = changeEvent
		End Sub

		''' <summary>
		''' <para>Creates a new instance of the object.</para>
		''' </summary>
		''' <param name="changeEvent">The <see cref="PropertyChangedEventArgs"/>.</param>
		''' <param name="descriptor">The <see cref="PropertyDescriptor"/> for the property thas has changed.</param>
		Public Sub New(ByVal changeEvent As PropertyChangedEventArgs, ByVal descriptor As PropertyDescriptor)
			m_ChangeEvent = changeEvent
			m_Descriptor = descriptor
		End Sub

		#End Region

	End Class

	''' <summary>
	''' Encapsulates the action that takes place when the properties of a <see cref="Braretix.Gpl.Model.Shapes.Shape"> shape </see> are modified.
	''' </summary>
	Public Class ChangeShapeProperty
		Inherits ChangeObjectProperty

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="changeEvent">The <see cref="PropertyChangedEventArgs"/>.</param>
		Public Sub New(ByVal changeEvent As PropertyChangedEventArgs)
			MyBase.New(changeEvent)
		End Sub

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="changeEvent">The <see cref="PropertyChangedEventArgs"/>.</param>
		''' <param name="descriptor">The <see cref="PropertyDescriptor"/> that is associated with the change.</param>
		Public Sub New(ByVal changeEvent As PropertyChangedEventArgs, ByVal descriptor As PropertyDescriptor)
			MyBase.New(changeEvent, descriptor)
		End Sub

		''' <summary>
		'''     Indicates whether this command can be executed while debugging.
		''' </summary>
		Public Overrides ReadOnly Property CanExecuteWhileDebugging As Boolean
			Get
				' Only a change of the Bounds property may run while debugging; a missing event
				' gives False.
				Return ChangeEvent IsNot Nothing AndAlso ChangeEvent.PropertyName = "Bounds"
			End Get
		End Property

		''' <summary>
		'''     Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			MyBase.Undo()
		End Sub

		''' <summary>
		'''     Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			MyBase.Execute()
		End Sub

	End Class

	''' <summary>
	''' Encapsulates the action that takes place when the properties of a <see cref="IDrawingDocument"> document </see> are modified.
	''' </summary>
	Public Class ChangeDrawingDocumentProperty
		Inherits ChangeObjectProperty

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="changeEvent">The <see cref="PropertyChangedEventArgs"/>.</param>
		Public Sub New(ByVal changeEvent As PropertyChangedEventArgs)
			' No descriptor is taken, so document properties are always set through reflection by
			' name.
			MyBase.New(changeEvent)
		End Sub

		''' <summary>
		''' Undoes this action. 
		''' </summary>
		Public Overrides Sub Undo()
			MyBase.Undo()
		End Sub

		''' <summary>
		''' Redoes this action.
		''' </summary>
		Public Overrides Sub Execute()
			MyBase.Execute()
		End Sub

	End Class

End Namespace
