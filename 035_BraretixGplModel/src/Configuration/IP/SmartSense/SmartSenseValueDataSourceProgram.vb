' Serializable subtype of SmartSenseValueDataSource that adds no state or behaviour of its own.
' Its constructors and property initialization only pass through to the base class, and its XML
' output goes through the writer named in the attribute.
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense

    <Serializable()>
    <ObjectXmlWriter(GetType(Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseValueDataSourceProgramXmlWriter))>
    Public Class SmartSenseValueDataSourceProgram
        Inherits SmartSenseValueDataSource

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Initialization"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

#End Region

    End Class

End Namespace
