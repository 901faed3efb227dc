Imports System.ComponentModel
Imports Braretix.Shared.Properties

Public Class EditorCreatingEventArgs
	Inherits CancelEventArgs

	Private m_Property As ObjectProperty
	Public ReadOnly Property [Property]() As ObjectProperty
		Get
			Return m_Property
		End Get
	End Property

	Private m_Editor As PropertyEditor
	Public Property Editor() As PropertyEditor
		Get
			Return m_Editor
		End Get
		Set(ByVal value As PropertyEditor)
			' The previous editor is disposed when a different instance is assigned;
			' listeners must not keep using it.
			If Me.m_Editor IsNot Nothing AndAlso Me.m_Editor IsNot value Then m_Editor.Dispose()
			m_Editor = value
		End Set
	End Property

	Public Sub New(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
		MyBase.New()
		Me.m_Property = prop
		Me.m_Editor = editor
	End Sub
End Class
