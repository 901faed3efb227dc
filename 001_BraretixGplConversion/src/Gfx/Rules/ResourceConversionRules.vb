' Defines resource conversion rules, built from XML rule nodes, that convert unit-bearing values
' of configuration resources when the project's measurement system must change. The value rule
' converts named value paths through Units.ChangeValue. The hardware-input rule picks the unit of
' thermistor inputs per platform and converts lookup-table outputs. The PID rule finds the PID
' block that uses a resource and converts its proportional band in the unit of the sensor wired to
' that block. The SmartVue rule converts default values and formats of value registers in named
' register lists, and every "must this unit change" decision goes through
' Units.MeasurementSystemNeedChange against the context.
Imports Braretix.Shared.Rules
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Conversion.Attributes
Imports Braretix.Gpl.Conversion.Rules
Imports Braretix.Gpl.Conversion.Tools
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Units

Namespace Gfx.Rules

    ''' <summary>
    ''' Values come from the '|'-separated valueNames attribute, and each one is turned into a path
    ''' to that value's Value member.
    ''' </summary>
    <PriorityInfo(Priority.FirstClass)> _
    Public Class ResourceValueConversionRule
        Inherits ResourceConversionRule

        Public Property ValueName() As String()
            Get
                Return m_ValueName
            End Get
            Protected Set(ByVal value As String())
                m_ValueName = value
            End Set
        End Property : Private m_ValueName As String()

        Public Sub New(ByVal owner As RuleManager, ByVal xmlNode As Xml.XmlNode)
            MyBase.New(owner, xmlNode)
            ' For example, valueNames="Min|Max" gives the paths "Min/Value" and "Max/Value". The
            ' array is sized to exactly the number of split parts.
            Dim names() As String = XmlTools.GetAttributeValue("valueNames", xmlNode).Split("|"c)
            ValueName = New String(names.Length - 1) {}
            For i As Integer = 0 To names.Length - 1
                ValueName(i) = String.Format("{0}/Value", names(i))
            Next
        End Sub

        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim retVal As List(Of String) = MyBase.GetTraceItems(xmlNode)
            ' The trace text reuses the raw attribute with '|' turned into ", ", so "Min|Max"
            ' prints as "Min, Max".
            Dim valueNames As String = XmlTools.GetAttributeValue("valueNames", xmlNode).Replace("|", ", ")
            ' Nothing is added for a rule without an object type.
            If ObjectType IsNot Nothing Then
                If String.IsNullOrEmpty(valueNames) Then
                    retVal.Add(String.Format("   The conversion rule is about values on the object '{0}' but the values name was not defined in the xml input.", ObjectType.Name))
                Else
                    retVal.Add(String.Format("   The conversion rule is about values '{0}' on the obejct '{1}'.", valueNames, ObjectType.Name))
                End If
            End If
            Return retVal
        End Function
        ' Overrides Function GetTraceItems 

        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            ' Converts every path in ValueName on the item from the rule's FormatName, and the
            ' result tells whether anything changed.
            Return Units.ChangeValue(context, item, FormatName, ValueName, Me, False)
        End Function
        ' Overrides Function ExecuteConversion 

        Public Overrides Function ToString() As String
            Dim retVal As String
            ' Appends the object type name to the base text when one is set, giving "<base>: <type
            ' name>".
            If ObjectType IsNot Nothing Then
                retVal = String.Format("{0}: {1}", MyBase.ToString(), ObjectType.Name)
            Else
                retVal = MyBase.ToString()
            End If
            Return retVal
        End Function

    End Class
    ' ResourceValueConversionRule

    <PriorityInfo(Priority.FirstClass)> _
    Public Class HardwareInputResourceRule
        Inherits LookupTableResourceRule

        Public Sub New(ByVal owner As RuleManager, ByVal xmlNode As Xml.XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub
        ' New


        Protected Overloads Overrides Sub ConvertTransTable(ByVal context As ProjectFormatConversionContext, ByVal list As System.Collections.ObjectModel.ReadOnlyCollection(Of Configuration.LookupTableEntry), ByVal fromFormat As Object, ByVal targetFormat As Object)
            ' Only the Y values are converted; X values stay as they are. Tables whose count from
            ' GetTableCount is zero or one are left untouched, and entries beyond that count are
            ' not visited.
            Dim tableCount As Integer = GetTableCount(list)

            If tableCount > 1 Then
                For index As Integer = 0 To tableCount - 1
                    list(index).YValue.Value = Units.Convert(list(index).YValue.Value, fromFormat, targetFormat)
                Next
            End If
        End Sub
        ' ConvertTransTable


        Protected Overrides Function NeedConversionFormat(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Object
            ' Select Case True takes the first matching TypeOf, so the BACnet/IP test runs before
            ' the plain BACnet one. Any other item type returns Nothing.
            Select Case True
                Case TypeOf item Is Configuration.IP.BacnetIPHardwareInputResource
                    Return GetConversionFormatBacnetIP(context, DirectCast(item, Configuration.IP.BacnetIPHardwareInputResource))
                Case TypeOf item Is Configuration.Bacnet.BacnetHardwareInputResource
                    Return GetConversionFormatBacnet(context, DirectCast(item, Configuration.Bacnet.BacnetHardwareInputResource))
                Case TypeOf item Is Configuration.ShortStack.ShortStackHardwareInputResource
                    Return GetConversionFormatShortStack(context, DirectCast(item, Configuration.ShortStack.ShortStackHardwareInputResource))
                Case Else
                    Return Nothing
            End Select
        End Function
        ' NeedConversionFormat

        Private Function GetConversionFormatBacnetIP(ByVal context As ProjectFormatConversionContext, ByVal resource As Configuration.IP.BacnetIPHardwareInputResource) As Object
            ' BACnet/IP inputs yield a unit only for the thermistor interpretation. The unit is
            ' looked up from the resource's ObjectUnit and returned only when its measurement
            ' system must change.
            Select Case resource.SignalInterpretation.Value
                Case Configuration.IP.BacnetIPInputSignalInterpretation.Thermistor, _
                  Configuration.IP.BacnetIPInputSignalInterpretation.Thermistor, _
                  Configuration.IP.BacnetIPInputSignalInterpretation.Thermistor, _
                  Configuration.IP.BacnetIPInputSignalInterpretation.Thermistor
                    Dim measurementUnit As Unit = Units.GetUnit(resource.ObjectUnit.Value)
                    If Units.MeasurementSystemNeedChange(context, measurementUnit) Then
                        Return measurementUnit
                    End If
            End Select
            Return Nothing
        End Function
        ' GetConversionFormatBacnetIP

        Private Function GetConversionFormatBacnet(ByVal context As ProjectFormatConversionContext, ByVal resource As Configuration.Bacnet.BacnetHardwareInputResource) As Object
            ' Same outcome as the BACnet/IP case with the checks in the other order: the unit test
            ' runs first, and the interpretation only narrows it afterwards.
            Dim measurementUnit As Unit = Units.GetUnit(resource.ObjectUnit.Value)
            If Units.MeasurementSystemNeedChange(context, measurementUnit) Then
                Select Case resource.SignalInterpretation.Value
                    Case Configuration.Bacnet.InputSignalInterpretation.Thermistor, _
                      Configuration.Bacnet.InputSignalInterpretation.Thermistor, _
                      Configuration.Bacnet.InputSignalInterpretation.Thermistor, _
                      Configuration.Bacnet.InputSignalInterpretation.Thermistor
                        Return measurementUnit
                End Select
            End If
            Return Nothing
        End Function
        ' GetConversionFormatBacnet

        Private Function GetConversionFormatShortStack(ByVal context As ProjectFormatConversionContext, ByVal resource As Configuration.ShortStack.ShortStackHardwareInputResource) As Object
            ' ShortStack resources carry their format directly, so no unit lookup is needed. The
            ' format is returned for thermistor inputs whose format must change.
            If Units.MeasurementSystemNeedChange(context, resource.Format) Then
                Select Case resource.SignalInterpretation.Value
                    Case Configuration.ShortStack.InputSignalInterpretation.Thermistor, _
                      Configuration.ShortStack.InputSignalInterpretation.Thermistor, _
                      Configuration.ShortStack.InputSignalInterpretation.Thermistor, _
                      Configuration.ShortStack.InputSignalInterpretation.Thermistor
                        Return resource.Format
                End Select
            End If
            Return Nothing
        End Function

    End Class
    ' HardwareInputResourceRule 

    <PriorityInfo(Priority.FirstClass)> _
    Public Class PidResourceRule
        Inherits ResourceConversionRule

        Public Sub New(ByVal owner As RuleManager, ByVal xmlNode As Xml.XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub
        ' New


        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Return MyBase.GetTraceItems(xmlNode)
        End Function
        ' GetTraceItems


        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            ' The item must be an AdvancedConfigurableResource, or the cast throws.
            Dim res As AdvancedConfigurableResource = CType(item, AdvancedConfigurableResource)
            Dim pid As Block = Nothing
            ' The first registered resource user is taken as the PID block, and any further users
            ' are ignored.
            Dim users As List(Of ResourceUserInfo) = Braretix.Shared.Tools.ObjectTools.GetAllObjectsFromQuery(Of ResourceUserInfo)(item, "ResourceUsers")
            If users IsNot Nothing AndAlso users.Count > 0 Then
                pid = CType(users(0).User, Block)
            End If
            ' A resource not yet bound to a device platform is set up before any value is
            ' converted.
            If res.DevicePlatform Is Nothing Then
                res.SetupResource()
            End If
            If pid Is Nothing Then
                If Loggers.Logger.IsInfoEnabled Then
                    Loggers.Logger.Info(String.Format("the resource {0} [type {1}]'s user info not set.", res.Name, res.GetType().Name))
                End If
                ' This is the fallback when no user is recorded. Every block is scanned for the
                ' four PID loop types, and a block whose index property points at this very
                ' resource instance is chosen. The loop does not stop at a match, so the last
                ' matching block wins.
                Dim shapes As List(Of Shape) = context.Project.GetShapesOfType(GetType(Block))
                For Each shapeItem As Shape In shapes
                    Select Case True
                        Case TypeOf shapeItem Is Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPPidLoop, _
                          TypeOf shapeItem Is Braretix.Gpl.Model.Shapes.Blocks.Bacnet.BacnetPidLoop, _
                          TypeOf shapeItem Is Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackPidLoop, _
                          TypeOf shapeItem Is DualPid
                            If CType(shapeItem, ILimitedResource).IndexProperty.Resource Is item Then
                                pid = CType(shapeItem, Block)
                            End If
                    End Select
                Next
            End If
            ' Returns False when no block was found, because Convert rejects Nothing.
            Return Convert(context, pid)
        End Function
        ' ExecuteConversion


        Private Function Convert(ByVal context As ProjectFormatConversionContext, ByVal block As Block) As Boolean
            'If pid resource measurement was previosly in english. If block is not connected convert resource is not relevant.
            If block Is Nothing OrElse block.InputPorts("Input") Is Nothing _
            OrElse DirectCast(block.InputPorts("Input"), Braretix.Gpl.Model.Shapes.Blocks.InputPort).GetIncomingLink() Is Nothing Then
                ' Without a block, an Input port, or an incoming link on that port, no sensor unit
                ' can be known, so nothing is converted.
                Return False
            End If
            ' The unit is taken from the output port feeding the PID input, that is, the sensor
            ' side of the link.
            Dim sensorFormat As Object = DirectCast(block.InputPorts("Input"), Braretix.Gpl.Model.Shapes.Blocks.InputPort).GetIncomingLink().FromPort.Format
            If sensorFormat IsNot Nothing Then
                ' Engineering-unit formats expose their unit through Units, and DRF formats
                ' through Format. Any other format type stops with False, and a Nothing format
                ' falls through to the final False.
                Select Case True
                    Case TypeOf sensorFormat Is EngineeringUnitsFormat
                        sensorFormat = DirectCast(sensorFormat, EngineeringUnitsFormat).Units
                    Case TypeOf sensorFormat Is DrfFormat
                        sensorFormat = DirectCast(sensorFormat, DrfFormat).Format
                    Case Else
                        Return False
                End Select
                If Units.MeasurementSystemNeedChange(context, sensorFormat) Then
                    ' The proportional band on the PID's index resource is rescaled from the
                    ' sensor unit to that unit's counterpart in the context's target system.
                    ' ConvertValue's result is what the rule reports.
                    Return Units.ConvertValue(DirectCast(block, ILimitedResource).IndexProperty.Resource, "ProportionalBand/Value", sensorFormat, Units.ConvertFormat(sensorFormat, context.MeasurementSystem), Me, True)
                End If
            End If
            Return False
        End Function
        ' Convert


    End Class

    ''' <summary>
    ''' The register lists default to StandardRegisters, SharedRegisters, DefaultRegisters and
    ''' ConstantRegisters. This rule has NormalClass priority, while the other rules in this file
    ''' have FirstClass.
    ''' </summary>
    <PriorityInfo(Priority.NormalClass)> _
    Public Class SmartVueResourceRule
        Inherits ResourceConversionRule

        Public ReadOnly Property RegisterNames() As List(Of String)
            Get
                Return m_RegisterNames
            End Get
        End Property : Private m_RegisterNames As List(Of String)

        Public Sub New(ByVal owner As RuleManager, ByVal xmlNode As Xml.XmlNode)
            MyBase.New(owner, xmlNode)
            m_RegisterNames = New List(Of String)
            InitilizeNames(xmlNode)
        End Sub
        ' New

        Protected Sub InitilizeNames(ByVal xmlNode As Xml.XmlNode)
            ' An absent attribute reads as String.Empty, which splits into a single empty element.
            ' That case, like a null or empty array, falls back to the four default list names,
            ' while "A|B" gives the lists A and B.
            Dim names() As String = XmlTools.GetAttributeValue("registerNames", xmlNode, String.Empty).Split("|"c)
            If (names Is Nothing OrElse names.Length = 0 OrElse (names.Length = 1 AndAlso names(0).Length = 0)) Then
                names = New String() {"StandardRegisters", "SharedRegisters", "DefaultRegisters", "ConstantRegisters"}
            End If
            For Each s As String In names
                RegisterNames.Add(s)
            Next
        End Sub
        ' InitilizeNames

        ''' <summary>
        ''' Converts the values (DefaultValue) and then the unit (FormatName) of every value
        ''' register in the named register lists of the resource's scene manager.
        ''' </summary>
        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            Dim changed As Boolean = False
            For Each registerName As String In Me.RegisterNames
                ' Each list is reached through the query path "SceneManager/<list name>" on the
                ' resource, and entries that are not a SmartVueValueRegister are skipped.
                For Each register As Object In Braretix.Shared.Tools.ObjectTools.GetAllObjectsFromQuery(item, String.Format("SceneManager/{0}", registerName))
                    If TypeOf register Is Braretix.Gpl.Model.Configuration.Common.SmartVueValueRegister Then
                        ' Values are read in the register's current unit, so they go first.
                        changed = Units.ChangeValue(context, register, Me.FormatName, New String() {"DefaultValue/Value"}, Me, False) Or changed
                        ' Or evaluates both sides and the call is on the left, so every register
                        ' is processed even after an earlier change. The rule reports True if any
                        ' register changed.
                        changed = Units.ChangeFormat(context, register, Me.FormatName, Me) Or changed
                    End If
                Next
            Next
            Return changed
        End Function
        ' ExecuteConversion


        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim retVal As List(Of String) = MyBase.GetTraceItems(xmlNode)
            Dim registerNamesStr As String = XmlTools.GetAttributeValue("registerNames", xmlNode, String.Empty).Replace("|", ", ")
            If ObjectType IsNot Nothing Then
                If String.IsNullOrEmpty(registerNamesStr) Then
                    ' This default text only describes the lists used by InitilizeNames, so it
                    ' must stay in step with that method's defaults.
                    registerNamesStr = "StandardRegisters, SharedRegisters, DefaultRegisters, ConstantRegisters"
                End If
                ' Placeholder {0} takes the object type name and {1} the register names, which is
                ' why the arguments appear in the order type, then names.
                retVal.Add(String.Format("   The conversion rule is about register '{1}' and scene formats, values and icons on the object '{0}'.", ObjectType.Name, registerNamesStr))
            End If
            Return retVal
        End Function
        ' GetTraceItems

    End Class
    ' SmartVueResourceRule

End Namespace
' Braretix.Gpl.Conversion.Gfx.Rules
