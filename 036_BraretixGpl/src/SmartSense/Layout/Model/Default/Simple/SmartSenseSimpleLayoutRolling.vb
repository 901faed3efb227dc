' Models the rolling screen as a container whose tiles live in the inherited ChildNodes
' collection. The overridden InitializeComponents fills that collection with tiles built by the
' component manager. The read-only properties do not store the tiles; each one searches ChildNodes
' by type whenever it is read. The class attributes tie this type to the "Rolling" XML element
' name and to SmartSenseSimpleLayoutRollingXmlWriter for object writing.
Imports Braretix.Gpl.SmartSense.Layout.Model.[Default].Simple

Namespace SmartSense.Layout.Model.Default.Simple

    ''' <summary>
    ''' Container for the rolling screen. InitializeComponents adds exactly one tile of each of the
    ''' twelve kinds to ChildNodes, in a fixed order: summary first, then lights, temperature,
    ''' setpoint, heating and cooling, HVAC, fan, sunblinds, humidity, CO2, weather, and logo last.
    ''' </summary>
    <Braretix.Shared.Properties.XmlElementName("Rolling")> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(SmartSenseSimpleLayoutRollingXmlWriter))> _
    Public Class SmartSenseSimpleLayoutRolling
        Inherits SmartSenseLayoutSimpleContainer
#Region "Public Properties"
        ''' <summary>
        ''' Each accessor below returns the first child of its type, or Nothing when no such child
        ''' is present. If a tile type appears twice, only the first one in ChildNodes order is
        ''' reachable through these accessors.
        ''' </summary>
        Public ReadOnly Property Summary() As SmartSenseSimpleLayoutRollingSummary
            Get
                ' Nothing is cached, so every read scans ChildNodes again and reflects its current
                ' contents. For example, once the summary tile is removed from ChildNodes, the
                ' next read of Summary returns Nothing.
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingSummary)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Lights() As SmartSenseSimpleLayoutRollingLights
            Get
                ' OfType matches any child that can be cast to the requested type, including
                ' subclasses. A tile derived from another tile type would therefore be returned by
                ' both accessors.
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingLights)().FirstOrDefault()
            End Get

        End Property
        Public ReadOnly Property Temperature() As SmartSenseSimpleLayoutRollingTemperature
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingTemperature)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Setpoint() As SmartSenseSimpleLayoutRollingSetpoint
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingSetpoint)().FirstOrDefault()
            End Get
        End Property

        Public ReadOnly Property HeatingCooling() As SmartSenseSimpleLayoutRollingHeatingCooling
            Get
                ' Heating-and-cooling and HVAC are looked up as separate tile types. Each property
                ' finds only its own kind.
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingHeatingCooling)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Hvac() As SmartSenseSimpleLayoutRollingHvac
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingHvac)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Fan() As SmartSenseSimpleLayoutRollingFan
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingFan)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Sunblinds() As SmartSenseSimpleLayoutRollingSunblinds
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingSunblinds)().FirstOrDefault()
            End Get
        End Property

        Public ReadOnly Property Humidity() As SmartSenseSimpleLayoutRollingHumidity
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingHumidity)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property CO2() As SmartSenseSimpleLayoutRollingCO2
            Get
                ' Visual Basic allows the empty parentheses to be omitted on a call with no
                ' arguments. This line behaves exactly like the other accessors.
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingCO2)().FirstOrDefault
            End Get
        End Property

        Public ReadOnly Property Weather() As SmartSenseSimpleLayoutRollingWeather
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingWeather)().FirstOrDefault()
            End Get
        End Property
        Public ReadOnly Property Logo() As SmartSenseSimpleLayoutRollingLogo
            Get
                Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRollingLogo)().FirstOrDefault()
            End Get
        End Property

#End Region

#Region "Construction"
        ''' <summary>
        ''' Only forwards both arguments to the base class. No tiles exist until
        ''' InitializeComponents runs, so until then every accessor returns Nothing.
        ''' </summary>
        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        ''' <summary>
        ''' Deserialization constructor, called by reflection, so keep this exact signature even
        ''' though no code here calls it.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' This constructor adds no tiles of its own. Whatever children the base class rebuilds
            ' are still found by the accessors by type, whatever their order.
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Initialisation"
        Protected Overrides Sub InitializeComponents()

            ' create standard components for Rolling
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingSummary))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingLights))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingTemperature))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingSetpoint))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingHeatingCooling))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingHvac))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingFan))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingSunblinds))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingHumidity))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingCO2))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingWeather))
            Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRollingLogo))

        End Sub

#End Region

    End Class
End Namespace
