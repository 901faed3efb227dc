' Declares the components that can sit in the rolling area of the simple layout: weather, space
' temperature, setpoint and sunblinds. Each registers its named properties in InitializeProperties
' and then calls Save. Its typed getters fetch the same entries back from Properties by the same
' string key and cast them. The weather, temperature and sunblinds writers filter output by
' visibility, so a hidden component writes only its Visible flag. The rolling container writer
' adds nothing to its base.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense.Edit.Layout.Components
Imports Braretix.Gpl.SmartSense.Layout.Model.Components
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple

''' <summary>
''' Carries only the Visible flag beyond what the simple component base provides.
''' </summary>
<XmlElementName("Weather")>
<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingWeatherXmlWriter))>
Public Class SmartSenseSimpleLayoutRollingWeather
    Inherits SmartSenseLayoutSimpleComponent


    Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(False)>
    Public ReadOnly Property Visible As GenericProperty(Of Boolean)
        Get
            ' The key must match the name passed to AddProperty in InitializeProperties. The cast
            ' assumes that entry was created as GenericProperty(Of Boolean).
            Return CType(Me.Properties("Visible"), GenericProperty(Of Boolean))
        End Get
    End Property

    ''' <summary>
    ''' Calls the base first and then adds Visible, so Save runs only once every property of this
    ''' type exists.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
        Me.Save()
    End Sub

End Class

Public Class SmartSenseSimpleLayoutRollingWeatherXmlWriter
    Inherits SmartSenseLayoutSimpleComponentXmlWriter

    ''' <summary>
    ''' Shadows the base property with a typed view. If the base object were of another type, the
    ''' CType in the getter would throw InvalidCastException, so CanWrite is what keeps other types
    ''' away from this writer.
    ''' </summary>
    Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutRollingWeather
        Get
            Return CType(MyBase.ObjectToWrite, SmartSenseSimpleLayoutRollingWeather)
        End Get
        Set(value As SmartSenseSimpleLayoutRollingWeather)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        ' IsAssignableFrom accepts this component type and any type derived from it.
        Return GetType(SmartSenseSimpleLayoutRollingWeather).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
        ' The Is test compares against the instance stored in Properties. When prop is Visible,
        ' OrElse skips reading Value and the flag is always written. For any other prop,
        ' Visible.Value decides: False drops it, True passes it to the base.
        If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then MyBase.WritePropertyToXmlNode(prop, node)
    End Sub

End Class

''' <summary>
''' The temperature element adds a register reference and a Single precision to the Visible flag.
''' </summary>
<XmlElementName("SpaceTemp")>
<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingTemperatureXmlWriter))>
Public Class SmartSenseSimpleLayoutRollingTemperature
    Inherits SmartSenseLayoutSimpleComponent


    Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(False)>
    Public ReadOnly Property Visible As GenericProperty(Of Boolean)
        Get
            ' Uses the same key convention as the weather component, so the string must match its
            ' AddProperty call below.
            Return CType(Me.Properties("Visible"), GenericProperty(Of Boolean))
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.FullXml)>
    Public ReadOnly Property Register As GenericProperty(Of SmartSenseLayoutRegisterReference)
        Get
            Return CType(Me.Properties("Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(1.0)>
    Public ReadOnly Property Precision As GenericProperty(Of Single)
        Get
            Return CType(Me.Properties("Precision"), GenericProperty(Of Single))
        End Get
    End Property

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))

        ' The third argument gives Register a new SmartSenseLayoutRegisterReference. Each call of
        ' InitializeProperties creates a fresh one, so no two components share the same reference
        ' object.
        Me.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me,
                                                                                 "Register",
                                                                                 New SmartSenseLayoutRegisterReference()))
        ' Precision, like Visible, is added without an initial value argument.
        Me.AddProperty(New GenericProperty(Of Single)(Me, "Precision"))

        Me.Save()
    End Sub

End Class

Public Class SmartSenseSimpleLayoutRollingTemperatureXmlWriter
    Inherits SmartSenseLayoutSimpleComponentXmlWriter

    Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutRollingTemperature
        Get
            Return CType(MyBase.ObjectToWrite, SmartSenseSimpleLayoutRollingTemperature)
        End Get
        Set(value As SmartSenseSimpleLayoutRollingTemperature)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(SmartSenseSimpleLayoutRollingTemperature).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
        ' Applies the same visibility filter. With Visible False, Register and Precision are not
        ' written and only the flag remains. With Visible True, all three reach the base writer.
        If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then MyBase.WritePropertyToXmlNode(prop, node)
    End Sub

End Class

''' <summary>
''' Extends the temperature set with a limit mode and a ShowAuto flag.
''' </summary>
<XmlElementName("Setpoint")>
<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingSetpointXmlWriter))>
Public Class SmartSenseSimpleLayoutRollingSetpoint
    Inherits SmartSenseLayoutSimpleComponent

    Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(False)>
    Public ReadOnly Property Visible As GenericProperty(Of Boolean)
        Get
            Return CType(Me.Properties("Visible"), GenericProperty(Of Boolean))
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.FullXml)>
    Public ReadOnly Property Register As GenericProperty(Of SmartSenseLayoutRegisterReference)
        Get
            Return CType(Me.Properties("Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(0)>
    <ValueRepresentation(ValueRepresentation.String)>
    Public ReadOnly Property Mode As GenericProperty(Of SmartSenseLimitMode)
        Get
            Return CType(Me.Properties("Mode"), GenericProperty(Of SmartSenseLimitMode))
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(1.0)>
    Public ReadOnly Property Precision As GenericProperty(Of Single)
        Get
            Return CType(Me.Properties("Precision"), GenericProperty(Of Single))
        End Get
    End Property

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(False)>
    Public ReadOnly Property ShowAuto As GenericProperty(Of Boolean)
        Get
            Return CType(Me.Properties("ShowAuto"), GenericProperty(Of Boolean))
        End Get
    End Property

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))

        ' Gets its own new reference object per instance, just as in the temperature component.
        Me.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me,
                                                                                 "Register",
                                                                                 New SmartSenseLayoutRegisterReference()))
        ' The order of these AddProperty calls sets the order of entries in Properties. The
        ' getters look entries up by key, so that order does not affect them.
        Me.AddProperty(New GenericProperty(Of SmartSenseLimitMode)(Me, "Mode"))
        Me.AddProperty(New GenericProperty(Of Single)(Me, "Precision"))
        Me.AddProperty(New GenericProperty(Of Boolean)(Me, "ShowAuto"))

        Me.Save()
    End Sub

End Class

''' <summary>
''' Like weather, it carries only the Visible flag.
''' </summary>
<XmlElementName("Sunblinds")>
<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingSunblindsXmlWriter))>
Public Class SmartSenseSimpleLayoutRollingSunblinds
    Inherits SmartSenseLayoutSimpleComponent

    Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <XmlRepresentation(XmlRepresentation.FullXml)>
    <DefaultValue(False)>
    Public ReadOnly Property Visible As GenericProperty(Of Boolean)
        Get
            Return CType(Me.Properties("Visible"), GenericProperty(Of Boolean))
        End Get
    End Property

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))

        Me.Save()
    End Sub

End Class

Public Class SmartSenseSimpleLayoutRollingSunblindsXmlWriter
    Inherits SmartSenseLayoutSimpleComponentXmlWriter

    Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutRollingSunblinds
        Get
            Return CType(MyBase.ObjectToWrite, SmartSenseSimpleLayoutRollingSunblinds)
        End Get
        Set(value As SmartSenseSimpleLayoutRollingSunblinds)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(SmartSenseSimpleLayoutRollingSunblinds).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
        ' A hidden sunblinds component writes only its Visible flag; a visible one passes every
        ' property to the base writer.
        If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then MyBase.WritePropertyToXmlNode(prop, node)
    End Sub

End Class

''' <summary>
''' Inherits everything from the simple container writer and applies no visibility filtering of its
''' own.
''' </summary>
Public Class SmartSenseSimpleLayoutRollingXmlWriter
    Inherits SmartSenseLayoutSimpleContainerXmlWriter

End Class

End Namespace
