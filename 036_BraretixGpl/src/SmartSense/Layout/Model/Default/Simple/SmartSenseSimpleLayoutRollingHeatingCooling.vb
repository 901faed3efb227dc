' Models the heating and cooling entry of a simple rolling layout as a component with two named
' properties, Visible and Register, held in the base property set. InitializeProperties adds them
' under string keys that the accessors use to read them back and cast them. The writer named in
' the class attribute writes Visible every time and writes Register and the other properties only
' while Visible is True.
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple

    <XmlElementName("HeatingCooling")> _
    <ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingHeatingCoolingXmlWriter))> _
    Public Class SmartSenseSimpleLayoutRollingHeatingCooling
        Inherits SmartSenseLayoutSimpleComponent

        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        <System.ComponentModel.DefaultValue(False)> _
        Public ReadOnly Property Visible() As GenericProperty(Of Boolean)
            Get
                ' The key must stay identical to the name used in InitializeProperties.
                Return DirectCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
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

        ''' <summary>
        ''' Rebuilds an instance from serialized data by handing both arguments straight to the base
        ''' constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
            ' Register starts with a new reference object for each instance rather than sharing
            ' one.
            Me.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "Register", New SmartSenseLayoutRegisterReference()))

            Me.Save()
        End Sub

    End Class
End Namespace
