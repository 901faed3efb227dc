' Defines a numeric register with a unit and a Double default, where NaN means no default. It
' loads from a "Register" XML element and writes back in the same shape, using invariant-culture
' numbers in both directions. The first register in the manager's default list has its unit forced
' to Celsius or Fahrenheit: ChangeMeasurementSystem sets it, and InternalCompile calls it with the
' project's measurement system just before the unit is copied into the compiled parameters.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data

Namespace Configuration.Common


    Public Class SmartVueValueRegister
        Inherits SmartVueRegister

        Private m_Unit As New GenericProperty(Of SmartVueUnit)(Me, "Unit", SmartVueUnit.NoUnits)
        ''' <summary>
        ''' NaN stands for no default value until one is set or loaded.
        ''' </summary>
        Private m_DefaultValue As GenericProperty(Of Double) = New GenericProperty(Of Double)(Me, "DefaultValue", Double.NaN)

        Public Property Unit As GenericProperty(Of SmartVueUnit)
            Get
                Return Me.m_Unit
            End Get
            Set(value As GenericProperty(Of SmartVueUnit))
                Me.m_Unit = value
            End Set
        End Property

        Public Property DefaultValue As GenericProperty(Of Double)
            Get
                Return Me.m_DefaultValue
            End Get
            Set(value As GenericProperty(Of Double))
                Me.m_DefaultValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
            Get
                Return New GenericProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.Value)
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(node As System.Xml.XmlNode, sceneManager As SmartVueSceneManager)
            Me.New()
            Me.Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            Me.Section = CType(XmlTools.GetAttributeValue("section", node, SmartVueRegisterSection.StandardRegisters), SmartVueRegisterSection)
            Dim val As String = XmlTools.GetAttributeValue("defaultValue", node, Double.NaN)
            ' TryParse writes its result back through the property. Unparsable text therefore
            ' leaves 0, not NaN; "NaN" itself parses to NaN under the invariant culture.
            Double.TryParse(val, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, Me.m_DefaultValue.Value)
            ' The unit is saved as its integer value; a missing attribute gives NoUnits.
            Me.m_Unit.Value = CType(XmlTools.GetAttributeValue("unit", node, SmartVueUnit.NoUnits), SmartVueUnit)
        End Sub

        ''' <summary>
		''' Change le système de mesure du Délta-T.
		''' </summary>
        ''' <param name="newSystem">Le nouveau système de mesure.</param>
        Public Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            ' Applies only to the first entry of the default register list. SceneManager must be
            ' set, because IsDefaultRegister checks only the section. Metric selects Celsius and
            ' every other system selects Fahrenheit.
            If Me.IsDefaultRegister AndAlso Me.SceneManager.DefaultRegisters.IndexOf(Me) = 0 Then
                If newSystem = Braretix.Network.Data.MeasurementSystem.Metric Then
                    Me.Unit.Value = SmartVueUnit.DegreesCelsius
                Else
                    Me.Unit.Value = SmartVueUnit.DegreesFahrenheit
                End If
                Me.Unit.Save()
            End If
        End Sub

        ''' <summary>
        ''' Internally compiles this register.
        ''' </summary>
        ''' <param name="registerProperty">Extra register properties.</param>
        ''' <param name="toResource">The resource the compilation will produce.</param>
        ''' <param name="output">The <see cref="SmartVueCompilationOutput" /> to which the compilation should output.</param>
        ''' <remarks>This function is called prior to persisting register information in a <see cref="SmartVueCompilationOutput" />.</remarks>
        Protected Overrides Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            ' Si c'est le premier registre par défaut (le Delta-T), s'assure qu'il est dans la bonne unité.
            If Me.IsDefaultRegister AndAlso Me.SceneManager.DefaultRegisters.IndexOf(Me) = 0 AndAlso DirectCast(toResource, ResourceUsageInfo).ResourceManager IsNot Nothing Then
                ' DirectCast throws if the resource is not a ResourceUsageInfo. The unit is
                ' corrected here before the next line copies it, so the compiled register always
                ' carries the current system's unit.
                Me.ChangeMeasurementSystem(DirectCast(toResource, ResourceUsageInfo).ResourceManager.Project.MeasurementSystem)
            End If
            ' The unit's enum value is passed as the register parameters.
            registerProperty.Parameters = Me.Unit.Value
            registerProperty.DefaultValue = Me.DefaultValue.Value
        End Sub

        Public Overrides Sub WriteXml(writer As Xml.XmlWriter)
            writer.WriteStartElement("Register")
            writer.WriteAttributeString("type", CInt(Me.Type.Value))
            writer.WriteAttributeString("name", Me.Name.Value)
            ' Invariant formatting keeps the decimal point a "."; a NaN default is written as
            ' "NaN" and reloads as NaN.
            writer.WriteAttributeString("defaultValue", Me.m_DefaultValue.Value.ToString(Globalization.CultureInfo.InvariantCulture))
            writer.WriteAttributeString("unit", CInt(Me.m_Unit.Value))
            writer.WriteAttributeString("section", CInt(Me.Section))
            writer.WriteEndElement()
        End Sub
    End Class
End Namespace
