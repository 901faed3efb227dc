Imports Braretix.Shared.Properties
Imports Braretix.Shared.Reports
Imports Braretix.Shared.Xml

Namespace Configuration.Common


    ''' <summary>
    ''' Validity bit field register for enumerations.
    ''' </summary>
    Public Class SmartVueValidityBitRegister
        Inherits SmartVueRegister

        Private m_DefaultValue As Integer = 0

        Public Overrides ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
            Get
                ' The type is fixed. A new property is built on every read, so changing its Value
                ' has no effect.
                Return New GenericProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.EnumValidityBitField)
            End Get
        End Property

        Public Property DefaultValue As Integer
            Get
                Return Me.m_DefaultValue
            End Get
            Set(value As Integer)
                Me.m_DefaultValue = value
            End Set
        End Property
        ''' <summary>
		''' Initializes a new <see cref="SmartVueValidityBitRegister" />.
		''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
		''' Initializes a new <see cref="SmartVueValidityBitRegister" />.
		''' </summary>
		''' <param name="node">The XmlNode containing the representation of this intance's state.</param>
        Public Sub New(node As System.Xml.XmlNode, sceneManager As SmartVueSceneManager)
            Me.New()
            Me.Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            Me.Section = CType(XmlTools.GetAttributeValue("section", node, SmartVueRegisterSection.StandardRegisters), SmartVueRegisterSection)
            ' DefaultValue is only loaded and saved here; it does not affect the compiled value.
            Me.m_DefaultValue = XmlTools.GetAttributeValue("defaultValue", node, 0)
        End Sub

        ''' <summary>
        ''' Internally compiles this register.
        ''' </summary>
        ''' <param name="registerProperty">Extra register properties.</param>
        ''' <param name="toResource">The resource the compilation will produce.</param>
        ''' <param name="output">The <see cref="SmartVueCompilationOutput" /> to which the compilation should output.</param>
        Protected Overrides Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            ' The compiled default is always 2147483647 (Int32.MaxValue), whatever DefaultValue
            ' holds.
            registerProperty.DefaultValue = 2147483647.0
        End Sub

        Public Overrides Sub WriteXml(writer As Xml.XmlWriter)
            writer.WriteStartElement("Register")
            writer.WriteAttributeString("type", CInt(Me.Type.Value))
            writer.WriteAttributeString("name", Me.Name.Value)
            writer.WriteAttributeString("defaultValue", Me.m_DefaultValue)
            writer.WriteAttributeString("section", CInt(Section))
            writer.WriteEndElement()
        End Sub

    End Class
End Namespace
