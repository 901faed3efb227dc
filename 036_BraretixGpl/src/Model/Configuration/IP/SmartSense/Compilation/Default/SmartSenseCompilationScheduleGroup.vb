' Models one compiled schedule group: an access-right role name plus a collection of compiled
' schedules, each registered as a named property. The inherited index and name remain available in
' code but are hidden from XML.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Properties.Component

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
<XmlElementName("ScheduleGroup")> _
Public Class SmartSenseCompilationScheduleGroup
	Inherits SmartSenseCompilationGroupComponent

#Region "Properties"

	''' <summary>
	''' Overridden only to attach XmlVisible(False); the base property is returned unchanged.
	''' </summary>
	<XmlVisible(False)> _
	Public Overrides ReadOnly Property Index() As GenericProperty(Of Integer)
		Get
			Return MyBase.Index
		End Get
	End Property

	<XmlVisible(False)> _
	Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
		Get
			Return MyBase.Name
		End Get
	End Property

#End Region


#Region "New properties"

	''' <summary>
	''' Group access right Role
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), XmlElementName("Role"), DefaultValue("")> _
	Public ReadOnly Property AccessRightRoleName() As GenericProperty(Of String)
		Get
			Return CType(Me.Properties("AccessRightRoleName"), GenericProperty(Of String))
		End Get
	End Property

	''' <summary>
	'''Schedules
	''' </summary>
	<XmlElementName("")> _
	Public ReadOnly Property Schedules() As GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseCompilationSchedule))
		Get
			Return CType(Me.Properties("Schedules"), GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseCompilationSchedule)))
		End Get
	End Property

#End Region

	Public Sub New()
		MyBase.New()
	End Sub

	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub


#Region "Overrides Component"

	Protected Overrides Sub InitializeProperties()
		' Base properties come first; the names added here must match the keys the getters use.
		MyBase.InitializeProperties()

		'initialization of the custom properties of the Component
		Me.AddProperty(New GenericProperty(Of String)(Me, "AccessRightRoleName"))
		' Registered with a new empty collection, so a fresh group holds an empty schedule list
		' rather than nothing.
		Me.AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseCompilationSchedule))(Me, "Schedules", New ObjectPropertyContainerCollection(Of SmartSenseCompilationSchedule)))

		Save()
	End Sub

#End Region

End Class
End Namespace
