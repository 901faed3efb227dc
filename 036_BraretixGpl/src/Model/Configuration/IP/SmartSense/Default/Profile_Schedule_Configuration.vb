' Describes one SmartSense schedule entry as a BLE group element with 24 named child values,
' together with the XML writer for the whole default SmartSense profile. InitializeProperties
' creates each child with a number from 0 to 23 and a default value. Every property fetches its
' child back by the same name, so the names added there and read here must stay in step. The
' writer gives ObjectToWrite the DefaultSmartSenseBLEProfile type, accepts only that type and its
' subclasses in CanWrite, and hands the base XML type-name resolver the assembly containing this
' code.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.SmartSense.Default
    ''' <summary>
    ''' Group element named Schedule. Its children exist only after InitializeProperties has run and
    ''' are reached through the typed properties below or through Elements by name.
    ''' </summary>
    <ObjectXmlWriter(GetType(BLEGroupElementXmlWriter))>
    Public Class DefaultSmartSenseBLEScheduleConfiguration
        Inherits BLEGroupElement

#Region "Public Properties"

        ''' <summary>
        ''' Index and Type are unsigned variable-size integers numbered 0 and 1, and both default to
        ''' 0.
        ''' </summary>
        Public ReadOnly Property Index As BLEUnsignedVariableIntValueElement
            Get
                Return Me.Elements.Value.Item("Index")
            End Get
        End Property

        Public ReadOnly Property Type As BLEUnsignedVariableIntValueElement
            Get
                Return Me.Elements.Value.Item("Type")
            End Get
        End Property

        ''' <summary>
        ''' Defaults to Single.NaN, like every floating-point limit here. NaN never equals anything,
        ''' itself included, so test for an unset limit with Single.IsNaN rather than with =.
        ''' </summary>
        Public ReadOnly Property SetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("SetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property SetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("SetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property Increment As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("Increment")
            End Get
        End Property

        ''' <summary>
        ''' The only signed integer in the group. Its default of -1 lies outside what the unsigned
        ''' children can hold.
        ''' </summary>
        Public ReadOnly Property Unit As BLESignedVariableIntValueElement
            Get
                Return Me.Elements.Value.Item("Unit")
            End Get
        End Property

        Public ReadOnly Property OccupancyFilter As BLEUnsignedVariableIntValueElement
            Get
                Return Me.Elements.Value.Item("OccupancyFilter")
            End Get
        End Property

        ''' <summary>
        ''' Number 7, a boolean defaulting to False; it is the one non-numeric child in the group.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As BLEBooleanValueElement
            Get
                Return Me.Elements.Value.Item("IsReadOnly")
            End Get
        End Property

        ''' <summary>
        ''' First of the sixteen mode-specific limits. Unlike the generic
        ''' SetpointLowLimit/SetpointHighLimit pair numbered 2 and 3, these are split by mode and by
        ''' heating or cooling.
        ''' </summary>
        Public ReadOnly Property OccupiedHeatingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("OccupiedHeatingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property OccupiedHeatingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("OccupiedHeatingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property OccupiedCoolingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("OccupiedCoolingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property OccupiedCoolingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("OccupiedCoolingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property UnoccupiedHeatingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("UnoccupiedHeatingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property UnoccupiedHeatingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("UnoccupiedHeatingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property UnoccupiedCoolingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("UnoccupiedCoolingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property UnoccupiedCoolingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("UnoccupiedCoolingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property BypassHeatingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("BypassHeatingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property BypassHeatingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("BypassHeatingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property BypassCoolingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("BypassCoolingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property BypassCoolingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("BypassCoolingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property StandbyHeatingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("StandbyHeatingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property StandbyHeatingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("StandbyHeatingSetpointHighLimit")
            End Get
        End Property

        Public ReadOnly Property StandbyCoolingSetpointLowLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("StandbyCoolingSetpointLowLimit")
            End Get
        End Property

        Public ReadOnly Property StandbyCoolingSetpointHighLimit As BLESingleFloatingPointValueElement
            Get
                Return Me.Elements.Value.Item("StandbyCoolingSetpointHighLimit")
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()
            ' The fixed name Schedule and the value 1 go to the base. The serialization
            ' constructor below passes info and context instead.
            MyBase.New("Schedule", 1)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Base setup runs first. The children are then added in number order from 0 to 23, and
        ''' Save runs only once all of them are present.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Elements.Value.Add(
                New BLEUnsignedVariableIntValueElement("Index", 0, 0))
            Me.Elements.Value.Add(
                New BLEUnsignedVariableIntValueElement("Type", 1, 0))
            ' Limits and Increment default to NaN rather than 0, so a value never set stays
            ' distinguishable from a real 0.0.
            Me.Elements.Value.Add(
                New BLESingleFloatingPointValueElement("SetpointLowLimit", 2, Single.NaN))
            Me.Elements.Value.Add(
                New BLESingleFloatingPointValueElement("SetpointHighLimit", 3, Single.NaN))
            Me.Elements.Value.Add(
                New BLESingleFloatingPointValueElement("Increment", 4, Single.NaN))
            Me.Elements.Value.Add(
                New BLESignedVariableIntValueElement("Unit", 5, -1))
            Me.Elements.Value.Add(
                New BLEUnsignedVariableIntValueElement("OccupancyFilter", 6, 0))
            Me.Elements.Value.Add(
                New BLEBooleanValueElement("IsReadOnly", 7, False))
            ' The limit numbers follow 8 + 4×mode + 2×cooling + high, with Occupied 0, Unoccupied
            ' 1, Bypass 2 and Standby 3. For example, Standby cooling high gives 8 + 12 + 2 + 1 =
            ' 23, and Bypass heating low gives 8 + 8 = 16.
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("OccupiedHeatingSetpointLowLimit", 8, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("OccupiedHeatingSetpointHighLimit", 9, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("OccupiedCoolingSetpointLowLimit", 10, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("OccupiedCoolingSetpointHighLimit", 11, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("UnoccupiedHeatingSetpointLowLimit", 12, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("UnoccupiedHeatingSetpointHighLimit", 13, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("UnoccupiedCoolingSetpointLowLimit", 14, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("UnoccupiedCoolingSetpointHighLimit", 15, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BypassHeatingSetpointLowLimit", 16, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BypassHeatingSetpointHighLimit", 17, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BypassCoolingSetpointLowLimit", 18, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BypassCoolingSetpointHighLimit", 19, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("StandbyHeatingSetpointLowLimit", 20, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("StandbyHeatingSetpointHighLimit", 21, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("StandbyCoolingSetpointLowLimit", 22, Single.NaN))
            Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("StandbyCoolingSetpointHighLimit", 23, Single.NaN))

            Me.Save()
        End Sub

#End Region
    End Class


    ''' <summary>
    ''' Declared beside the schedule element, but nothing in it refers to that element; it handles
    ''' the whole DefaultSmartSenseBLEProfile.
    ''' </summary>
    Public Class DefaultSmartSenseBLEProfileXmlWriter
        Inherits BLEProfileXmlWriter

        ''' <summary>
        ''' Shadows, not Overrides: code that holds this writer as a BLEProfileXmlWriter sees the
        ''' base property. The typed get and set here only pass the value through to the base.
        ''' </summary>
        Public Shadows Property ObjectToWrite As DefaultSmartSenseBLEProfile
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(Value As DefaultSmartSenseBLEProfile)
                MyBase.ObjectToWrite = Value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
            Get
                ' Two-argument If returns the base resolver when it is not Nothing and a new one
                ' otherwise, so target is never Nothing.
                Dim target As XmlTypeNameResolver = If(MyBase.DefaultXmlTypeNameResolver, New XmlTypeNameResolver())
                ' GetExecutingAssembly yields the assembly containing this writer.
                ' ReadFromAssembly is called again on every read of the property, not only once.
                target.ReadFromAssembly(System.Reflection.Assembly.GetExecutingAssembly())
                Return target
            End Get
        End Property

        ''' <summary>
        ''' IsAssignableFrom is true for DefaultSmartSenseBLEProfile and any subclass, and false for
        ''' Nothing or unrelated types. A base type of the profile also gives False, because the
        ''' test runs only from the profile toward objectType.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(DefaultSmartSenseBLEProfile).IsAssignableFrom(objectType)
        End Function

    End Class
End Namespace
