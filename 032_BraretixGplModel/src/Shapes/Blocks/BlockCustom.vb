Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon

Namespace Shapes.Blocks

  ''' <summary>
  ''' The collapse state is exposed twice, as Collapsed and as CollapsedProperty, so an implementer
  ''' has to keep them in step.
  ''' </summary>
  Public Interface ICollapsibleBlock
    Property Collapsed() As Boolean
    ReadOnly Property CollapsedProperty() As BooleanProperty
    Function CanCollapse() As Boolean
    Function GetCollapsedPort() As IPort
    Function GetCollapsedPortText() As String
  End Interface

  Public Interface IExcludedInputPorts
    Property ListOfExcludedInputPorts() As PortCollection
  End Interface

  ''' <summary>
  ''' Every persistent-value block is also an ISelfResourceManageable and so an IResourceUser.
  ''' PersistentValueIndex is read-only here but settable on IOutputPort.
  ''' </summary>
  Public Interface IPersistentValue
    Inherits ISelfResourceManageable
    Property Persist() As Boolean
    ReadOnly Property PersistentValueIndex() As Integer

  End Interface

  Public Interface ILimitedResource

    ''' <summary>
    '''   Zero based index of the resource
    ''' </summary>
    Property Index() As Integer

    ReadOnly Property IndexProperty() As LimitedResourceProperty

    ''' <summary>
    ''' The resource kind is given as a System.Type rather than as a ResourceId value.
    ''' </summary>
    ReadOnly Property ResourceType() As Type

  End Interface

  Public Interface IEnumeratedConstant
    Property Format() As PortFormat
  End Interface

  Public Interface ISelfResourceManageable
    Inherits Braretix.Gpl.Model.Configuration.IResourceUser

    Property ResourceManagementEnabled As Boolean

  End Interface

  ''' <summary>
  ''' Visible and Format are the only settable members. As an INotifyPropertyChanged, a port is
  ''' expected to raise PropertyChanged when they change.
  ''' </summary>
  Public Interface IPort
    Inherits INotifyPropertyChanged

#Region "Properties"

    ReadOnly Property Block() As Block
    ReadOnly Property Name() As String
    ReadOnly Property DisplayName() As String
    Property Visible As Boolean
    ReadOnly Property ConfiguredVisibility As Boolean
    ReadOnly Property MustBeConnected() As Boolean
    ReadOnly Property Type() As PortType
    ReadOnly Property ProgramOnly() As Boolean
    Property Format() As PortFormat
    ReadOnly Property IsPrimary() As Boolean
    ReadOnly Property Configuration() As PortConfiguration
    ''' <summary> Id of the device point a port stands for, or -1 when the port is found by its name. </summary>
    ReadOnly Property DisambiguationIndex() As Integer

#End Region

    ''' <summary>
    ''' Copy the port up to the given block. Do not maintain link.
    ''' </summary>
    ''' <param name="block">block to transfer the new Iport</param>
    ''' <returns>The transfered port</returns>
    Function CopyTo(ByVal block As Block) As IPort

    ''' <summary>
    ''' Creates an exact copy of the Port.
    ''' </summary>
    ''' <returns>New port, copy of the original one</returns>
    Function Clone() As IPort

    ''' <summary>
    ''' Determines whether this port is configured or not (for config tool naming panel)
    ''' </summary>
    Function HasConfiguration() As Boolean

  End Interface

  Public Interface IPortCustomDisplayNameProvider

    ''' <summary>
    ''' Gets the custom name for a specific port.
    ''' </summary>
    ''' <param name="port">port who needs a custom display name</param>
    ''' <returns>the custom naming or nothing</returns>
    ''' <remarks>
    ''' in many case, port name is also used to identify the physical property mapped.
    ''' You may change the display name in this case without corrupting the system
    ''' </remarks>
    Function GetPortCustomDisplayName(ByVal port As IPort) As String

  End Interface


  Public Interface IReferenceObject
    ''' <summary>
    ''' The result is typed Object, so callers must cast it themselves.
    ''' </summary>
    Function GetReferenceObject() As Object
  End Interface

  Public Interface IDebuggerEventsListener
    ''' <summary>
    ''' Both notifications pass the platform being debugged, so a listener serving several platforms
    ''' can tell sessions apart.
    ''' </summary>
    Sub NotifyDebugStarted(ByVal platform As Braretix.Gpl.Model.Platforms.Platform)
    Sub NotifyDebugStopped(ByVal platform As Braretix.Gpl.Model.Platforms.Platform)
  End Interface

  ''' <summary>
  ''' Every resource-driven block is also an IDynamicIOBlock and must answer UseDynamicPortCreation.
  ''' </summary>
  Public Interface IResourceDrivenContent
    Inherits IDynamicIOBlock
    Sub UpdateContent(resource As Braretix.Gpl.Model.Configuration.ConfigurableResource)
    Sub DeattachFromResource(resource As Braretix.Gpl.Model.Configuration.ConfigurableResource)
  End Interface

  Public Interface IDynamicIOBlock

    ReadOnly Property UseDynamicPortCreation() As Boolean

  End Interface

  ''' <summary>
  ''' ISingleInput and ISingleOutput both declare DisplayText; a class implementing both can bind
  ''' one property to both in a single Implements clause.
  ''' </summary>
  Public Interface ISingleInput

    ReadOnly Property Input() As IInputPort
    ReadOnly Property DisplayText() As String

  End Interface

  Public Interface ISingleOutput

    ReadOnly Property Output() As IOutputPort
    ReadOnly Property DisplayText() As String

  End Interface

  Public Interface IMeasurementConvertible
    Property MeasurementSystem As MeasurementSystem
  End Interface

  ''' <summary>
  ''' This interface adds only TextFormat on top of ISingleInput.
  ''' </summary>
  Public Interface IFormattedSingleInput
    Inherits ISingleInput
    ReadOnly Property TextFormat() As String
  End Interface

  Public Interface IFormattedSingleOutput
    Inherits ISingleOutput
    ReadOnly Property TextFormat() As String
  End Interface

End Namespace
