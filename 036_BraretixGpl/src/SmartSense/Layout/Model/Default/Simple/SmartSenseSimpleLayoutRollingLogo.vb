' Models the logo entry of a simple rolling layout, keeping Visible and Image as named entries in
' the base property set. InitializeProperties adds them under string keys that the accessors use
' to read them back and cast them. The writer named in the class attribute writes Visible every
' time and writes Image only while Visible is True.
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple

    <XmlElementName("Logo")>
    <ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingLogoXmlWriter))> _
    Public Class SmartSenseSimpleLayoutRollingLogo
        Inherits SmartSenseLayoutSimpleComponent

        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        <System.ComponentModel.DefaultValue(False)> _
        Public ReadOnly Property Visible() As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Image is written as an XML attribute holding an image reference.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.XmlAttribute)> _
        Public ReadOnly Property Image() As GenericProperty(Of SmartSenseLayoutImageReference)
            Get
                Return DirectCast(Me.Properties("Image"), GenericProperty(Of SmartSenseLayoutImageReference))
            End Get
        End Property

        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
            ' Image starts with a new image reference object of its own, so instances never share
            ' one.
            Me.AddProperty(New GenericProperty(Of SmartSenseLayoutImageReference)(Me, "Image", New SmartSenseLayoutImageReference()))

            ' Save is called only after both properties have been added.
            Me.Save()
        End Sub
    End Class

End Namespace
