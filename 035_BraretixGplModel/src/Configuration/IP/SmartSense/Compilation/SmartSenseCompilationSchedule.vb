' Describes one schedule entry of a SmartSense compilation as a property-bag component and
' controls how it is written to XML. Each value is a GenericProperty registered by name in
' InitializeProperties and fetched back by that name through Properties. XML element names such as
' ObjectIdentifier, Type, LowLimit, HighLimit, Increment and Unit come from attributes. The
' matching writer passes every property to the base writer except the four value-range and unit
' properties, which it writes only when the schedule type is Custom.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Layout
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense.Compilation

    <XmlElementName("Schedule")>
    <ObjectXmlWriter(GetType(SmartSenseCompilationScheduleXmlWriter))>
    Public Class SmartSenseCompilationSchedule : Inherits Braretix.Shared.Properties.Component



        ' ======================================================================
        '	Constants
        ' ======================================================================

        ' <none>


        ' ======================================================================
        '	Fields
        ' ======================================================================

        ' <none>


        ' ======================================================================
        '	Properties
        ' ======================================================================

        ''' <summary>
        ''' Index that mark that place of this object in the group
        ''' </summary>
        <XmlVisible(False)>
        <DefaultValue(0)>
        Public ReadOnly Property Index As GenericProperty(Of Integer)
            Get
                Return Properties("Index")
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of this element when its visibility is not set.
        ''' </summary>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' Overridden to attach XmlVisible(False), keeping the name out of the XML while
                ' still returning the base value.
                Return MyBase.Name
            End Get
        End Property

        '   XML: ObjectIdentifier
        <DefaultValue(0)>
        <XmlRepresentation(XmlRepresentation.Value)>
        <XmlElementName("ObjectIdentifier")>
        Public ReadOnly Property ResourceInstance As GenericProperty(Of Integer)
            Get
                ' Looked up by the same name string used in InitializeProperties, so renaming one
                ' requires renaming the other.
                Return Properties("ResourceInstance")
            End Get
        End Property


        ' XML: Type
        <DefaultValue(0)>
        <XmlRepresentation(XmlRepresentation.Value)>
        <XmlElementName("Type")>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public ReadOnly Property ScheduleType As GenericProperty(Of ScheduleValueType)
            Get
                ' Stored as an index into ScheduleValueType. Its value decides whether the four
                ' properties below are written at all.
                Return Properties("ScheduleType")
            End Get
        End Property

        ' XML: LowLimit
        <DefaultValue(0)>
        <XmlRepresentation(XmlRepresentation.Value)>
        <XmlElementName("LowLimit")>
        Public ReadOnly Property ScheduleValueMinValue As GenericProperty(Of Double)
            Get
                Return Properties("ScheduleValueMinValue")
            End Get
        End Property

        ' XML: HighLimit
        <DefaultValue(0)>
        <XmlRepresentation(XmlRepresentation.Value)>
        <XmlElementName("HighLimit")>
        Public ReadOnly Property ScheduleValueMaxValue As GenericProperty(Of Double)
            Get
                Return Properties("ScheduleValueMaxValue")
            End Get
        End Property

        ' XML: Increment
        <DefaultValue(0.5)>
        <XmlRepresentation(XmlRepresentation.Value)>
        <XmlElementName("Increment")>
        Public ReadOnly Property ScheduleValueIncrement As GenericProperty(Of Double)
            Get
                ' Unlike the other numeric properties, the default increment is 0.5 rather than 0.
                Return Properties("ScheduleValueIncrement")
            End Get
        End Property

        ' XML: Units
        '	Default: No Unit
        <DefaultValue(95)>
        <XmlRepresentation(XmlRepresentation.Value)>
        <XmlElementName("Unit")>
        <ValueRepresentation(ValueRepresentation.Index)>
        Public ReadOnly Property ScheduleValueUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ScheduleValueUnit")
            End Get
        End Property

        ' ======================================================================
        '	Methods
        ' ======================================================================

        Public Sub New()
            MyBase.New
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            ' Serialization constructor; info and context go straight to the base.
            MyBase.New(info, context)
            ' <none>
        End Sub

        ''' <summary>
        ''' Creates the properties of this object.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Inserted at position 0 so Index comes first. The remaining properties are appended
            ' in the order listed.
            InsertProperty(0, New GenericProperty(Of Integer)(Me, "Index"))

            AddProperty(New GenericProperty(Of Integer)(Me, "ResourceInstance"))

            AddProperty(New GenericProperty(Of ScheduleValueType)(Me, "ScheduleType"))
            AddProperty(New GenericProperty(Of Double)(Me, "ScheduleValueMinValue"))
            AddProperty(New GenericProperty(Of Double)(Me, "ScheduleValueMaxValue"))
            AddProperty(New GenericProperty(Of Double)(Me, "ScheduleValueIncrement"))
            AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "ScheduleValueUnit"))

            ' Called only after every property above is registered.
            Save()
        End Sub

        ' ======================================================================
        '	Events
        ' ======================================================================

    End Class

    Public Class SmartSenseCompilationScheduleXmlWriter : Inherits ComponentXmlWriter


        ' ======================================================================
        '	Fields
        ' ======================================================================

        ' <none>


        ' --------------------------------------------------------------------------------

        ' ======================================================================
        '	Properties
        ' ======================================================================

        Public Shadows Property ObjectToWrite As SmartSenseCompilationSchedule
            Get
                ' Shadows the base property with a typed view of the same object, so the filter
                ' below can reach the schedule's properties without casts.
                Return MyBase.ObjectToWrite
            End Get
            Set(value As SmartSenseCompilationSchedule)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ' ======================================================================
        '	Methods
        ' ======================================================================

        Public Sub New()
            MyBase.New
            ' <none>
        End Sub

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' Accepts SmartSenseCompilationSchedule and any type derived from it.
            Return GetType(SmartSenseCompilationSchedule).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
            ' Properties are matched by reference against the instances the getters return. With
            ' ScheduleType set to Custom, every property reaches the base writer. With any other
            ' type, LowLimit, HighLimit, Increment and Unit are dropped, while ObjectIdentifier
            ' and Type still go through.
            If Not (ReferenceEquals(prop, ObjectToWrite.ScheduleValueMinValue) OrElse
               ReferenceEquals(prop, ObjectToWrite.ScheduleValueMaxValue) OrElse
               ReferenceEquals(prop, ObjectToWrite.ScheduleValueIncrement) OrElse
               ReferenceEquals(prop, ObjectToWrite.ScheduleValueUnit)) OrElse
               ObjectToWrite.ScheduleType.Value = ScheduleValueType.Custom Then
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub

        ' ======================================================================
        '	Events
        ' ======================================================================

    End Class

End Namespace
