Namespace Shapes.Blocks
   ''' <summary>
   ''' Block for the SmartSensor global input.
   ''' </summary>
   <Serializable()> <SinglePlatformRequirement("Lon")>
   Public Class SmartSensorInput
      Inherits Block
      Implements ISelfResourceManageable

      ''' <summary>
      ''' Not written to the stream. The initializer runs in both constructors, so a loaded block
      ''' starts with resource management enabled.
      ''' </summary>
      <NonSerialized()>
      Private m_ResourceManagementEnabled As Boolean = True

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            ' One block carries all nine inputs, so unlike SmartSensorOutput the name has no
            ' index.
            Return "SmartSensor Inputs"
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As System.Drawing.Image
         Return Shape.GetBlockImage("SmartSensorInput")
      End Function

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.SmartSensor
         End Get
      End Property

      ''' <summary>
      ''' Gets or sets whether resource management is enabled on this block
      ''' </summary>
      ''' <value>True if resource management is enabled, False otherwise.</value>
      Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
         Get
            ' Private, so it can only be reached through ISelfResourceManageable.
            Return Me.m_ResourceManagementEnabled
         End Get
         Set(ByVal value As Boolean)
            Me.m_ResourceManagementEnabled = value
         End Set
      End Property

#Region " Public properties "
      ''' <summary>
      ''' Gets the setpoint input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InSetpoint As InputPort
         Get
            ' Each accessor finds its port by the name used in CreatePorts. Renaming a port means
            ' changing its accessor too.
            Return Me.InputPorts("Setpoint")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom1 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom1 As InputPort
         Get
            Return Me.InputPorts("Custom1")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom2 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom2 As InputPort
         Get
            Return Me.InputPorts("Custom2")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom3 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom3 As InputPort
         Get
            Return Me.InputPorts("Custom3")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom4 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom4 As InputPort
         Get
            Return Me.InputPorts("Custom4")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom5 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom5 As InputPort
         Get
            Return Me.InputPorts("Custom5")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom6 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom6 As InputPort
         Get
            Return Me.InputPorts("Custom6")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom7 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom7 As InputPort
         Get
            Return Me.InputPorts("Custom7")
         End Get
      End Property

      ''' <summary>
      ''' Gets the custom8 input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InCustom8 As InputPort
         Get
            Return Me.InputPorts("Custom8")
         End Get
      End Property

#End Region

      Public Sub New()
         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Ports are added after the base constructor, so a loaded block gets the same nine inputs as
      ''' a new one.
      ''' </summary>
      Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)

         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Creates the ports associated to this block
      ''' </summary>
      Private Sub CreatePorts()
         ' Nine numeric inputs, added in this order: Setpoint, then Custom1 to Custom8. All are
         ' created the same way, with False as the last argument.
         Me.InputPorts.Add(New InputPort(Me, "Setpoint", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom1", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom2", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom3", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom4", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom5", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom6", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom7", PortType.Numeric, False))
         Me.InputPorts.Add(New InputPort(Me, "Custom8", PortType.Numeric, False))
      End Sub

      ''' <summary>
      ''' Only the shape properties are copied. The copy's ports come from its own constructor.
      ''' </summary>
      Public Overrides Function Clone() As Shape
         Dim copy As SmartSensorInput = New SmartSensorInput()
         Me.CopyShapeProperties(copy)
         Return copy
      End Function
   End Class
End Namespace
