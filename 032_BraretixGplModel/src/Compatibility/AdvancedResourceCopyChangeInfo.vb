' Holds two resource references, the one before a copy and the one after, set together by the
' constructor and replaceable afterwards through the read-write properties.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility
''' <summary>
''' Records one source-to-target copy. AdvancedResourceCopyRule records a change only when
''' NewResource is not Nothing.
''' </summary>
Public Class AdvancedResourceCopyChangeInfo

	Private m_OldResource As AdvancedConfigurableResource
	Public Property OldResource() As AdvancedConfigurableResource
		Get
			Return m_OldResource
		End Get
		Set(ByVal value As AdvancedConfigurableResource)
			m_OldResource = value
		End Set
	End Property

	Private m_NewResource As AdvancedConfigurableResource
	Public Property NewResource() As AdvancedConfigurableResource
		Get
			Return m_NewResource
		End Get
		Set(ByVal value As AdvancedConfigurableResource)
			m_NewResource = value
		End Set
	End Property

	''' <summary>
	''' Stores both arguments exactly as given, with no checks, so either reference may be Nothing
	''' until a caller tests it.
	''' </summary>
	Public Sub New(ByVal oldResource As AdvancedConfigurableResource, ByVal newResource As AdvancedConfigurableResource)
		m_OldResource = oldResource
		' Writes the backing field directly rather than going through the NewResource setter.
		m_NewResource = newResource
	End Sub

End Class
End Namespace
