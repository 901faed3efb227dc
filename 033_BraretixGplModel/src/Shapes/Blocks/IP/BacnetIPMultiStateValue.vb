' Diagram block for a BACnet IP multi-state value. It adds two hidden digital outputs, Fault and
' InAlarm, to the ports created by BacnetIPValueObject, and the parameterless constructor formats
' both as booleans. Its index property and resource type bind it to
' BacnetIPMultiStateValueResource. Once the block is bound within a document, that resource's
' display name becomes its programmatic name.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Units
Imports System.Drawing

Namespace Shapes.Blocks.IP
   <Serializable()> _
   <ContextualHelpAttribute(622)> _
   <SinglePlatformRequirement("IP.Bacnet")> _
   Public Class BacnetIPMultiStateValue

      Inherits BacnetIPValueObject

#Region " Constructors "

      Public Sub New()
         Me.CreatePorts()
         Me.Width = 120

         ' These formats are applied only here, not in the deserialization constructor.
         DirectCast(FaultOutput, Port).Format = New BooleanFormat()
         DirectCast(InAlarmOutput, Port).Format = New BooleanFormat()

      End Sub

      Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
         ' CreatePorts runs on deserialization too, so the Fault and InAlarm lookups by name
         ' resolve after loading.
         Me.CreatePorts()
      End Sub

#End Region ' Constructors

#Region " Properties "

      Public Overrides ReadOnly Property ProgrammaticName() As String
         Get
            If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
               ' The cast requires the bound resource to be a BacnetIPMultiStateValueResource; an
               ' unbound block, or one outside a document, shows the type's generic name.
               Return CType(Me.IndexProperty.Resource, BacnetIPMultiStateValueResource).GetDefaultNameToDisplay()
            Else
               Return Configuration.ResourceManager.GetResourceDisplayName(GetType(BacnetIPMultiStateValueResource))
            End If
         End Get
      End Property

      ''' <summary>
      ''' Gets the image representing the current block type
      ''' </summary>
      Protected Overrides Function InternalGetImage() As Image
         Return Shape.GetBlockImage("MultiStateValue")
      End Function

      Protected Overrides Sub CreateProperties()
         ' Registers the "Index" property that the base IndexProperty reads by name; ResourceType
         ' can be called here during construction because it returns a fixed type.
         Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
         MyBase.CreateProperties()
      End Sub

      ''' <summary>
      '''     Gets the type of the associated resource
      ''' </summary>
      <System.ComponentModel.Browsable(False)> _
      Public Overrides ReadOnly Property ResourceType() As System.Type
         Get
            Return GetType(BacnetIPMultiStateValueResource)
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property InAlarmOutput() As OutputPort
         Get
            Return Me.OutputPorts("InAlarm")
         End Get
      End Property

      <System.ComponentModel.Browsable(False)> _
      Public ReadOnly Property FaultOutput() As OutputPort
         Get
            Return Me.OutputPorts("Fault")
         End Get
      End Property

#End Region ' Properties

      Private Sub CreatePorts()
         Me.OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Digital))
         Me.OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.Digital))
         Me.InAlarmOutput.Visible = False
         Me.FaultOutput.Visible = False
      End Sub

      Public Overrides Function Clone() As Shape
         ' New() supplies the ports and formats; CopyShapeProperties then copies the settings.
         Dim copy As New BacnetIPMultiStateValue()
         Me.CopyShapeProperties(copy)
         Return copy
      End Function

   End Class 'BacnetIPMultiStateValue

End Namespace
