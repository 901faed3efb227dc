' Defines a generic nLight channel block whose ports come from a fixed feature table in code, not
' from a configured channel resource. Construction first adds a dependency-only Number input. It
' then walks three features and creates ports for each one according to its BACnet object type.
' Every feature port is made to depend on Number. Both constructors run the same port-building
' path, so a deserialized block gets the same layout as a new one.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Bacnet

Namespace Model.Shapes.Blocks.IP.NLight
  ''' <summary>
  ''' Generic NLight channel
  ''' </summary>
  <Serializable()>
  <SinglePlatformRequirement("IP")>
  <SinglePlatformRequirement("Template:NLightChannel")>
  <ContextualHelp(2192)>
  Public Class GenericNLightChannel : Inherits Block : Implements IGenericBlock
    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Generic nLight Channel"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("nLight")
    End Function

    Public Overrides ReadOnly Property Category As Shapes.Blocks.BlockCategory
      Get
        Return BlockCategory.FieldInterface
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberInput As InputPort
      Get
        Return InputPorts("Number")
      End Get
    End Property

    Public Sub New()
      MyBase.New()
      CreatePorts()

      Width = 156
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)

      ' Ports are rebuilt here as in the default constructor, so a deserialized block ends up with
      ' the same port set as a freshly created one.
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      ' Number must be added first, because every feature port created below lists it as an input
      ' dependency, and NumberInput finds it by this name.
      InputPorts.Add(New InputPort(Me, "Number", PortType.Digital, True, 1))
      CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True

      ' Create "feature" ports
      CreateFeaturePorts()
    End Sub

    Private Sub CreateFeaturePorts()
      ' Gather all feature names, conveying whether the feature is input-enabled or not
      Dim featureInputPorts As List(Of InputPort) = New List(Of InputPort)
      Dim featureOutputPorts As List(Of OutputPort) = New List(Of OutputPort)
      GatherFeaturePorts(featureInputPorts, featureOutputPorts)

      ' Create all input ports while setting their dependancy
      For Each featureInputPort In featureInputPorts
        Me.InputPorts.Add(featureInputPort)
        ' Each feature input and output gets Number as a dependency, so all feature ports are tied
        ' to the channel number.
        featureInputPort.Configuration.InputDependencies.Add(NumberInput)
      Next
      ' Create all output ports while setting their dependancy
      For Each featureOutputPort In featureOutputPorts
        Me.OutputPorts.Add(featureOutputPort)
        featureOutputPort.Configuration.InputDependencies.Add(NumberInput)
      Next
    End Sub

    Private Sub GatherFeaturePorts(featureInputPorts As List(Of InputPort), featureOutputPorts As List(Of OutputPort))
      ' For the fixed table, dim level (analog value) gives one input plus value, OutOfService and
      ' Update outputs, and relay state (binary value) gives the same with a boolean value output.
      ' Occupied (binary input) gives no input and value, OutOfService, Fault and Reliability
      ' outputs, so the block ends with 3 inputs including Number and 10 outputs.
      For Each info As FeaturePortInfo In GetFeaturePortInfos()
        Dim featureName = NLightFeatureHelper.ShortFormatFeature(info.Feature)

        If info.ObjectType = ObjectType.AnalogValue OrElse info.ObjectType = ObjectType.BinaryValue Then featureInputPorts.Add(New InputPort(Me, featureName, PortType.Digital))
        featureOutputPorts.Add(New OutputPort(Me, featureName, PortType.Digital))
        ' Last is the value port added on the line above; its format is set here, before the
        ' hidden status ports are appended after it.
        If info.ObjectType = ObjectType.BinaryInput OrElse info.ObjectType = ObjectType.BinaryValue Then featureOutputPorts.Last.Format = New BooleanFormat
        featureOutputPorts.Add(New OutputPort(Me, featureName & "." & NameOf(OutputState.CurrentData.OutOfService), PortType.Digital) With {.Visible = False})
        If info.ObjectType = ObjectType.AnalogValue OrElse info.ObjectType = ObjectType.BinaryValue Then featureOutputPorts.Add(New OutputPort(Me, featureName & "." & NameOf(OutputState.CurrentData.Update), PortType.Digital) With {.Visible = False})
        If info.ObjectType = ObjectType.AnalogInput OrElse info.ObjectType = ObjectType.BinaryInput Then
          featureOutputPorts.Add(New OutputPort(Me, featureName & "." & NameOf(OutputState.CurrentData.Fault), PortType.Digital) With {.Visible = False})
          ' Fault and Reliability exist only for input objects; Reliability uses the registered
          ' BACnet reliability enumeration format.
          featureOutputPorts.Add(New OutputPort(Me, featureName & "." & NameOf(OutputState.CurrentData.Reliability), PortType.Digital) With {.Visible = False, .Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")})
        End If
      Next
    End Sub

    Private Function GetFeaturePortInfos() As List(Of FeaturePortInfo)
      ' A new list is built on each call, and its order sets the order in which feature ports are
      ' created.
      Return New List(Of FeaturePortInfo) From {
        New FeaturePortInfo() With {.Feature = NLightFeature.ChannelDimLevel, .ObjectType = ObjectType.AnalogValue},
        New FeaturePortInfo() With {.Feature = NLightFeature.ChannelRelayState, .ObjectType = ObjectType.BinaryValue},
        New FeaturePortInfo() With {.Feature = NLightFeature.ChannelOccupied, .ObjectType = ObjectType.BinaryInput}
      }
    End Function

    Public Overrides Function Clone() As Shapes.Shape
      ' The new instance already builds its own ports in its constructor, so only shape properties
      ' need copying.
      Dim shapeClone = New GenericNLightChannel
      CopyShapeProperties(shapeClone)

      Return shapeClone
    End Function

    Public Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType
      Return GetType(NLightChannel)
    End Function

    Private Class FeaturePortInfo
      Public Feature As NLightFeature
      Public ObjectType As ObjectType
    End Class
  End Class
End Namespace
