' Reads an IP2ControlNumericVariableResource's configuration from JSON on top of
' IP2GfxConfigurableResourceJsonReader. It exposes the object under its concrete type and sends
' the "Read" request configuration to IP2ControlNumericVariableResourceJsonReader through a
' resolver callback.
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
	Public Class IP2ControlNumericVariableResourceGfxJsonReader
		Inherits IP2GfxConfigurableResourceJsonReader

#Region "Constructor(s)"
		Public Sub New()

		End Sub
#End Region

#Region "Property(ies)"
		''' <summary>
		''' Shadows the base property with a typed view; the getter's DirectCast throws
		''' InvalidCastException if the base holds any other type.
		''' </summary>
		Public Shadows Property ObjectToRead As IP2ControlNumericVariableResource
			Get
				Return DirectCast(MyBase.ObjectToRead, IP2ControlNumericVariableResource)
			End Get

			Set(value As IP2ControlNumericVariableResource)
				MyBase.ObjectToRead = value
			End Set
		End Property
#End Region

#Region "Method(s)"
		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(IP2ControlNumericVariableResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub ReadConfigration(node As JToken)
			ReadRequestConfiguration(node, "Read",
									 Sub(readerResolver As ObjectReaderResolver)
										 ' Registers the reader for the exact runtime type of
										 ' ObjectToRead on whichever resolver the base supplies.
										 readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2ControlNumericVariableResourceJsonReader))
									 End Sub,
									 True)
		End Sub
#End Region
	End Class
End Namespace
