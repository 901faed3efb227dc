' Defines a numeric constant block that stores its value in a Single property named Value and
' feeds one numeric output. Friend code can switch off the block's at-least-one-connection
' requirement.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Info.Help

Namespace Shapes.Blocks

    <Serializable(), ContextualHelp(94)>
    Public Class InternalConstantNumeric
        Inherits InternalConstant


#Region " Private members "
        ''' <summary>
        ''' Not saved and with no initializer, so every constructed instance starts with False,
        ''' including a deserialized one or a clone.
        ''' </summary>
        <NonSerialized()>
        Private m_SkipConnectionsVerification As Boolean
#End Region

#Region " Public members "

        ''' <summary>
        ''' The override only adds Browsable(False), which hides Name from the property grid.
        ''' </summary>
        <Browsable(False)>
        Public Overrides Property Name() As String
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property ValueProperty() As SingleProperty
            Get
                ' DirectCast throws InvalidCastException if the "Value" entry isn't a
                ' SingleProperty.
                Return DirectCast(Properties("Value"), SingleProperty)
            End Get
        End Property

        <DCDescription("InternalConstantNumeric_Value_DescriptionAttribute"), DCCategory("General_CategoryAttribute_Design"), DefaultValue(0.0F), DisplayName("Value")>
        Public Overrides Property SingleValue() As Single
            Get
                Return CSng(ValueProperty.Value)
            End Get
            Set(ByVal Value As Single)
                ' Validation applies only when the block belongs to a project with a device
                ' platform. Otherwise the value is stored as given, and nothing here checks it
                ' again once a project is attached.
                If Me.Project IsNot Nothing AndAlso Me.Project.DevicePlatform IsNot Nothing Then
                    Value = Me.Project.DevicePlatform.ValidateValue(Value)
                End If
                ValueProperty.Value = Value
            End Set
        End Property
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Internal Constant"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            Return Shape.GetBlockImage("InternalConstantNumeric")

        End Function

        Protected Overrides ReadOnly Property Output() As IOutputPort
            Get
                Return DirectCast(MyBase.OutputPorts("Output"), IOutputPort)
            End Get
        End Property

        Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
            Get
                ' When the flag is set the requirement is dropped outright; when it is cleared the
                ' base rule applies unchanged.
                If Me.m_SkipConnectionsVerification Then
                    Return False
                Else
                    Return MyBase.RequiresAtLeastOneConnection
                End If
            End Get
        End Property

        Friend Property SkipConnectionsVerification() As Boolean
            Get
                Return Me.m_SkipConnectionsVerification
            End Get
            Set(ByVal value As Boolean)
                Me.m_SkipConnectionsVerification = value
            End Set
        End Property

#End Region

#Region " Constructor "

        Public Sub New()
            ' Chains with 0.0, so constants created with New() start at 0, as FlowSensor's X1 and
            ' low limit constants do.
            Me.New(0.0)
        End Sub

        Public Sub New(ByVal value As Double)

            MyBase.New()

            ' A block must start with its ports
            CreatePorts()
            ' CSng narrows the Double, so a value like 0.1 is stored as the nearest Single.
            Me.SingleValue = CSng(value)
            'Default size adapted to the value shows
            Me.Width = 96

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)

            ' A block must start with its ports
            CreatePorts()

        End Sub

#End Region

#Region " Private methods "

        Protected Overrides Sub CreateProperties()
            Properties.Add(New SingleProperty("Value", 0.0F, 0.0F))
        End Sub

        Private Sub CreatePorts()

            'The Numeric output has a fixed value => no resource required
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

        End Sub

#End Region


#Region " Public methods "

        Public Overrides Function Clone() As Shape

            ' A new instance with its own port; the skip flag is not copied and stays False.
            Dim copy As New InternalConstantNumeric()
            MyBase.CopyShapeProperties(copy)

            Return copy

        End Function

#End Region

    End Class

End Namespace
