' Describes a string register, which is read from a Register XML element, written back with the
' same attributes, and compiled into register parameters. The constructor and WriteXml both turn
' the length into a whole number with CInt. During compilation the length becomes the register's
' parameters. The default value is stored as Base64 text, and its decoded bytes are converted to a
' Double.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Common

    Public Class SmartVueStringRegister
        Inherits SmartVueRegister

        ''' <summary>
        ''' Each read returns a new property fixed to String, so a value set on it is not kept.
        ''' </summary>
        Public Overrides ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
            Get
                Return New GenericProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.String)
            End Get
        End Property

        'len
        Public Property Length As New GenericProperty(Of Double)(Me, "Length", 0)

        'Default value
        Public Property DefaultValue As New GenericProperty(Of String)(Me, "DefaultValue", String.Empty)

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Reads a Register element; a missing name becomes empty and a missing section falls back
        ''' to StandardRegisters.
        ''' </summary>
        Sub New(node As Xml.XmlNode, sceneManager As SmartVueSceneManager)
            MyBase.New()

            Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            Section = XmlTools.GetAttributeValue("section", node, SmartVueRegisterSection.StandardRegisters)

            DefaultValue.Value = XmlTools.GetAttributeValue("defaultValue", node)
            ' Length is held as a Double but read, written and compiled as a whole number. CInt
            ' rounds half to even, so 2.5 becomes 2.
            Length.Value = CInt(XmlTools.GetAttributeValue("length", node, 0))

        End Sub

        Overrides Sub WriteXml(writer As Xml.XmlWriter)
            writer.WriteStartElement("Register")
            writer.WriteAttributeString("type", Type.Value)
            writer.WriteAttributeString("name", Name.Value)

            writer.WriteAttributeString("defaultValue", Me.DefaultValue.Value)
            ' The length is written with the same CInt rounding that the constructor applies, so a
            ' loaded length writes back unchanged.
            writer.WriteAttributeString("length", CStr(CInt(Length.Value)))
            writer.WriteAttributeString("section", Section)

            writer.WriteEndElement()
        End Sub

        Protected Overrides Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            registerProperty.Parameters = CInt(Length.Value)

            ' A default that is Nothing or empty compiles as 0.
            If String.IsNullOrEmpty(DefaultValue.Value) Then
                registerProperty.DefaultValue = Convert.ToDouble(CByte(0))
            Else
                ' Convert.FromBase64String throws a FormatException when the stored text is not
                ' valid Base64, so a bad default makes compilation fail here.
                registerProperty.DefaultValue = BinaryConverter.ToDouble(Convert.FromBase64String(DefaultValue.Value))
            End If
        End Sub
    End Class
End Namespace
