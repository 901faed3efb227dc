' Puts a ShortStack light output on the diagram as a block, linked to a
' ShortStackLightOutputResource through the "Index" LimitedResourceProperty. Every constructor
' builds the ports with CreatePorts; the public constructor then gives the status outputs fixed
' formats, and UpdateContent copies the resource's format onto Output and Feedback. UpdateContent
' also exposes the DALI-specific outputs only for DALI output types. The shape reports version
' "2", and OnShapeVersionChanged assigns the DALI port formats when a version "1" shape is
' upgraded. Detaching releases the resource and resets the block name.
Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ComponentModel

Namespace Shapes.Blocks.ShortStack

      <Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:LightOutput"), ContextualHelp(480)>
      Public Class ShortStackLightOutput
            Inherits Block
            Implements ISelfResourceManageable
            Implements ILimitedResource
            Implements IResourceDrivenContent

            ' If not = 0, tells the resource management code to ignore the property value change if the value
            ' is in fact from the previous resource index (typically used when undoing a block deletion)

            <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True
            <NonSerialized()> Private m_BackupResourceIndex As Integer = -1
            <NonSerialized()> Private m_BackupName As String = String.Empty

            ' Almost the same as base functionement, but if no resource was selected, displays the resource type name

            Public Overrides ReadOnly Property ProgrammaticName() As String
                  Get
                        ' Unlike the hardware output, the resource is used without a cast, since
                        ' GetDefaultNameToDisplay is called on it directly. Without a document or
                        ' resource, the generic type display name is shown.
                        If Me.Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                              Return IndexProperty.Resource.GetDefaultNameToDisplay()
                        Else
                              Return ResourceManager.GetResourceDisplayName(GetType(ShortStackLightOutputResource))
                        End If
                  End Get
            End Property

            Protected Overrides Function InternalGetImage() As System.Drawing.Image
                  Return Shape.GetBlockImage("LightOutput")
            End Function

            Public Overrides ReadOnly Property Category() As BlockCategory
                  Get
                        Return BlockCategory.Output
                  End Get
            End Property

            ''' <summary>
            ''' Dimming disabled input
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property DimmingDisabledInput() As InputPort
                  Get
                        Return CType(MyBase.InputPorts("DimmingDisabled"), InputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Function input
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property FunctionInput() As InputPort
                  Get
                        Return CType(MyBase.InputPorts("Function"), InputPort)
                  End Get
            End Property

            ''' <summary>
            ''' This input allows to trigger the light output block (typically when the remote button for multi-page remote control is pushed again) to keep the current page
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property TriggerInput() As InputPort
                  Get
                        Return CType(MyBase.InputPorts("Trigger"), InputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Input input
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property InputInput() As InputPort
                  Get
                        Return CType(MyBase.InputPorts("Input"), InputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Output output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OutputOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Output"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Feedback output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property FeedbackOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Feedback"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Runtime output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property RuntimeOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Runtime"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Number output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property NumberOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Number"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Out of service output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property OutOfServiceOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("OutOfService"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Fault output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property FaultOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Fault"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Dali fault output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property DaliFaultOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("DaliFault"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Priority output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property PriorityOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Priority"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Reliability output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property ReliabilityOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("Reliability"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' Dali reliability output
            ''' </summary>
            <Browsable(False)>
            Public ReadOnly Property DaliReliabilityOutput() As OutputPort
                  Get
                        Return CType(MyBase.OutputPorts("DaliReliability"), OutputPort)
                  End Get
            End Property

            ''' <summary>
            ''' The index property, necessary to link the shape and the resource
            ''' </summary>
            <DCCategory("Configuration")>
            Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
                  Get
                        ' The "Index" entry comes from CreateProperties, which must have run
                        ' before this cast.
                        Return CType(Me.Properties("Index"), LimitedResourceProperty)
                  End Get
            End Property

            ''' <summary>
            ''' The associated resource
            ''' </summary>
            <DCCategory("Configuration")>
            Public Property Index() As Int32 Implements ILimitedResource.Index
                  Get
                        Return CType(Me.IndexProperty.Value, Int32)
                  End Get
                  Set(ByVal Value As Int32)
                        Me.IndexProperty.Value = Value
                  End Set
            End Property

            ' Returns the type of resource handled by this shape

            <Browsable(False)>
            Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
                  Get
                        Return GetType(ShortStackLightOutputResource)
                  End Get
            End Property

            ''' <summary>
            ''' When true, the resource management (number max validation...) should be aplied
            ''' </summary>
            ''' <value></value>
            ''' <remarks></remarks>
            Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
                  Get
                        Return Me.m_ResourceManagementEnabled
                  End Get
                  Set(ByVal value As Boolean)
                        Me.m_ResourceManagementEnabled = value
                  End Set
            End Property

            ''' <summary>
            ''' Indicates if the resource creation is linked to the block creation (default value).
            ''' </summary>
            ''' <remarks></remarks>
            <Browsable(False)>
            Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
                  Get
                        Return False
                  End Get
            End Property

            ''' <summary>
            ''' Returns the shape current version
            ''' </summary>
            <Browsable(False)>
            Public Overrides ReadOnly Property Version() As String
                  Get
                        ' Compared against the stored version to decide whether
                        ' OnShapeVersionChanged has upgrade work to do.
                        Return "2"
                  End Get
            End Property

            ''' <summary>
            ''' Ports must exist before the formats are assigned by name below. The width is larger
            ''' than the hardware output's 120.
            ''' </summary>
            Public Sub New()
                  MyBase.New()

                  Me.CreatePorts()

                  MyBase.Width = 160

                  ' Ports are looked up by string here rather than through the typed accessors, so
                  ' these names must stay in step with CreatePorts.
                  Me.OutputPorts("Reliability").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
                  Me.OutputPorts("DaliReliability").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.DaliReliability")
                  Me.OutputPorts("Priority").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
                  Me.OutputPorts("OutOfService").Format = New BooleanFormat
                  Me.OutputPorts("Fault").Format = New BooleanFormat
                  Me.OutputPorts("DaliFault").Format = New BooleanFormat
                  ' Runtime is expressed in minutes, passing the unit value straight to
                  ' EngineeringUnitsFormat.
                  Me.OutputPorts("Runtime").Format = New EngineeringUnitsFormat(EngineeringUnits.Minutes)
            End Sub

            ''' <summary>
            ''' Rebuilds the ports only; formats are not reassigned on this path. Output and
            ''' Feedback get theirs later through UpdateContent.
            ''' </summary>
            Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
                  MyBase.New(info, context)

                  Me.CreatePorts()
            End Sub

            ''' <summary>
            ''' Input is created with True where the other inputs use False; the ports list and the
            ''' accessor names above must match exactly.
            ''' </summary>
            Private Sub CreatePorts()
                  InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 3))
                  InputPorts.Add(New InputPort(Me, "Function", PortType.Numeric, False, 5))
                  InputPorts.Add(New InputPort(Me, "DimmingDisabled", PortType.Numeric, False, 2))
                  InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 4))
                  OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Feedback", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Runtime", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "DaliFault", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "DaliReliability", PortType.Numeric))
                  OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric))

                  ' Unconnected Function, Trigger and DimmingDisabled inputs fall back to 5.0, 0.0
                  ' and 0.0 respectively.
                  Me.FunctionInput.DefaultValue = New DefaultValueInfo(5.0)
                  Me.TriggerInput.DefaultValue = New DefaultValueInfo(0.0)
                  Me.DimmingDisabledInput.DefaultValue = New DefaultValueInfo(0.0)

                  OutputOutput.SetIsPrimary(True)

                  NumberOutput.Visible = False
                  OutOfServiceOutput.Visible = False
                  FaultOutput.Visible = False
                  ReliabilityOutput.Visible = False
                  DaliFaultOutput.Visible = False
                  ' The DALI outputs start hidden and program-only; only UpdateContent clears that
                  ' flag, once the resource's output type is LightDALI.
                  DaliFaultOutput.SetProgramOnly(True)
                  DaliReliabilityOutput.Visible = False
                  DaliReliabilityOutput.SetProgramOnly(True)
                  PriorityOutput.Visible = False
                  ' Trigger is hidden by default, like most diagnostic outputs; Output, Feedback
                  ' and Runtime stay visible.
                  TriggerInput.Visible = False
            End Sub

            ''' <summary>
            ''' The base properties are created first, then "Index" is added and configured.
            ''' IndexProperty can only be read after the Add call.
            ''' </summary>
            Protected Overrides Sub CreateProperties()
                  MyBase.CreateProperties()

                  Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackLightOutputResource)))
                  ' Both flags are set on the freshly added property before the block is used, so
                  ' every new or deserialized block gets the same settings.
                  Me.IndexProperty.AutoAssign = False
                  Me.IndexProperty.AllowCustomBlockCopy = True
            End Sub

            ''' <summary>
            ''' The copy starts from the public constructor, which supplies ports and formats; the
            ''' base class then copies the shape properties.
            ''' </summary>
            Public Overrides Function Clone() As Shape
                  Dim copy As New ShortStackLightOutput()
                  MyBase.CopyShapeProperties(copy)
                  Return copy
            End Function

#Region " IResourceDrivenContent "

            Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
                  ' We want to release the resource, so call ReleaseResource
                  Me.IndexProperty.ReleaseResource()
                  ' The name is reset after the resource is released, so the block no longer
                  ' carries the released resource's name.
                  Me.ResetName()
            End Sub

            ''' <summary>
            ''' A Nothing resource leaves all ports as they are.
            ''' </summary>
            Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
                  If resource Is Nothing Then
                        Return
                  End If

                  ' Output and Feedback follow the resource's format, so they change whenever the
                  ' resource's format does.
                  Me.OutputPorts("Output").Format = resource.ResourceFormat
                  Me.OutputPorts("Feedback").Format = resource.ResourceFormat

                  ' DirectCast throws if the resource is not a ShortStackLightOutputResource.
                  Dim daliOutput As Boolean = DirectCast(resource, ShortStackLightOutputResource).OutputType.Value = Braretix.Gpl.Model.Configuration.Common.LightAndSunblindOutputType.LightDALI

                  ' For example, with OutputType LightDALI, daliOutput is True and both DALI ports
                  ' lose the program-only flag. Any other output type sets the flag on both again.
                  DaliFaultOutput.SetProgramOnly(Not daliOutput)
                  DaliReliabilityOutput.SetProgramOnly(Not daliOutput)
            End Sub

            ''' <summary>
            ''' Action to execute when the version is modified, to manage upgrade or downgrade.
            ''' </summary>
            ''' <param name="oldVersion">The version number before the modification of the version.</param>
            ''' <remarks></remarks>
            Protected Overrides Sub OnShapeVersionChanged(ByVal oldVersion As String)
                  ' The base handling runs first; the DALI port formats are then set only when
                  ' upgrading from version "1".
                  MyBase.OnShapeVersionChanged(oldVersion)

                  ' Version 1 shapes get the same BooleanFormat and DaliReliability enumeration
                  ' format that the public constructor assigns. Any other old version, such as
                  ' "2", leaves these formats unchanged.
                  If (oldVersion = "1") Then
                        Me.OutputPorts("DaliFault").Format = New BooleanFormat()
                        Me.OutputPorts("DaliReliability").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.DaliReliability")
                  End If
            End Sub

#End Region

      End Class

End Namespace
