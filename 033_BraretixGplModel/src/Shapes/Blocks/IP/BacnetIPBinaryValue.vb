' Diagram block for a BACnet IP binary value. On top of the base value-object ports, CreatePorts
' adds three hidden inputs (alarm value and two counter resets). It also adds three hidden
' outputs: alarm state, elapsed active time and change-of-state count. The parameterless
' constructor formats the boolean outputs and gives elapsed time a seconds unit. The index
' property and resource type bind the block to BacnetIPBinaryValueResource.
Imports Braretix.Gpl.Model.Configuration.IP
Imports System.Drawing
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Shapes.Blocks.Standard

Namespace Shapes.Blocks.IP
   <Serializable()> _
   <ContextualHelpAttribute(938)> _
   <SinglePlatformRequirement("IP.Bacnet")> _
   Public Class BacnetIPBinaryValue

      Inherits BacnetIPValueObject

#Region " Properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            ' Falls back to the resource type's generic display name until the block sits in a
            ' document and its index has a resource; that resource must be a
            ' BacnetIPBinaryValueResource or the CType throws.
            If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
               Return CType(Me.IndexProperty.Resource, BacnetIPBinaryValueResource).GetDefaultNameToDisplay()
            Else
               Return Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetIPBinaryValueResource))
            End If
         End Get
      End Property

      ''' <summary>
      ''' Gets the image representing the current block type
      ''' </summary>
      Protected Overrides Function InternalGetImage() As Image
         Return Shape.GetBlockImage("BinaryValue")
      End Function

      ''' <summary>
      ''' Gets the type of the associated resource
      ''' </summary>
      <System.ComponentModel.Browsable(False)> _
      Public Overrides ReadOnly Property ResourceType() As System.Type
         Get
            Return GetType(BacnetIPBinaryValueResource)
         End Get
      End Property 'ResourceType As Type

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property AlarmValueInput() As InputPort
         Get
            ' Each port property looks up by name, so its string must equal the one used in
            ' CreatePorts or the port is not found.
            Return Me.InputPorts("AlarmValue")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property ResetElapsedActiveTimeInput() As InputPort
         Get
            Return Me.InputPorts("ResetElapsedActiveTime")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property ResetChangeOfStateCountInput() As InputPort
         Get
            Return Me.InputPorts("ResetChangeOfStateCount")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property InAlarmOutput() As OutputPort
         Get
            Return Me.OutputPorts("InAlarm")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property ElapsedActiveTimeOutput() As OutputPort
         Get
            Return Me.OutputPorts("ElapsedActiveTime")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property ChangeOfStateCountOutput() As OutputPort
         Get
            Return Me.OutputPorts("ChangeOfStateCount")
         End Get
      End Property

#End Region ' Properties

#Region " Constructors "

      Public Sub New()
         Me.CreatePorts()
         Me.Width = 120

         ' OutOutput is built by the base constructor, which has already run, so its format can be
         ' replaced here to show a boolean.
         DirectCast(OutOutput, Port).Format = New BooleanFormat()
         DirectCast(InAlarmOutput, Port).Format = New BooleanFormat()
         ' Elapsed active time is shown in seconds, using the unit the units manager returns.
         DirectCast(ElapsedActiveTimeOutput, Port).Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Seconds))
      End Sub

      Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
         ' Ports are rebuilt on deserialization as well, but the formats above are set only on the
         ' parameterless path.
         Me.CreatePorts()
      End Sub

      Protected Overrides Sub CreateProperties()
         ' IndexProperty in the base reads Properties("Index"), so this registration is what makes
         ' Index and ProgrammaticName work.
         Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
         MyBase.CreateProperties()
      End Sub

      Private Sub CreatePorts()
         Me.InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.Digital, False, 5))
         Me.InputPorts.Add(New InputPort(Me, "ResetElapsedActiveTime", PortType.Digital, False, 6))
         Me.InputPorts.Add(New InputPort(Me, "ResetChangeOfStateCount", PortType.Digital, False, 7))

         Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Digital))
         Me.OutputPorts.Add(New OutputPort(Me, "ElapsedActiveTime", PortType.Digital))
         Me.OutputPorts.Add(New OutputPort(Me, "ChangeOfStateCount", PortType.Digital))

         ' All six added ports start hidden, so a new block shows none of them until they are made
         ' visible.
         Me.AlarmValueInput.Visible = False
         Me.ResetElapsedActiveTimeInput.Visible = False
         Me.ResetChangeOfStateCountInput.Visible = False
         Me.InAlarmOutput.Visible = False
         Me.ElapsedActiveTimeOutput.Visible = False
         Me.ChangeOfStateCountOutput.Visible = False
      End Sub

      Public Overrides Function Clone() As Shape
         ' New() supplies the ports and formats, then CopyShapeProperties copies the settings.
         Dim copy As New BacnetIPBinaryValue()
         Me.CopyShapeProperties(copy)
         Return copy
      End Function

#End Region ' Constructors

   End Class 'BacnetIPBinaryValue
End Namespace
