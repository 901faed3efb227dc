' Models the fan entry of a simple rolling layout, keeping Visible, Mode and Register as named
' entries in the base property set. InitializeProperties adds each one under a string key, and
' each accessor reads its entry back by that key and casts it. The writer named in the class
' attribute always writes Visible and writes the other properties only while Visible is True. For
' example, with Visible False the XML holds Visible but neither Mode nor Register, and setting it
' True lets both through.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple

    <XmlElementName("Fan")> _
    <ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingFanXmlWriter))> _
    Public Class SmartSenseSimpleLayoutRollingFan
        Inherits SmartSenseLayoutSimpleComponent

        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        <System.ComponentModel.DefaultValueAttribute(False)> _
        Public ReadOnly Property Visible() As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Mode is marked for a string value representation rather than its numeric enum value.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        <System.ComponentModel.DefaultValueAttribute(0)> _
        <ValueRepresentation(ValueRepresentation.String)> _
        Public ReadOnly Property Mode() As GenericProperty(Of SmartSenseFanSpeedMode)
            Get
                Return DirectCast(Me.Properties("Mode"), GenericProperty(Of SmartSenseFanSpeedMode))
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        Public ReadOnly Property Register() As GenericProperty(Of SmartSenseLayoutRegisterReference)
            Get
                Return DirectCast(Me.Properties("Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
            End Get
        End Property

        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The base setup runs first, and Save is called only once all three properties have been
        ''' added.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
            ' Visible and Mode are created without a starting value, while Register gets a fresh
            ' reference object of its own.
            Me.AddProperty(New GenericProperty(Of SmartSenseFanSpeedMode)(Me, "Mode"))
            Me.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "Register", New SmartSenseLayoutRegisterReference()))

            Me.Save()
        End Sub
    End Class
End Namespace
