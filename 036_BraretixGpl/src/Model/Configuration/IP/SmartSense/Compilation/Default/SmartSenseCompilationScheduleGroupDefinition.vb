' Models the compiled container of schedule groups. It carries a schedule mode that defaults to a
' single-setpoint schedule and is hidden from XML output. Like the light group definition, it
' builds its list of supported component types once, from the base list plus the types in the
' executing assembly.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Properties.Component
Imports System.Reflection

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
''' <summary>
''' Group component for the compilation configuration structure
''' </summary>
<XmlElementName("ScheduleGroups"), ObjectXmlWriter(GetType(SmartSenseCompilationScheduleGroupDefinitionXmlWriter))> _
Public Class SmartSenseCompilationScheduleGroupDefinition
	Inherits SmartSenseCompilationGroupDefinition

    ''' <summary>
    ''' Shared across all instances; filled on the first read of SupportedComponentTypes and
    ''' returned as is afterwards.
    ''' </summary>
    Private Shared _SupportedComponentTypes As SmartSenseCompilationGroupComponentTypeCollection

	Public Overrides ReadOnly Property SupportedComponentTypes() As SmartSenseCompilationGroupComponentTypeCollection
		Get
            If _SupportedComponentTypes Is Nothing Then
                _SupportedComponentTypes = MyBase.SupportedComponentTypes
                _SupportedComponentTypes.AddFromAssembly(System.Reflection.Assembly.GetExecutingAssembly())
            End If
            Return _SupportedComponentTypes
		End Get
	End Property

#Region "Properties"

	''' <summary>
	''' Group ScheduleMode
	''' </summary>
	<XmlVisible(False), XmlRepresentation(XmlRepresentation.Node), XmlElementName("Mode"), ValueRepresentation(ValueRepresentation.Number), DefaultValue(SmartSenseScheduleMode.SingleSetpointSchedule)> _
	 Public ReadOnly Property ScheduleMode() As GenericProperty(Of SmartSenseScheduleMode)
		Get
			' XmlVisible(False) keeps the mode out of the XML even though it also carries node and
			' number representation attributes.
			Return CType(Me.Properties("ScheduleMode"), GenericProperty(Of SmartSenseScheduleMode))
		End Get
	End Property

#End Region

	Public Sub New()
		' A definition made without a name gets an empty one.
		MyBase.New(String.Empty)
	End Sub

	Public Sub New(ByVal name As String)
		MyBase.New(name)
	End Sub

	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub


#Region "Component overrides"

	Protected Overrides Sub InitializeProperties()
		MyBase.InitializeProperties()

		'initialization of the custom properties of the Component
		Me.AddProperty(New GenericProperty(Of SmartSenseScheduleMode)(Me, "ScheduleMode"))

		Save()
	End Sub

#End Region

End Class
End Namespace
