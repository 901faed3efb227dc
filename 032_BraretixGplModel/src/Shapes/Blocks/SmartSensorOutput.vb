' Defines a SmartSensor output block whose only setting, Index, is kept in an IntegerProperty
' named "Index" rather than in a field. Its two numeric output ports, Output and Override, are
' rebuilt by CreatePorts in both constructors. The Index getter and setter read and write that
' property's Value, and the programmatic name shows Index plus one once the block belongs to a
' document.
Namespace Shapes.Blocks
   ''' <summary>
   ''' Block for the SmartSensor outputs.
   ''' </summary>
   <Serializable()> <SinglePlatformRequirement("Lon")>
   Public Class SmartSensorOutput
      Inherits Block

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            If Me.Document IsNot Nothing Then
               ' Index is shown one-based, so Index 0 gives "SmartSensor Output 1".
               Return "SmartSensor Output " & (Me.Index + 1)
            End If

            Return "SmartSensor Output"
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As System.Drawing.Image
         ' Reuses the SmartSensorInput picture; no image of its own is requested.
         Return Shape.GetBlockImage("SmartSensorInput")
      End Function

      Public Overrides ReadOnly Property Category() As BlockCategory
         Get
            Return BlockCategory.SmartSensor
         End Get
      End Property

#Region " Public properties "
      ''' <summary>
      ''' Gets the index property
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property IndexProperty As IntegerProperty
         Get
            ' CType throws InvalidCastException if the "Index" entry is not an IntegerProperty, so
            ' CreateProperties must keep adding that type under that name.
            Return CType(Me.Properties("Index"), IntegerProperty)
         End Get
      End Property

      ''' <summary>
      ''' Gets or sets the index that determines which output to read.
      ''' </summary>
      <DCDescription("SmartSensorOutput_Index_DescriptionAttribute")>
      <DCCategory("General_CategoryAttribute_Design")> <System.ComponentModel.DefaultValue(0)>
      Public Property Index As Integer
         Get
            ' CInt converts the stored Value back to Integer; a Value that cannot be converted
            ' throws here.
            Return CInt(Me.IndexProperty.Value)
         End Get
         Set(ByVal value As Integer)
            Me.IndexProperty.Value = value
         End Set
      End Property

      ''' <summary>
      ''' Gets the output port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property OutOutput As OutputPort
         Get
            Return Me.OutputPorts("Output")
         End Get
      End Property

      ''' <summary>
      ''' Gets the Override port
      ''' </summary>
      <System.ComponentModel.Browsable(False)>
      Public ReadOnly Property OverrideOutput As OutputPort
         Get
            Return Me.OutputPorts("Override")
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
      ''' Overrides the base method
      ''' </summary>
      Protected Overrides Sub CreateProperties()
         ' Registers the storage that IndexProperty and Index look up by the name "Index";
         ' renaming one side breaks the other.
         Me.Properties.Add(New IntegerProperty("Index", 0, 0))
      End Sub

      ''' <summary>
      ''' Creates the ports associated to this block
      ''' </summary>
      Private Sub CreatePorts()
         Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
         Me.OutputPorts.Add(New OutputPort(Me, "Override", PortType.Numeric))
         ' Must run after the Output port is added, because OutOutput looks it up by name; it
         ' marks Output, not Override, as primary.
         Me.OutOutput.SetIsPrimary(True)
      End Sub

      Public Overrides Function Clone() As Shape
         Dim copy As SmartSensorOutput = New SmartSensorOutput()
         Me.CopyShapeProperties(copy)
         Return copy
      End Function
   End Class
End Namespace
