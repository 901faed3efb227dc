' Models a ShortStack timer as a diagram block bound to one limited ShortStackTimerResource,
' selected by the "Index" property. It has three inputs and two outputs. The assigned resource
' holds the timer's settings: time base, direction, the persist flag and the persistent value
' index. The Persist and PersistentValueIndex members read and write those settings through the
' resource, and UpdateContent derives the unit format of the Output port from the resource's time
' base.
Namespace Shapes.Blocks.ShortStack
  ''' <summary>
  ''' ShortStack Timer Block
  ''' </summary>
  <System.Serializable()> _
  <SinglePlatformRequirement("ShortStack")> _
  <ContextualHelp(616)> _
  Public Class ShortStackTimer
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IPersistentValue
    Implements IResourceDrivenContent

#Region "Declarations"

    ''' <summary>
    ''' Not stored with the block. Each constructor, including the deserialization one, starts it at
    ''' True.
    ''' </summary>
    <NonSerialized()> _
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Uses the resource's display name only when the block sits in a document and has a resource
    ''' assigned. Otherwise it shows the generic name of the timer resource type.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        If Me.Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackTimerResource).GetDefaultNameToDisplay
        Else
          Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.ShortStack.ShortStackTimerResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("Timer")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Time
      End Get
    End Property

    ''' <summary>
    ''' Shadows the base member and returns the "Index" property created in CreateProperties. Index
    ''' below reads and writes its value.
    ''' </summary>
    Public Shadows ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return CType(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Shadows Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return CType(IndexProperty.Value, Integer)
      End Get

      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(Configuration.ShortStack.ShortStackTimerResource)
      End Get
    End Property

    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return Me.m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        Me.m_ResourceManagementEnabled = value
      End Set
    End Property

#Region "InputPorts"

    ''' <summary>
    ''' InitValue input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property InitValueInput() As InputPort
      Get
        Return CType(InputPorts("InitValue"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' Reset input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property ResetInput() As InputPort
      Get
        Return CType(InputPorts("Reset"), InputPort)
      End Get
    End Property

    ''' <summary>
    ''' Input input port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property InputInput() As InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property
#End Region

#Region "OutputPorts"

    ''' <summary>
    ''' Output output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutputOutput() As OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' Number output port
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumberOutput() As OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Reports 0 while no resource is assigned. Otherwise it returns the index held by the
    ''' resource.
    ''' </summary>
    Friend ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
      Get
        If IndexProperty.Resource Is Nothing Then
          Return 0
        Else
          Return CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackTimerResource).PersistentValueIndex
        End If
      End Get
    End Property

    ''' <summary>
    ''' The value lives on the resource, not on the block. Without a resource, reads give False and
    ''' writes are ignored.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False)> _
    <System.ComponentModel.Browsable(False)> _
    <CompilationTrigger()> _
    Public Property Persist() As Boolean Implements IPersistentValue.Persist
      Get
        If IndexProperty.Resource Is Nothing Then
          Return False
        Else
          Return CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackTimerResource).Persist.Value
        End If
      End Get

      Set(ByVal value As Boolean)
        If IndexProperty.Resource IsNot Nothing Then
          Dim oResource As Configuration.ShortStack.ShortStackTimerResource = CType(IndexProperty.Resource, Configuration.ShortStack.ShortStackTimerResource)
          If oResource.Persist.Value <> value Then
            ' The event args are built before the assignment so they carry the old value. For
            ' example, changing False to True raises one event with old False and new True, and
            ' setting True again raises nothing because of the check above.
            Dim oEvent As New PropertyChangedEventArgs(Me, "Persist", oResource.Persist.Value, value)
            oResource.Persist.Value = value
            OnPropertyChanged(oEvent)
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' Combines the enum descriptions of the time base and the direction as "base / direction". The
    ''' cast of a missing resource yields Nothing, so that case falls back to the base text.
    ''' </summary>
    Public Overrides ReadOnly Property ExtraInformation() As String
      Get
        Dim oResource As Configuration.ShortStack.ShortStackTimerResource = CType(Me.IndexProperty.Resource, Configuration.ShortStack.ShortStackTimerResource)
        If oResource IsNot Nothing Then
          Dim sDirection As String = Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(Configuration.ShortStack.TimerDirection), oResource.Direction.Value)
          Dim sBase As String = Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(Configuration.ShortStack.TimerBaseTime), oResource.TimeBase.Value)
          Return String.Format("{0} / {1}", sBase, sDirection)
        End If
        Return MyBase.ExtraInformation
      End Get
    End Property

    Private ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return False
      End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
      CreatePorts()
    End Sub

#Region "Serialization"

    ''' <summary>
    ''' deserialization constructor
    ''' </summary>
    ''' <param name="info">serialization info</param>
    ''' <param name="context">context</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

#End Region

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Create properties
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      Me.Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.ShortStack.ShortStackTimerResource)))
    End Sub

    ''' <summary>
    ''' Create ports
    ''' </summary>
    Private Sub CreatePorts()
      ' Input is added first but carries 3 as its last argument, while InitValue and Reset carry 1
      ' and 2. That argument therefore does not follow the order in which the ports are added.
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "InitValue", PortType.Numeric, False, 1))
      InputPorts.Add(New InputPort(Me, "Reset", PortType.Numeric, False, 2))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      ' Output is marked as the primary output. Number and InitValue are hidden, so by default the
      ' block shows Input, Reset and Output.
      OutputOutput.SetIsPrimary(True)

      Me.InitValueInput.Visible = False
      Me.NumberOutput.Visible = False

      ' InitValue defaults to 0. The DefaultValueInfo must exist before Reset can be added to its
      ' ConditionalLinkedPorts.
      InitValueInput.DefaultValue = New DefaultValueInfo(0)
      InitValueInput.DefaultValue.ConditionalLinkedPorts.Add(ResetInput)
    End Sub

    ''' <summary>
    ''' Create clone of shape
    ''' </summary>
    ''' <returns>clone</returns>
    Public Overrides Function Clone() As Shape
      Dim oShape As New ShortStackTimer
      CopyShapeProperties(oShape)
      Return oShape
    End Function

    Private Sub DeattachFromResource(ByVal resource As Braretix.Gpl.Model.Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

    End Sub

    ''' <summary>
    ''' The public constructor sets no format, so the Output format comes only from this method.
    ''' </summary>
    Private Sub UpdateContent(ByVal resource As Braretix.Gpl.Model.Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      If resource Is Nothing Then
        Exit Sub
      End If

      Dim oResource As Configuration.ShortStack.ShortStackTimerResource = CType(resource, Configuration.ShortStack.ShortStackTimerResource)
      ' only update if we are not in a process of changing platform
      If Me.Project Is Nothing OrElse Not Me.Project.ChangingDevicePlatform OrElse Me.OutputOutput.Format Is Nothing Then
        ' Maps the time base to the unit of Output. For example, Minutes gives
        ' EngineeringUnits.Minute. A time base outside the four listed values leaves the format as
        ' it was.
        Select Case oResource.TimeBase.Value
          Case Braretix.Gpl.Model.Configuration.ShortStack.TimerBaseTime.Seconds
            OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Second)
          Case Braretix.Gpl.Model.Configuration.ShortStack.TimerBaseTime.Minutes
            OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Minute)
          Case Braretix.Gpl.Model.Configuration.ShortStack.TimerBaseTime.Hours
            OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Hour)
          Case Braretix.Gpl.Model.Configuration.ShortStack.TimerBaseTime.Days
            OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Day)
        End Select
      End If
    End Sub

#End Region

  End Class
End Namespace
