' Defines a delay register: it loads its name, section, a display flag and an integer default from
' a "Register" XML element, compiles them into register parameters, and writes them back in the
' same shape. The base Compile sets the register type and then calls InternalCompile here, which
' only fills DefaultValue and Parameters. The XML constructor and WriteXml must use the same
' attribute names and the same 0/1 encoding of the flag so that a saved register reloads
' unchanged.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.Common
    Public Class SmartVueDelayRegister
        Inherits SmartVueRegister

        Private m_DelayDisplay As GenericProperty(Of Boolean) = New GenericProperty(Of Boolean)(Me, "DelayDisplay", False)
        Private m_DefaultValue As GenericProperty(Of Integer) = New GenericProperty(Of Integer)(Me, "DefaultValue", 0)

        Public Property DelayDisplay As GenericProperty(Of Boolean)
            Get
                Return m_DelayDisplay
            End Get
            Set(value As GenericProperty(Of Boolean))
                m_DelayDisplay = value
            End Set
        End Property

        Public Property DefaultValue As GenericProperty(Of Integer)
            Get
                Return m_DefaultValue
            End Get
            Set(value As GenericProperty(Of Integer))
                m_DefaultValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
            Get
                ' A new property object is built on each read, so the type is always Delay and
                ' setting Value on the returned object is not kept.
                Return New GenericProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.Delay)
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(node As System.Xml.XmlNode, sceneManager As SmartVueSceneManager)
            Me.Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            Me.Section = CType(XmlTools.GetAttributeValue("section", node, SmartVueRegisterSection.StandardRegisters), SmartVueRegisterSection)
            ' Any text other than "0" turns the flag on, so "1" and "true" both give True; a
            ' missing attribute falls back to "0" and gives False.
            Me.m_DelayDisplay.Value = CType(IIf(XmlTools.GetAttributeValue("delayDisplay", node, "0") = "0", False, True), Boolean)
            Me.m_DefaultValue.Value = CType(XmlTools.GetAttributeValue("defaultValue", node, 0), Integer)
        End Sub

        Protected Overrides Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            registerProperty.DefaultValue = Me.m_DefaultValue.Value
            ' The flag is passed to the compiled register as 1 or 0, the same encoding the XML
            ' uses.
            registerProperty.Parameters = CType(IIf(Me.m_DelayDisplay.Value, 1, 0), Integer)
        End Sub

        Public Overrides Sub WriteXml(writer As Xml.XmlWriter)
            writer.WriteStartElement("Register")
            writer.WriteAttributeString("type", CInt(Me.Type.Value))
            writer.WriteAttributeString("name", Me.Name.Value)
            ' Writes "1" or "0"; the XML constructor reads "0" back as False and anything else as
            ' True.
            writer.WriteAttributeString("delayDisplay", CType(IIf(Me.m_DelayDisplay.Value, 1, 0), Integer))
            writer.WriteAttributeString("defaultValue", Me.m_DefaultValue.Value)
            ' The section is saved as its integer value; on load it is cast back, and a missing
            ' attribute gives StandardRegisters.
            writer.WriteAttributeString("section", CInt(Section))
            writer.WriteEndElement()
        End Sub


    End Class


End Namespace
