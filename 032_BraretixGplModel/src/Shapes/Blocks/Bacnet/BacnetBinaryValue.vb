' Defines the diagram block for a BACnet binary value object, bound through its Index property to
' a BacnetBinaryValueResource. Both constructors add an alarm-value input and an in-alarm output,
' and both start hidden. The default constructor also gives the inherited main output and the
' alarm output a boolean format. On a resource update, the base update runs first. Both alarm
' ports are then made program-only unless the platform supports alarms and the resource has a
' priority table.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Braretix.Gpl.Info.Serialization
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet

   <Serializable()>
   <SinglePlatformRequirement("Bacnet")>
   <ContextualHelp(938)>
   Public Class BacnetBinaryValue
      Inherits BacnetValueObject

#Region " Overriden properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            Dim name As String
            ' The resource's own display name is used only when the block is in a document and a
            ' resource has been resolved. Otherwise the name falls back to the generic display
            ' name for BacnetBinaryValueResource.
            If Not Me.Document Is Nothing AndAlso Not Me.IndexProperty.Resource Is Nothing Then
               name = CType(Me.IndexProperty.Resource, BacnetBinaryValueResource).GetDefaultNameToDisplay()
            Else
               name = Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetBinaryValueResource))
            End If
            Return name
         End Get
      End Property

      Protected Overrides Function InternalGetImage() As Image
         Return GetBlockImage("BinaryValue")
      End Function

#End Region

#Region " IResourceDrivenShape members "

      <Browsable(False)>
      Public Overrides ReadOnly Property ResourceType() As System.Type
         Get
            Return GetType(BacnetBinaryValueResource)
         End Get
      End Property

#End Region

#Region " Properties "

      <Browsable(False)>
      Public ReadOnly Property AlarmValue() As InputPort
         Get
            ' NameOf makes the lookup key the property name itself, so this key and the key in
            ' CreatePorts stay the same if the property is renamed.
            Return Me.InputPorts(NameOf(AlarmValue))
         End Get
      End Property

      <Browsable(False)>
      Public ReadOnly Property InAlarm() As OutputPort
         Get
            Return Me.OutputPorts(NameOf(InAlarm))
         End Get
      End Property


#End Region

#Region " Methods "

      ''' <summary>
      ''' Default Ctor.
      ''' </summary>
      Public Sub New()
         MyBase.New()
         Me.CreatePorts()

         Me.Width = 120
         ' OutOutput comes from the base class. It is formatted as boolean here together with
         ' InAlarm, and this only works after CreatePorts has run above.
         Me.OutOutput.Format = New BooleanFormat
         Me.InAlarm.Format = New BooleanFormat
      End Sub

      ''' <summary>
      ''' Serialization Ctor.
      ''' </summary>
      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
         ' The deserialization path rebuilds the ports but sets no width or formats.
         Me.CreatePorts()
      End Sub

      Protected Overrides Sub CreateProperties()
         ' NameOf(Index) produces the string Index, the name under which the resource-bound
         ' property is registered.
         Me.Properties.Add(New LimitedResourceProperty(NameOf(Index), GetType(BacnetBinaryValueResource)))
         MyBase.CreateProperties()
      End Sub

      ''' <summary>
      ''' Create the ports.
      ''' </summary>
      Private Sub CreatePorts()
         ' input ports
         Me.InputPorts.Add(New InputPort(Me, NameOf(AlarmValue), PortType.Numeric, False, 3))

         ' output ports
         Me.OutputPorts.Add(New OutputPort(Me, NameOf(InAlarm), PortType.Numeric))

         Me.AlarmValue.Visible = False
         Me.InAlarm.Visible = False
      End Sub

#End Region

#Region " IClonable members "

      Public Overrides Function Clone() As Shape
         Dim shp As New BacnetBinaryValue
         Me.CopyShapeProperties(shp)
         Return shp
      End Function

#End Region

#Region " IResourceDrivenShape members "

      Protected Overrides Sub UpdateContent(ByVal resource As Configuration.ConfigurableResource)
         MyBase.UpdateContent(resource)
         If Not resource Is Nothing Then
            ' The cast to BacnetBinaryValueResource is reached only when the platform supports
            ' Alarms, because OrElse stops at the first True. Example: a platform without Alarms
            ' gives True, and the port is program-only whatever the resource holds.
            Me.AlarmValue.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("Alarms") OrElse Not CType(resource, BacnetBinaryValueResource).HasPriorityTable())
            Me.InAlarm.SetProgramOnly(Not resource.DevicePlatform.SupportsRequirement("Alarms") OrElse Not CType(resource, BacnetBinaryValueResource).HasPriorityTable())
         End If
      End Sub

#End Region

   End Class

End Namespace
