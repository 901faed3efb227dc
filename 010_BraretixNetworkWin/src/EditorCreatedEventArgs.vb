' Hands handlers the property and the editor built for it once creation is done; both are fixed at
' construction and exposed read-only.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Public Class EditorCreatedEventArgs
	Inherits EventArgs

	Private m_Property As ObjectProperty
	Public ReadOnly Property [Property]() As ObjectProperty
		Get
			Return Me.m_Property
		End Get
	End Property

	Private m_Editor As PropertyEditor
	Public ReadOnly Property Editor() As PropertyEditor
		Get
			Return Me.m_Editor
		End Get
	End Property

	Public Sub New(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
		MyBase.New()
		Me.m_Property = prop
		Me.m_Editor = editor
	End Sub
End Class
