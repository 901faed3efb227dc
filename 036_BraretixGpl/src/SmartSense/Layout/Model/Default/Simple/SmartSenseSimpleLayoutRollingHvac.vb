' Models the HVAC entry of a simple rolling layout, holding Visible, Register and HideEco as named
' entries in the base property set. InitializeProperties adds the three under string keys, and
' each accessor looks its entry up by that key and casts it. The writer named in the class
' attribute writes Visible every time and writes Register and HideEco only while Visible is True.
' For example, Visible False with HideEco True still leaves HideEco out of the XML.
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple

    <XmlElementName("HVAC")> _
    <ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingHvacXmlWriter))> _
    Public Class SmartSenseSimpleLayoutRollingHvac
        Inherits SmartSenseLayoutSimpleComponent

        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        <System.ComponentModel.DefaultValue(False)> _
        Public ReadOnly Property Visible() As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
            End Get
        End Property
        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        Public ReadOnly Property Register() As GenericProperty(Of SmartSenseLayoutRegisterReference)
            Get
                Return DirectCast(Me.Properties("Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
            End Get
        End Property
        ''' <summary>
        ''' HideEco is written as an attribute and falls under the same Visible filter as Register.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        <System.ComponentModel.DefaultValue(False)> _
        Public ReadOnly Property HideEco() As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Me.Properties("HideEco"), GenericProperty(Of Boolean))
            End Get
        End Property

        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Runs the base setup first and calls Save only after all three properties exist.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
            Me.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "Register", New SmartSenseLayoutRegisterReference()))
            ' HideEco, like Visible, is created without a starting value.
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "HideEco"))

            Me.Save()
        End Sub

    End Class
End Namespace
