' Diagram block for a BACnet IP analog value, adding alarm ports to the shared value-object ports.
' The base constructor runs first, then CreatePorts adds the hidden AlarmSetpoint input and
' InAlarm output. Both constructors call CreatePorts, so the name-based port properties resolve.
' CreateProperties registers the "Index" property that the base reads, bound to
' BacnetIPAnalogValueResource.
Imports Braretix.Gpl.Model.Configuration.IP
Imports System.Drawing

Namespace Shapes.Blocks.IP

   <Serializable()> _
   <ContextualHelpAttribute(990)> _
   <SinglePlatformRequirement("IP.Bacnet")> _
   Public Class BacnetIPAnalogValue

      Inherits BacnetIPValueObject

#Region " Properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            ' With a document and a bound resource, the resource's own display name is used, and
            ' that resource must be a BacnetIPAnalogValueResource or the CType throws. Otherwise
            ' the type's generic display name is used.
            If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
               Return CType(Me.IndexProperty.Resource, BacnetIPAnalogValueResource).GetDefaultNameToDisplay()
            Else
               Return Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetIPAnalogValueResource))
            End If
         End Get
      End Property

      ''' <summary>
      ''' Gets the image representing the current object type.
      ''' </summary>
      Protected Overrides Function InternalGetImage() As Image
         Return Shape.GetBlockImage("AnalogValue")
      End Function

      ''' <summary>
      '''     Gets the type of the associated resource
      ''' </summary>
      <System.ComponentModel.Browsable(False)> _
      Public Overrides ReadOnly Property ResourceType() As System.Type
         Get
            Return GetType(BacnetIPAnalogValueResource)
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property AlarmSetpointInput() As InputPort
         Get
            Return Me.InputPorts("AlarmSetpoint")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property InAlarmOutput() As OutputPort
         Get
            Return Me.OutputPorts("InAlarm")
         End Get
      End Property

#End Region ' Properties

#Region " Constructors "

      Public Sub New()
         Me.CreatePorts()
         Me.Width = 120

         ' This format is set only on the parameterless path, which Clone also uses.
         DirectCast(InAlarmOutput, Port).Format = New BooleanFormat()
      End Sub

      Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
         Me.CreatePorts()
      End Sub

#End Region ' Constructors

#Region " Public Methods "

      Protected Overrides Sub CreateProperties()
         Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
         MyBase.CreateProperties()
      End Sub

      Private Sub CreatePorts()
         Me.CreateAlarmInputPorts()

         Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Digital))

         Me.InAlarmOutput.Visible = False
      End Sub

      ''' <summary>
      ''' Overridable so a derived block can supply different alarm inputs; since it runs from the
      ''' constructor, an override executes before the derived constructor's own body.
      ''' </summary>
      Protected Overridable Sub CreateAlarmInputPorts()
         Me.InputPorts.Add(New InputPort(Me, "AlarmSetpoint", PortType.Digital, False, 5))
         Me.AlarmSetpointInput.Visible = False
      End Sub

      Public Overrides Function Clone() As Shape
         ' Building through New() gives the copy its ports and formats before CopyShapeProperties
         ' carries the settings over.
         Dim copy As New BacnetIPAnalogValue()
         Me.CopyShapeProperties(copy)
         Return copy
      End Function

#End Region ' Public Methods

   End Class 'BacnetIPAnalogValue
End Namespace
