' Defines the BLE profile section that is written as the XML element LiveDataSection and holds one
' service. InitializeProperties adds a DefaultSmartSenseBLELiveDataService named 'LiveData' with
' id 2, and the LiveDataService property finds it again by that name. The section's XML output
' goes through DefaultSmartSenseBLELiveDataSectionXmlWriter.
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.BLE

Namespace Model.Configuration.IP.SmartSense.Default
    <XmlElementName("LiveDataSection")>
    <ObjectXmlWriter(GetType(DefaultSmartSenseBLELiveDataSectionXmlWriter))>
    Public Class DefaultSmartSenseBLELiveDataSection
        Inherits BLEProfileSection

#Region " Public Properties "

        Public ReadOnly Property LiveDataService() As DefaultSmartSenseBLELiveDataService
            Get
                ' The key must match the 'LiveData' name used in InitializeProperties.
                Return Services.Value("LiveData")
            End Get
        End Property

#End Region ' Public Properties

#Region " Construction "

        Public Sub New()
            ' When no name is supplied, String.Empty becomes the section name.
            MyBase.New(String.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Services.Value.Add(New DefaultSmartSenseBLELiveDataService("LiveData", 2))
            Save()
        End Sub

#End Region ' Construction 

    End Class
End Namespace
