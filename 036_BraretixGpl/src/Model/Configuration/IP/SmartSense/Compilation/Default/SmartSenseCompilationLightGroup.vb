' Defines the compiled light group model and its XML writers. A light group definition holds a
' shared light mode and global command and feedback register indices, and each light group carries
' the same settings for itself. Each class registers its typed properties by name in
' InitializeProperties, and its getters fetch them back by that name. The paired writers are bound
' to each model class through the ObjectXmlWriter attribute. When writing, they omit any register
' property still at -1, the unset default, and pass every other property to the base writer.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Properties.Component

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
''' <summary>
''' Light group component for the compilation configuration structure
''' </summary>
<XmlElementName("LightGroup"), _
	ObjectXmlWriter(GetType(SmartSenseCompilationLightGroupXmlWriter))> _
Public Class SmartSenseCompilationLightGroup
	Inherits SmartSenseCompilationGroupComponent

    ''' <summary>
	''' Light Mode
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), _
		XmlElementName("Mode"), _
		ValueRepresentation(ValueRepresentation.Number), _
		DefaultValue(SmartSenseLightMode.OnOff)> _
	Public ReadOnly Property LightMode() As GenericProperty(Of SmartSenseLightMode)
		Get
			' The key must match the name registered in InitializeProperties below.
			Return CType(Me.Properties("LightMode"), GenericProperty(Of SmartSenseLightMode))
		End Get
	End Property

	''' <summary>
	''' The register used to send an external light command
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), _
	 XmlElementName("LightCommandRegisterIndex"), DefaultValue(-1)> _
	Public ReadOnly Property LightCommandRegister() As GenericProperty(Of Integer)
		Get
			' -1 is the default and marks no command register; the XML writer leaves the property
			' out in that case.
			Return CType(Me.Properties("LightCommandRegister"), GenericProperty(Of Integer))
		End Get
	End Property

	''' <summary>
	''' The register used to receive the light state feedback
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), _
	 XmlElementName("LightFeedbackRegisterIndex"), DefaultValue(-1)> _
	Public ReadOnly Property LightFeedbackRegister() As GenericProperty(Of Integer)
		Get
			Return CType(Me.Properties("LightFeedbackRegister"), GenericProperty(Of Integer))
		End Get
	End Property

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Used by serialization to restore an instance; the data is passed straight to the base.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub

#Region "Component overrides"

	Protected Overrides Sub InitializeProperties()
		' Base properties are registered first, then the light mode and the two register
		' properties under the names the getters look up.
		MyBase.InitializeProperties()

		Me.AddProperty(New GenericProperty(Of SmartSenseLightMode)(Me, "LightMode"))

		Me.AddProperty(New GenericProperty(Of Integer)(Me, "LightCommandRegister"))
		Me.AddProperty(New GenericProperty(Of Integer)(Me, "LightFeedbackRegister"))

		Save()
	End Sub

#End Region

End Class

''' <summary>
''' Light group definition component for the compilation configuration structure
''' </summary>
<XmlElementName("LightGroups"), _
ObjectXmlWriter(GetType(SmartSenseCompilationLightGroupDefinitionXmlWriter))> _
Public Class SmartSenseCompilationLightGroupDefinition
	Inherits SmartSenseCompilationGroupDefinition

	''' <summary>
	''' Shared by every instance of the definition class, so the supported types are gathered once
	''' and then reused.
	''' </summary>
	Private Shared _SupportedComponentTypes As SmartSenseCompilationGroupComponentTypeCollection

	Public Overrides ReadOnly Property SupportedComponentTypes() As SmartSenseCompilationGroupComponentTypeCollection
		Get
			' On first access the base collection is taken and extended with the component types
			' found in the executing assembly; later calls return that same collection.
			If _SupportedComponentTypes Is Nothing Then
				_SupportedComponentTypes = MyBase.SupportedComponentTypes

				_SupportedComponentTypes.AddFromAssembly(System.Reflection.Assembly.GetExecutingAssembly())
			End If
			Return _SupportedComponentTypes
		End Get
	End Property

    ''' <summary>
	''' Group Light Mode
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), _
		XmlElementName("Mode"), _
		ValueRepresentation(ValueRepresentation.Number), _
		DefaultValue(SmartSenseLightMode.OnOff)> _
	Public ReadOnly Property LightMode() As GenericProperty(Of SmartSenseLightMode)
		Get
			Return CType(Me.Properties("LightMode"), GenericProperty(Of SmartSenseLightMode))
		End Get
	End Property

	''' <summary>
	''' The register used to send an external light command
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), _
	 XmlElementName("LightCommandRegisterIndex"), _
	 DefaultValue(-1)> _
	Public ReadOnly Property GlobalLightCommandRegister() As GenericProperty(Of Integer)
		Get
			' Serialized under the same element name as a group's own LightCommandRegisterIndex;
			' the parent element, LightGroups or LightGroup, tells them apart.
			Return CType(Me.Properties("GlobalLightCommandRegister"), GenericProperty(Of Integer))
		End Get
	End Property

	''' <summary>
	''' The register used to receive the light state feedback
	''' </summary>
	<XmlRepresentation(XmlRepresentation.Node), _
	 XmlElementName("LightFeedbackRegisterIndex"), _
	 DefaultValue(-1)> _
	Public ReadOnly Property GlobalLightFeedbackRegister() As GenericProperty(Of Integer)
		Get
			Return CType(Me.Properties("GlobalLightFeedbackRegister"), GenericProperty(Of Integer))
		End Get
	End Property

	Public Sub New()
		' A definition made without a name passes an empty one to the base.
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

		Me.AddProperty(New GenericProperty(Of SmartSenseLightMode)(Me, "LightMode"))

		Me.AddProperty(New GenericProperty(Of Integer)(Me, "GlobalLightCommandRegister"))
		Me.AddProperty(New GenericProperty(Of Integer)(Me, "GlobalLightFeedbackRegister"))

		Save()
	End Sub

#End Region

End Class

''' <summary>
''' Xml writer for <see cref="SmartSenseCompilationLightGroupDefinition"/>
''' </summary>
Public Class SmartSenseCompilationLightGroupDefinitionXmlWriter
	Inherits SmartSenseCompilationGroupDefinitionXmlWriter

	Public Overloads Property ObjectToWrite() As SmartSenseCompilationLightGroupDefinition
		Get
			' Typed view of the object being written; DirectCast throws InvalidCastException if
			' the base holds any other type.
			Return DirectCast(MyBase.ObjectToWrite, SmartSenseCompilationLightGroupDefinition)
		End Get
		Set(ByVal value As SmartSenseCompilationLightGroupDefinition)
			MyBase.ObjectToWrite = value
		End Set
	End Property

	Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
		' IsAssignableFrom also accepts subclasses of the definition.
		Return GetType(SmartSenseCompilationLightGroupDefinition).IsAssignableFrom(objectType)
	End Function

	''' <summary>
	''' Writes the property to the node in serialized form except if the <see cref="SmartSenseCompilationLightGroupDefinition.GlobalLightCommandRegister"/>
	''' property is not set (i.e. it's value is equal to -1)
	''' </summary>
	Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)

		' Select Case True runs the first case whose condition holds, and properties are compared
		' by reference, so only these exact property instances of the object being written are
		' checked.
		Select Case True
			Case prop Is ObjectToWrite.GlobalLightCommandRegister
				' An unset register is left out of the XML entirely by returning before the base
				' write.
				If ObjectToWrite.GlobalLightCommandRegister.Value = -1 Then
					Return
				End If

			Case prop Is ObjectToWrite.GlobalLightFeedbackRegister
				If ObjectToWrite.GlobalLightFeedbackRegister.Value = -1 Then
					Return
				End If
		End Select

		' Reached for every other property and for registers holding any value other than -1,
		' including 0.
		MyBase.WritePropertyToXmlNode(prop, node)
	End Sub

End Class

''' <summary>
''' Default xml writer for <see cref="SmartSenseCompilationLightGroup"/>
''' </summary>
Public Class SmartSenseCompilationLightGroupXmlWriter
    Inherits Global.Braretix.Gpl.SmartSenseCompilationGroupComponentXmlWriter

	Public Overloads Property ObjectToWrite() As SmartSenseCompilationLightGroup
		Get
			Return DirectCast(MyBase.ObjectToWrite, SmartSenseCompilationLightGroup)
		End Get
		Set(ByVal value As SmartSenseCompilationLightGroup)
			MyBase.ObjectToWrite = value
		End Set
	End Property

    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
        Return GetType(SmartSenseCompilationLightGroup).IsAssignableFrom(objectType)
    End Function

	''' <summary>
	''' Writes the property to the node in serialized form except if the <see cref="SmartSenseCompilationLightGroup.LightCommandRegister"/>
	''' property is not set (i.e. it's value is equal to -1)
	''' </summary>
	Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)

		' Same rule as the definition writer, applied to the group's own registers: a register at
		' -1 is not written, and everything else goes to the base writer.
		Select Case True
			Case prop Is ObjectToWrite.LightCommandRegister
				If ObjectToWrite.LightCommandRegister.Value = -1 Then
					Return
				End If

			Case prop Is ObjectToWrite.LightFeedbackRegister
				If ObjectToWrite.LightFeedbackRegister.Value = -1 Then
					Return
				End If
		End Select

		MyBase.WritePropertyToXmlNode(prop, node)
	End Sub

End Class
End Namespace
