' Defines an output block with a single numeric port named Input that opts into resource
' management through the ISelfResourceManageable interface. Both constructors call CreatePorts, so
' new and loaded blocks get the same port.
Namespace Shapes.Blocks
   ''' <summary>
   ''' Block for the Vav led output
   ''' </summary>
   <Serializable()> <SinglePlatformRequirement("Lon"), SinglePlatformRequirement("VAVS")>
   <ContextualHelp(135)>
   Public Class VavLedOutput
      Inherits Block
      Implements ISelfResourceManageable

      ''' <summary>
      ''' The field is marked NonSerialized, but VB runs the True initializer in every constructor
      ''' after the base call, so a deserialized block also starts enabled.
      ''' </summary>
      <NonSerialized()>
      Private m_ResourceManagementEnabled As Boolean = True

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Return "Led Output"
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As System.Drawing.Image
         Return Shape.GetBlockImage("HardwareOutput")
      End Function

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.Output
         End Get
      End Property

#Region " Public properties "
      ''' <summary>
      ''' Gets the input port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property InInput As InputPort
         Get
            Return Me.InputPorts("Input")
         End Get
      End Property
#End Region


      Public Sub New()
         Me.CreatePorts()
      End Sub

      Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)

         Me.CreatePorts()
      End Sub

      ''' <summary>
      ''' Creates the ports associated to this block
      ''' </summary>
      Private Sub CreatePorts()
         Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))
      End Sub

      <System.ComponentModel.Browsable(False)>
      Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
         Get
            Return Me.m_ResourceManagementEnabled
         End Get
         Set(ByVal value As Boolean)
            Me.m_ResourceManagementEnabled = value
         End Set
      End Property

      Public Overrides Function Clone() As Shape
         ' Clone's own code does not copy the resource-management flag, so the copy starts with it
         ' True.
         Dim copy As VavLedOutput = New VavLedOutput()
         Me.CopyShapeProperties(copy)
         Return copy
      End Function
   End Class
End Namespace
