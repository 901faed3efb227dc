' Writes an AdvancedConfigurableResource to JSON by building on ObjectPropertyContainerJsonWriter.
' It adds a typed ObjectToWrite view and restricts CanWrite to AdvancedConfigurableResource and
' its subclasses. Virtual-property writing currently adds nothing beyond the base.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports System.Reflection

Namespace Configuration
	Public Class AdvancedConfigurableResourceJsonWriter
		Inherits ObjectPropertyContainerJsonWriter

#Region "Constructors"

#End Region ' Constructors

#Region "Properties"

		''' <summary>
		''' Information about the <see cref="AdvancedConfigurableResource"/> being written.
		''' </summary>
		Public Overloads Property ObjectToWrite As AdvancedConfigurableResource
			Get
				' DirectCast throws if the base holds an object that is not an
				' AdvancedConfigurableResource.
				Return DirectCast(MyBase.ObjectToWrite, AdvancedConfigurableResource)
			End Get
			Set(value As AdvancedConfigurableResource)
				MyBase.ObjectToWrite = value
			End Set
		End Property

#End Region ' Properties

#Region "Methods"

		Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
			Return GetType(AdvancedConfigurableResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
			' Only the base output is written here; subclasses may override to append their own
			' virtual properties.
			MyBase.WriteVirtualPropertiesToJObject(rootNode)
		End Sub

#End Region ' Methods

	End Class
End Namespace
