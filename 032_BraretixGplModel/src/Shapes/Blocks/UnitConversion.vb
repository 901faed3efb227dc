' Defines two serializable block shapes: a math block that holds unit-conversion settings, and a
' generic timer block whose Number input is wired as a dependency of its other ports. Each block
' builds its ports in both the normal and the deserialization constructor, so both creation paths
' end with the same port names. UnitConversion stores each setting in its Properties collection.
' It exposes each setting twice: once as a hidden typed property object and once as a
' designer-visible wrapper that reads and writes that object's Value. Clone in each class starts
' from a fresh parameterless instance and then applies CopyShapeProperties.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock
Imports NLog
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks

    ''' <summary>
    ''' This block declares only ports and unit settings; no conversion arithmetic appears in this
    ''' class.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Debug")>
    <ContextualHelp(151)>
    Public Class UnitConversion

        Inherits Block

        ''' <summary>
        ''' Returns a fixed string, so every UnitConversion instance reports the same programmatic
        ''' name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Unit Conversion"
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FromUnitProperty() As IntegerProperty
            Get
                ' The key "FromUnit" must match the name registered in CreateProperties, and
                ' DirectCast throws InvalidCastException if the stored entry is not an
                ' IntegerProperty.
                Return DirectCast(Properties("FromUnit"), IntegerProperty)
            End Get
        End Property

        <DCDescription("The units of the value to convert.")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(GetType(EngineeringUnits), "NoUnits")>
        Public Property FromUnit() As EngineeringUnits
            Get
                ' Reads the shared property object on each call, so the wrapper holds no separate
                ' copy of the unit.
                Return CType(FromUnitProperty.Value, EngineeringUnits)
            End Get
            Set(ByVal value As EngineeringUnits)
                ' Writes the enum into the integer-backed property, so the designer value and the
                ' value in Properties stay the same.
                FromUnitProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property ToUnitProperty() As IntegerProperty
            Get
                ' Looks up "ToUnit" by the name used in CreateProperties; a renamed key there
                ' would make this cast fail.
                Return DirectCast(Properties("ToUnit"), IntegerProperty)
            End Get
        End Property

        <DCDescription("The units of the converted value.")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(GetType(EngineeringUnits), "NoUnits")>
        Public Property ToUnit() As EngineeringUnits
            Get
                Return CType(ToUnitProperty.Value, EngineeringUnits)
            End Get
            Set(ByVal value As EngineeringUnits)
                ToUnitProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property AutoSelectFromProperty() As BooleanProperty
            Get
                ' The key must match the "AutoSelectFrom" entry added in CreateProperties.
                Return DirectCast(Properties("AutoSelectFrom"), BooleanProperty)
            End Get
        End Property

        <DCDescription("Whether to auto select the FromUnits using the current measurement system and the default unit for the group.")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(False)>
        Public Property AutoSelectFrom() As Boolean
            Get
                ' Converts the stored Value back to Boolean each time it is read.
                Return CType(AutoSelectFromProperty.Value, Boolean)
            End Get
            Set(ByVal value As Boolean)
                AutoSelectFromProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property AutoSelectToProperty() As BooleanProperty
            Get
                ' The key must match the "AutoSelectTo" entry added in CreateProperties.
                Return DirectCast(Properties("AutoSelectTo"), BooleanProperty)
            End Get
        End Property

        <DCDescription("Whether to auto select the ToUnits using the current measurement system and the default unit for the group.")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(False)>
        Public Property AutoSelectTo() As Boolean
            Get
                ' Like AutoSelectFrom, this flag is only stored here and is not read anywhere else
                ' in this class.
                Return CType(AutoSelectToProperty.Value, Boolean)
            End Get
            Set(ByVal value As Boolean)
                AutoSelectToProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Ports are added in both constructors; the deserialization path adds them after the base
        ''' constructor has run.
        ''' </summary>
        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' Builds the same two ports as Sub New, so a deserialized block has the same "Input"
            ' and "Output" names that a newly created one has.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()

            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            ' The port names "Input" and "Output" are the names other code uses to find these
            ' ports.
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

        End Sub

        Protected Overrides Sub CreateProperties()

            ' Units are stored as integers. The getters cast them back with CType, which accepts
            ' any integer, including ones that are not defined EngineeringUnits members.
            Properties.Add(New IntegerProperty("FromUnit", 95, 95))
            ' Both units start from the same integer, so the From and To units are equal until one
            ' of them is set.
            Properties.Add(New IntegerProperty("ToUnit", 95, 95))
            Properties.Add(New BooleanProperty("AutoSelectFrom", False, False))
            ' Both auto-select flags start as False, which matches their DefaultValue attributes.
            Properties.Add(New BooleanProperty("AutoSelectTo", False, False))

        End Sub

        Public Overrides Function Clone() As Shape
            ' The parameterless constructor already builds the ports, so the copy gets new ports
            ' of its own rather than sharing this block's ports.
            Dim copie As New UnitConversion

            ' The settings held in Properties reach the copy only through this call.
            CopyShapeProperties(copie)

            Return copie
        End Function


    End Class

    ''' <summary>
    ''' This block only declares ports and their dependency configuration; it has no properties of
    ''' its own.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Debug")>
    Public Class GenericInternalTimer

        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Internal Timer"
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property InputInput() As InputPort
            Get
                ' The name lookups in these accessors work only after CreatePorts has added the
                ' ports under these exact names.
                Return CType(InputPorts("Input"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberInput() As InputPort
            Get
                Return CType(InputPorts("Number"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutputOutput() As OutputPort
            Get
                Return CType(OutputPorts("Output"), OutputPort)
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        Public Sub New()
            CreatePorts()
            ' Width is set only on this path. A deserialized block skips this line, and a clone
            ' starts at 156 before CopyShapeProperties is applied.
            Me.Width = 156
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Repeats the same port wiring as Sub New, so the dependency setup is identical on
            ' both paths.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Number must be added before Input and Output are configured, because NumberInput
            ' looks it up by name below.
            Me.InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False))

            ' This is the only output port, so it is the one the loop below reaches.
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

            ' Number is marked dependency-only with an offset of -1, and Input and every output
            ' list it as an input dependency.
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            ' Both configuration casts assume that Number's Configuration is an
            ' InputPortConfiguration; any other type throws at this point.
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
            ' Input's own dependency list now contains Number.
            InputInput.Configuration.InputDependencies.Add(NumberInput)
            ' Only outputs that exist at this point receive the dependency on Number.
            For Each p As OutputPort In OutputPorts
                ' With only the Output port present, this loop adds the dependency on Number
                ' exactly once.
                p.Configuration.InputDependencies.Add(NumberInput)
            Next
        End Sub

        Public Overrides Function Clone() As Shape
            Dim copie As New GenericInternalTimer
            ' As in UnitConversion, the copy's ports come from its constructor, and its shared
            ' shape settings come from this call.
            CopyShapeProperties(copie)
            Return copie
        End Function

    End Class

End Namespace
