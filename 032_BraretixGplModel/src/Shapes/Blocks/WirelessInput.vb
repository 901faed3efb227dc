' Defines the leaf block that a WirelessModule places inside itself for each wireless input. It
' has a primary "Output" port, an "Override" port, an integer Index and an InputType.
' WirelessModule.BuildContent reads InputType to choose which of the two ports feeds the module's
' exported output.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace Shapes.Blocks
    <Serializable(), SinglePlatformRequirement("Lon")> Public Class WirelessInput
        Inherits Block

#Region " Members "
        ''' <summary>
        ''' Not serialized, so it lives only in memory; WirelessModule.BuildContent assigns it when
        ''' it builds the block.
        ''' </summary>
        <NonSerialized()>
        Private m_InputType As WirelessModuleInputType
#End Region

#Region " Shape Implementations "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Outside a document only the bare name is shown; inside one, the zero-based Index
                ' is shown one-based, so Index 2 gives "Wireless Input 3".
                If Document IsNot Nothing Then
                    Return "Wireless Input " & CStr(Me.Index + 1)
                Else
                    Return "Wireless Input"
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("WirelessModule")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Wireless
            End Get
        End Property
#End Region

#Region " Properties "

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As IntegerProperty
            Get
                Return CType(Me.Properties("Index"), IntegerProperty)
            End Get
        End Property

        <DCDescription("WirelessInput_Index_DescriptionAttribute")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(0)>
        Public Property Index() As Integer
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OverrideOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Override"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public Property InputType() As WirelessModuleInputType
            Get
                Return m_InputType
            End Get
            Set(ByVal value As WirelessModuleInputType)
                m_InputType = value
            End Set
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            Me.CreatePorts()
        End Sub

        ''' <summary>
        ''' Ports are created here exactly as in the default constructor, so a deserialized block
        ''' has the same two named ports.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            Me.CreatePorts()
        End Sub

#End Region

#Region " Serialization "

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New IntegerProperty("Index", 0, 0))
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' OutOutput and OverrideOutput look ports up by the names "Output" and "Override" used
        ''' here; "Output" is marked as the primary port.
        ''' </summary>
        Private Sub CreatePorts()
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Override", PortType.Numeric))
            Me.OutOutput.SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' The new instance gets its ports from its own constructor, and then receives whatever
        ''' CopyShapeProperties carries over.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim wirelessInputBlock = New WirelessInput()
            Me.CopyShapeProperties(wirelessInputBlock)
            Return wirelessInputBlock
        End Function

#End Region

    End Class

End Namespace
