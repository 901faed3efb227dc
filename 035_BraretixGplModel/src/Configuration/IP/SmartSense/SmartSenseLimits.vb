' Abstract base for smart sense limit components that an entity can own. It hides the name from
' XML and operational use, and gives subclasses a reentrancy flag and a filter that decides which
' property changes to react to.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    <Serializable>
    Public MustInherit Class SmartSenseLimits
        Inherits SmartSenseEntityOwnableComponent

        <XmlVisible(False)>
        <Operational(False)>
        Public Overloads Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <NonSerialized>
        Private m_ManualChange As Boolean

        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(value As Boolean)
                m_ManualChange = value
            End Set
        End Property

#Region "Construction"

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Component"

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
        End Sub

        ''' <summary>
        ''' Returns False for writes made while ManualChange is set, for writes whose old and new
        ''' root values are equal, and during deserialization, so subclasses react only to real
        ''' outside edits.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If (Me.ManualChange) Then Return False
            If (Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then Return False
            If Me.InDeserializationProcess Then Return False
            Return True
        End Function

#End Region

    End Class

End Namespace
