' Reads the graphical configuration of a SmartSense object resource by running two request
' configurations in turn: the SmartSense input request, then the BACnet request. Each pass
' registers a dedicated reader for the resource's runtime type, so the same object is read by a
' different reader for each request's JSON.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
	Public Class IP2SmartSenseObjectResourceGfxJsonReader
		Inherits IP2GfxConfigurableResourceJsonReader

#Region "Public Properties"

		Public Overloads Property ObjectToRead As IP2SmartSenseObjectResource
			Get
				Return DirectCast(MyBase.ObjectToRead, IP2SmartSenseObjectResource)
			End Get
			Set(value As IP2SmartSenseObjectResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

#End Region

#Region "Public Methods"

		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
		End Function

		Protected Overloads Overrides Sub ReadConfigration(node As JToken)
			ReadSmartSenseObjectConfiguration(node)
			ReadBacnetConfiguration(node)
		End Sub

#End Region

#Region "Private Methods"

		Private Sub ReadSmartSenseObjectConfiguration(node As JToken)
			ReadRequestConfiguration(node, "ReadSmartSenseInput",
				Sub(readerResolver As ObjectReaderResolver)
					readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2SmartSenseObjectResourceSmartSenseInputJsonReader))
				End Sub, True, New JsonAttributeResolver())
		End Sub

		Private Sub ReadBacnetConfiguration(node As JToken)
			' Unlike the SmartSense input request, no attribute resolver is passed for this
			' request.
			ReadRequestConfiguration(node, "ReadBacnet",
				Sub(readerResolver As ObjectReaderResolver)
					readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2SmartSenseObjectResourceBacnetJsonReader))
				End Sub, True)
		End Sub

#End Region

	End Class
End Namespace
