Imports Braretix.Network.Data

Namespace Shapes.Blocks
    ''' <summary>
    ''' Input configuration that adds the dependency flags to the shared unit conversion and
    ''' dependency list.
    ''' </summary>
    Public Class InputPortConfiguration
        Inherits PortConfiguration

        ''' <summary>
        ''' Initializes a new instance of the <see cref="InputPortConfiguration"/> class.
        ''' </summary>
        Public Sub New(ByVal port As IPort)
            MyBase.New(port)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="InputPortConfiguration"/> class.
        ''' </summary>
        Protected Sub New(ByVal unitConversion As PortConversionInfo)
            ' Used by Clone. Port stays Nothing for instances built this way.
            MyBase.New(unitConversion)
        End Sub

#Region "Public Properties"

        Private m_DependencyOnly As Boolean
        Public Property DependencyOnly() As Boolean
            Get
                Return m_DependencyOnly
            End Get
            Set(ByVal value As Boolean)
                m_DependencyOnly = value
            End Set
        End Property

        Private m_DependencyOffsetValue As Integer
        Public Property DependencyOffsetValue() As Integer
            Get
                Return m_DependencyOffsetValue
            End Get
            Set(ByVal value As Integer)
                m_DependencyOffsetValue = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Looks up the InputDependencies collections to see if there is an active connected port that should have a dependency on this port,
        ''' but does not yet have the block to use this block as a dependency.  This is a second-level dependency.
        ''' </summary>
        ''' <returns><c>True</c> if there is at least one connected port that should have a dependency on this port, but does not it does.</returns>
        ''' <remarks>
        ''' This is a check needed to circumvent the condition for which the block could not be deleted since adding the dependency formula to the referencing block before removing the dependency from the port.
        ''' When deleting the block, the routines first has to delete all port-dependencies from all blocks. This cause a cascade effect which will delete all 2nd level dependencies too.
        ''' </remarks>
        Public Function HasDependencyConnected() As Boolean
            ' search the input dependencies in first level deep
            For Each inputPort As IInputPort In Me.Port.Block.InputPorts
                ' Ports without a configuration are skipped. The first physically connected input
                ' of the same block that lists this port as a dependency ends the search with
                ' True.
                If inputPort.HasConfiguration AndAlso inputPort.Configuration.HasDependencies AndAlso inputPort.Configuration.InputDependencies.Contains(Me.Port) AndAlso inputPort.IsConnectedPhysically Then
                    'yes, we have a dep
                    Return True
                End If
            Next
            'should input port depend on at least one connected output port (of the same block)
            For Each outputPort As IOutputPort In Me.Port.Block.OutputPorts
                If outputPort.HasConfiguration AndAlso outputPort.Configuration.HasDependencies AndAlso outputPort.Configuration.InputDependencies.Contains(Me.Port) AndAlso outputPort.IsConnectedPhysically Then
                    'yes, we have a dep
                    Return True
                End If
            Next
            Return False
        End Function

        Public Overrides Function Clone() As PortConfiguration
            ' The unit conversion is cloned, but the dependency ports are added by reference and
            ' are shared with this configuration.
            Dim conf As New InputPortConfiguration(UnitConversion.Clone)
            conf.DependencyOffsetValue = DependencyOffsetValue
            conf.DependencyOnly = DependencyOnly
            ' Checking first avoids calling the lazy getter on this instance, which would create
            ' an empty collection.
            If HasDependencies() Then
                conf.InputDependencies.AddRange(InputDependencies)
            End If
            Return conf
        End Function

#End Region
    End Class

    Public Class OutputPortConfiguration
        Inherits PortConfiguration

        ''' <summary>
        '''     Initializes a new instance of the <see cref="OutputPortConfiguration" /> class.
        ''' </summary>
        Public Sub New(ByVal port As IPort)
            MyBase.New(port)
        End Sub

        ''' <summary>
        '''     Initializes a new instance of the <see cref="OutputPortConfiguration" /> class.
        ''' </summary>
        Protected Sub New(ByVal unitConversion As PortUnitConversionInfo)
            MyBase.New(unitConversion)
        End Sub

#Region "Methods"

        Public Overrides Function Clone() As PortConfiguration
            ' CType needs the conversion to be a PortUnitConversionInfo. Any other
            ' PortConversionInfo type throws InvalidCastException.
            Dim conf As New OutputPortConfiguration(CType(UnitConversion.Clone, PortUnitConversionInfo))
            If HasDependencies() Then
                conf.InputDependencies.AddRange(InputDependencies)
            End If
            Return conf
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Base for port settings: the unit conversion, the ports this one depends on, and the owning
    ''' port. Only the port constructor sets Port.
    ''' </summary>
    Public MustInherit Class PortConfiguration
        Implements ICloneable

        Private m_UnitConversion As PortConversionInfo
        Private m_InputDependencies As PortCollection
        Private m_Port As IPort

#Region "Public Properties"

        Public Property UnitConversion() As PortConversionInfo
            Get
                Return m_UnitConversion
            End Get
            Set(ByVal value As PortConversionInfo)
                m_UnitConversion = value
            End Set
        End Property

        ''' <summary>
        ''' Created on first read. HasDependencies reads the field directly so that it never creates
        ''' the collection.
        ''' </summary>
        Public ReadOnly Property InputDependencies() As PortCollection
            Get
                If m_InputDependencies Is Nothing Then
                    m_InputDependencies = New PortCollection(True)
                End If
                Return m_InputDependencies
            End Get
        End Property

        Public ReadOnly Property Port() As IPort
            Get
                Return m_Port
            End Get
        End Property

#End Region

#Region "Constructor"

        Protected Sub New(ByVal port As IPort)
            m_Port = port
        End Sub

        Protected Sub New(ByVal unitConversion As PortConversionInfo)
            m_UnitConversion = unitConversion
        End Sub

#End Region

#Region "Public Methods"

        Public Function HasDependencies() As Boolean
            ' False both when the collection was never created and when it is empty.
            Return Not (m_InputDependencies Is Nothing) AndAlso m_InputDependencies.Count > 0
        End Function

#End Region

#Region "Interface Implementations"

        ''' <summary>
        ''' Routes ICloneable to the typed Clone so that both give the same result.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Public MustOverride Function Clone() As PortConfiguration

#End Region
    End Class

    ''' <summary>
    ''' Converts a value from SourceUnit to TargetUnit. An auto flag makes that side follow the
    ''' project's measurement system.
    ''' </summary>
    Public Class PortUnitConversionInfo
        Inherits PortConversionInfo

#Region "Public Properties"

        Public Property SourceUnit() As Units.Unit

        Public Property TargetUnit() As Units.Unit

        Public Property AutoSelectSource() As Boolean

        Public Property AutoSelectTarget() As Boolean

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(ByVal sourceUnit As Units.Unit, ByVal targetUnit As Units.Unit, ByVal autoSelectSource As Boolean, ByVal autoSelectTarget As Boolean)
            Me.SourceUnit = sourceUnit
            Me.TargetUnit = targetUnit
            Me.AutoSelectSource = autoSelectSource
            Me.AutoSelectTarget = autoSelectTarget
        End Sub

        Public Sub New(ByVal sourceUnit As Braretix.Network.Data.Units.EngineeringUnits, ByVal targetUnit As Braretix.Network.Data.Units.EngineeringUnits, ByVal autoSelectSource As Boolean, ByVal autoSelectTarget As Boolean)
            Me.SourceUnit = Units.UnitsManager.GetUnit(sourceUnit)
            Me.TargetUnit = Units.UnitsManager.GetUnit(targetUnit)
            Me.AutoSelectSource = autoSelectSource
            Me.AutoSelectTarget = autoSelectTarget
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' When either unit is missing, the multiplier is 1 and no conversion happens. Otherwise it
        ''' is source scale divided by target scale: a source scale of 1 and a target scale of 0.5
        ''' give 2.
        ''' </summary>
        Public Overrides Function GetConversionMultiplier(ByVal project As Project) As Double
            If SourceUnit Is Nothing OrElse TargetUnit Is Nothing Then
                Return 1
            End If
            ' The auto-selected units are written back. After this call the properties report the
            ' project's base units instead of the ones set earlier.
            SourceUnit = AutoSelectUnit(project.MeasurementSystem, SourceUnit, AutoSelectSource)
            TargetUnit = AutoSelectUnit(project.MeasurementSystem, TargetUnit, AutoSelectTarget)
            Return SourceUnit.Scale / TargetUnit.Scale
        End Function

        ''' <summary>
        ''' Gets the offset that should be added after the conversion has been done, expressed in the <b>target</b> unit. This is used when converting
        ''' the value retrieved from the node by this input. <seealso cref="GetConversionMultiplier"/> for more information.
        ''' </summary>
        ''' <param name="project">The project, used to retrieve the measurement system</param>
        Public Overrides Function GetConversionOffset(ByVal project As Project) As Double
            If SourceUnit Is Nothing OrElse TargetUnit Is Nothing Then
                Return 0
            End If
            SourceUnit = AutoSelectUnit(project.MeasurementSystem, SourceUnit, AutoSelectSource)
            TargetUnit = AutoSelectUnit(project.MeasurementSystem, TargetUnit, AutoSelectTarget)
            ' Example: source offset 10, target offset 4 and target scale 2 give (10 - 4) / 2 = 3,
            ' added after multiplying.
            Return (SourceUnit.Offset - TargetUnit.Offset) / TargetUnit.Scale
        End Function

        ''' <summary>
        ''' The unit changes only when auto is set and the group defines a base unit for the system.
        ''' Any system other than UnitedStates picks the SI base unit.
        ''' </summary>
        Private Function AutoSelectUnit(ByVal system As MeasurementSystem, ByVal unit As Units.Unit, ByVal auto As Boolean) As Units.Unit
            If auto Then

                If system = MeasurementSystem.US Then
                    If unit.Group.BaseUsUnit IsNot Nothing Then
                        Return unit.Group.BaseUsUnit
                    End If
                Else
                    If unit.Group.BaseSiUnit IsNot Nothing Then
                        Return unit.Group.BaseSiUnit
                    End If
                End If
            End If
            Return unit
        End Function

        ''' <summary>
        ''' Only Metric selects the SI base unit here. Every other system selects the US base unit.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            If AutoSelectSource AndAlso SourceUnit IsNot Nothing Then
                If newSystem = MeasurementSystem.Metric Then
                    SourceUnit = If(SourceUnit.Group.BaseSiUnit, SourceUnit)
                Else
                    SourceUnit = If(SourceUnit.Group.BaseUsUnit, SourceUnit)
                End If
            End If

            If AutoSelectTarget AndAlso TargetUnit IsNot Nothing Then
                If newSystem = MeasurementSystem.Metric Then
                    TargetUnit = If(TargetUnit.Group.BaseSiUnit, TargetUnit)
                Else
                    TargetUnit = If(TargetUnit.Group.BaseUsUnit, TargetUnit)
                End If
            End If
        End Sub

        Public Overrides Function Clone() As PortConversionInfo
            ' The clone refers to the same Unit objects.
            Return New PortUnitConversionInfo(SourceUnit, TargetUnit, AutoSelectSource, AutoSelectTarget)
        End Function

#End Region
    End Class

    ''' <summary>
    ''' A default value together with the rule that decides when it applies.
    ''' </summary>
    Public Class DefaultValueInfo
        Implements ICloneable

        Private m_Value As Double

        ''' <summary>
        ''' The default value to use.
        ''' </summary>
        Public Property Value() As Double
            Get
                Return m_Value
            End Get
            Set(ByVal value As Double)
                m_Value = value
            End Set
        End Property

        Private m_ConditionalLinkedPorts As List(Of IPort)

        ''' <summary>
        ''' Gets the list of ports that should be linked to this one before the default value is used.
        ''' </summary>
        Public ReadOnly Property ConditionalLinkedPorts() As List(Of IPort)
            Get
                If m_ConditionalLinkedPorts Is Nothing Then
                    m_ConditionalLinkedPorts = New List(Of IPort)
                End If
                Return m_ConditionalLinkedPorts
            End Get
        End Property

        Private m_IsActiveCallback As ConditionalDefaultValueActiveCallback

        ''' <summary>
        ''' Gets or sets the callback to invoke if the <see cref="Mode"/> is <see cref="ConditionalDefaultValueMode.UseCallback"/>
        ''' </summary>
        Public Property IsActiveCallback() As ConditionalDefaultValueActiveCallback
            Get
                Return m_IsActiveCallback
            End Get
            Set(ByVal value As ConditionalDefaultValueActiveCallback)
                m_IsActiveCallback = value
            End Set
        End Property

        Private m_Mode As ConditionalDefaultValueMode

        ''' <summary>
        ''' Gets or sets how to handle the link of <see cref="ConditionalLinkedPorts"/>
        ''' </summary>
        Public Property Mode() As ConditionalDefaultValueMode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As ConditionalDefaultValueMode)
                m_Mode = value
            End Set
        End Property

        Public Sub New(ByVal value As Double)
            ' At least one linked port is the default mode.
            m_Mode = ConditionalDefaultValueMode.ActiveWhenAtLeastOneLinked
            m_Value = value
        End Sub

        Public Sub New()
            Me.New(0)
        End Sub

        ''' <summary>
        ''' With no linked ports, the default is always active whatever the mode. Ports that are
        ''' neither input nor output are ignored by both loops. UseCallback without a callback, and
        ''' any other mode, give False.
        ''' </summary>
        Public Function IsActive() As Boolean
            If m_ConditionalLinkedPorts Is Nothing OrElse m_ConditionalLinkedPorts.Count = 0 Then
                Return True
            End If
            Select Case Me.Mode
                Case ConditionalDefaultValueMode.ActiveWhenAllLinked
                    For Each port As IPort In m_ConditionalLinkedPorts
                        If TypeOf port Is IInputPort AndAlso Not DirectCast(port, IInputPort).IsConnectedPhysically Then
                            Return False
                        End If
                        If TypeOf port Is IOutputPort AndAlso Not DirectCast(port, IOutputPort).IsConnectedPhysically Then
                            Return False
                        End If
                    Next
                    Return True
                Case ConditionalDefaultValueMode.ActiveWhenAtLeastOneLinked
                    For Each port As IPort In m_ConditionalLinkedPorts
                        If TypeOf port Is IInputPort AndAlso DirectCast(port, IInputPort).IsConnectedPhysically Then
                            Return True
                        End If
                        If TypeOf port Is IOutputPort AndAlso DirectCast(port, IOutputPort).IsConnectedPhysically Then
                            Return True
                        End If
                    Next
                    Return False
                Case ConditionalDefaultValueMode.UseCallback
                    If m_IsActiveCallback Is Nothing Then
                        Return False
                    End If
                    Return m_IsActiveCallback()
            End Select
            Return False
        End Function

        Public Function Clone() As DefaultValueInfo
            ' The list is new, but the ports and the callback delegate are shared. Reading the
            ' source list through the property creates an empty list on this instance, which
            ' IsActive treats like no list.
            Dim dv As New DefaultValueInfo
            dv.ConditionalLinkedPorts.AddRange(Me.ConditionalLinkedPorts)
            dv.IsActiveCallback = Me.IsActiveCallback
            dv.Mode = Me.Mode
            dv.Value = Me.Value
            Return dv
        End Function

        Private Function Clone_NoGenerics() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function
    End Class

End Namespace
