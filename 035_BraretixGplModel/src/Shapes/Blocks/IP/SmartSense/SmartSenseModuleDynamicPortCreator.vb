' Builds hidden input and output ports for a SmartSense module block from its configuration
' resource and appends each, with its binding info, to the lists of a shared creation-info object.
' First it collects dynamic values sourced from the program, each value object once, and orders
' them by category priority and then by Index. Each writable value then gets an input port, and
' each readable value gets an output port plus an "Update" output port. Next, a fixed set of
' system values gets input and output ports without an update port, limited to those the module
' supports. Category priorities are read once by reflection in the constructor.
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Properties

Namespace Shapes.Blocks.IP.SmartSense

    Public Class SmartSenseModuleDynamicPortCreator

        Private m_Block As SmartSenseModule
        ''' <summary>
        ''' Maps every SmartSenseCategory member to the priority from its Priority attribute, or
        ''' Integer.MaxValue when it has none, so unattributed categories sort last.
        ''' </summary>
        Private m_CategoryPriorities As Dictionary(Of SmartSenseCategory, Integer)
        ''' <summary>
        ''' Ports accumulate in its lists; nothing in this class clears them.
        ''' </summary>
        Private m_CreationInfo As SmartSenseModuleDymanicPortsCreationInfo

        Public ReadOnly Property Block As SmartSenseModule
            Get
                Return m_Block
            End Get
        End Property

        Private ReadOnly Property CategoryPriorities As Dictionary(Of SmartSenseCategory, Integer)
            Get
                Return m_CategoryPriorities
            End Get
        End Property

        Private ReadOnly Property CreationInfo As SmartSenseModuleDymanicPortsCreationInfo
            Get
                Return m_CreationInfo
            End Get
        End Property

        Public Sub New(block As SmartSenseModule)
            Me.New(block, New SmartSenseModuleDymanicPortsCreationInfo())
        End Sub

        Public Sub New(block As SmartSenseModule, creationInfo As SmartSenseModuleDymanicPortsCreationInfo)
            m_Block = block
            m_CreationInfo = creationInfo
            m_CategoryPriorities = GetCategoryPriorities()
        End Sub

        Private Function GetCategoryPriorities() As Dictionary(Of SmartSenseCategory, Integer)
            Dim categoryPriorities As Dictionary(Of SmartSenseCategory, Integer) = New Dictionary(Of SmartSenseCategory, Integer)()
            ' The public static fields of an enum type are its members, and GetRawConstantValue
            ' yields each member's underlying value. Add requires those values to be distinct.
            For Each fi As FieldInfo In GetType(SmartSenseCategory).GetFields(BindingFlags.Static Or BindingFlags.Public)
                Dim cat As SmartSenseCategory = CType(fi.GetRawConstantValue(), SmartSenseCategory)
                Dim priority As Integer = Integer.MaxValue
                If fi.IsDefined(GetType(PriorityAttribute), True) Then
                    ' Only the first Priority attribute found is used; the True flag includes
                    ' inherited attributes.
                    priority = DirectCast(fi.GetCustomAttributes(GetType(PriorityAttribute), True)(0), PriorityAttribute).Priority
                End If
                categoryPriorities.Add(cat, priority)
            Next
            Return categoryPriorities
        End Function

        ''' <summary>
        ''' Program values are processed before system values, so their ports come first in the
        ''' output lists.
        ''' </summary>
        Public Sub CreateDynamicPorts(resource As SmartSenseModuleResource)
            CreateDynamicValuePorts(resource)
            CreateDynamicSystemValuePorts(resource)
        End Sub

        Private Sub CreateDynamicValuePorts(resource As SmartSenseModuleResource)
            Dim ssResource As SmartSenseConfigurationResource = resource.GetConfigurationResource()
            If (Not ssResource Is Nothing) Then
                Dim creationInfos As List(Of SmartSenseValuePortCreationInfo) = New List(Of SmartSenseValuePortCreationInfo)()
                For Each valueHolder As SmartSenseValueHolder In ssResource.GetValueHolders(True)
                    Dim v As SmartSenseValue = valueHolder.GetValue()
                    If (Not v Is Nothing) Then
                        ' A value qualifies only if it is dynamic and fed by the program. The
                        ' reference check stops one value object reached through several holders
                        ' from getting duplicate ports.
                        If v.IsDynamic AndAlso v.DataSourceType.Value = SmartSenseValueDataSourceType.Program AndAlso Not creationInfos.Any(Function(i As SmartSenseValuePortCreationInfo)
                                                                                                                                                 Return Object.ReferenceEquals(i.Value, v)
                                                                                                                                             End Function) Then
                            Dim categoryPriority As Integer = Integer.MaxValue
                            ' Uses the priority of the value's category from the map built at
                            ' construction.
                            CategoryPriorities.TryGetValue(v.Category.Value, categoryPriority)
                            Dim info As SmartSenseValuePortCreationInfo = New SmartSenseValuePortCreationInfo(v)
                            info.CategoryPriority = categoryPriority
                            creationInfos.Add(info)
                        End If
                    End If
                Next
                ' An empty list creates no ports.
                Me.CreateDynamicPortsForValues(creationInfos)
            End If
        End Sub

        Private Sub CreateDynamicPortsForValues(valuePortCreationInfos As List(Of SmartSenseValuePortCreationInfo))
            SortValuesForDisplay(valuePortCreationInfos)
            For Each portInfo As SmartSenseValuePortCreationInfo In valuePortCreationInfos
                CreateDynamicPortsForValue(portInfo.Value)
            Next
        End Sub

        Private Sub SortValuesForDisplay(values As List(Of SmartSenseValuePortCreationInfo))
            ' Sorts by ascending priority, then by ascending value Index. Example: A (priority 1,
            ' Index 5), B (priority 1, Index 2) and C (priority MaxValue, Index 0) end up ordered
            ' B, A, C.
            values.Sort(New Comparison(Of SmartSenseValuePortCreationInfo)(Function(ByVal item1 As SmartSenseValuePortCreationInfo, ByVal item2 As SmartSenseValuePortCreationInfo)
                                                                               Dim comp As Integer = Comparer.Default.Compare(item1.CategoryPriority, item2.CategoryPriority)
                                                                               If comp = 0 Then
                                                                                   comp = Comparer.Default.Compare(item1.Value.Index, item2.Value.Index)
                                                                               End If
                                                                               Return comp
                                                                           End Function))
        End Sub

        Private Sub CreateDynamicPortsForValue(value As SmartSenseValue)
            ' Program values always get an update port; system values go through the two-argument
            ' overload with False.
            CreateDynamicPortsForValue(value, True)
        End Sub

        Private Sub CreateDynamicPortsForValue(value As SmartSenseValue, createUpdatePort As Boolean)
            Me.TryCreateDynamicInputPortsForValue(value)
            Me.TryCreateDynamicOutputPortsForValue(value, createUpdatePort)
        End Sub

        Private Function TryCreateDynamicInputPortsForValue(value As SmartSenseValue) As Boolean
            ' AccessType is a flag set, so the Write bit alone decides. A Read and Write value
            ' gets both an input port and output ports.
            If (value.AccessType.Value And SmartSenseValueAccessType.Write) <> SmartSenseValueAccessType.Write Then Return False

            ' The port takes the value's name and stays hidden; its binding role Input ties it
            ' back to the value.
            Dim inputPort As InputPort = New InputPort(Me.Block, value.Name.Value, PortType.ByValue, False)
            inputPort.Visible = False
            CreationInfo.InputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(inputPort, New SmartSenseModuleDynamicValuePortBindingInfo(value, SmartSenseModuleValuePortIdentifier.Input)))
            Return True
        End Function

        Private Function TryCreateDynamicOutputPortsForValue(value As SmartSenseValue, createUpdatePort As Boolean) As Boolean
            If (value.AccessType.Value And SmartSenseValueAccessType.Read) <> SmartSenseValueAccessType.Read Then Return False

            Dim outputPort As OutputPort = Me.CreateDynamicOutputOutputPortForValue(value)
            CreationInfo.OutputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(outputPort, New SmartSenseModuleDynamicValuePortBindingInfo(value, SmartSenseModuleValuePortIdentifier.Output)))
            ' The update port is appended right after the value's output port, so each value
            ' contributes its output and then its update entry.
            If createUpdatePort = False Then
                Return True
            Else
                Dim updatePort As OutputPort = Me.CreateDynamicUpdateOutputPortForValue(value)
                CreationInfo.OutputPorts.Add(New SmartSenseModuleDymanicPortCreationInfo(updatePort, New SmartSenseModuleDynamicValuePortBindingInfo(value, SmartSenseModuleValuePortIdentifier.Update)))
                Return True
            End If
        End Function

        Private Function CreateDynamicOutputOutputPortForValue(value As SmartSenseValue) As OutputPort
            Dim portOut As OutputPort = New OutputPort(Me.Block, value.Name.Value, PortType.ByValue, False)
            portOut.Visible = False
            ' Select Case True runs the first type test that matches. Value types other than
            ' enumeration and numeric leave Format unset.
            Select Case True
                Case TypeOf value Is SmartSenseEnumerationValue
                    Dim enumValue As SmartSenseEnumerationValue = DirectCast(value, SmartSenseEnumerationValue)
                    ' If the enumeration key is not found in the block's project, the port keeps
                    ' its default format.
                    Dim enumeration As Enumeration = EnumerationHelper.GetEnumeration(Block.Project, enumValue.Enumeration.Value.EnumerationFullKey.Value)
                    If Not enumeration Is Nothing Then
                        portOut.Format = New EnumFormat(enumeration.ManagerKey, enumeration.Key)
                    End If
                Case TypeOf value Is SmartSenseNumericValue
                    Dim num As SmartSenseNumericValue = DirectCast(value, SmartSenseNumericValue)
                    Dim unit As Network.Data.Units.EngineeringUnits = num.Unit.Value
                    ' A value without an engineering unit keeps the default format.
                    If unit <> Network.Data.Units.EngineeringUnits.NoUnits Then
                        portOut.Format = New EngineeringUnitsFormat(unit)
                    End If
            End Select
            Return portOut
        End Function

        Private Function CreateDynamicUpdateOutputPortForValue(value As SmartSenseValue) As OutputPort
            ' The name is the value name with "Update" appended, so a value named "Temp" gives the
            ' port "TempUpdate".
            Dim portOut As OutputPort = New OutputPort(Me.Block, value.Name.Value & "Update", PortType.ByValue, False)
            portOut.Visible = False
            Return portOut
        End Function

        Private Sub CreateDynamicSystemValuePorts(resource As SmartSenseModuleResource)
            Dim ssResource As SmartSenseConfigurationResource = resource.GetConfigurationResource()
            If Not ssResource Is Nothing Then
                ' Nine fixed system values are tried in this order, none with an update port. A
                ' missing value is filtered out by the overload.
                CreateDynamicSystemValuePorts(resource, ssResource.SystemWakeupScreenValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteTemperatureAValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteHumidityAValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteStatusAValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteRSSIAValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteTemperatureBValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteHumidityBValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteStatusBValue.Value.GetValue(), False)
                CreateDynamicSystemValuePorts(resource, ssResource.SystemRemoteRSSIBValue.Value.GetValue(), False)
            End If
        End Sub

        Private Sub CreateDynamicSystemValuePorts([module] As SmartSenseModuleResource, systemValue As SmartSenseValue, createUpdatePort As Boolean)
            ' AndAlso short-circuits, so a Nothing value is rejected before its members are read.
            ' The value's Index, cast to SmartSenseSystemValues, is what the module checks for
            ' support.
            If Not systemValue Is Nothing AndAlso systemValue.IsStaticSystem AndAlso [module].SupportsSystemValue(CType(systemValue.Index, SmartSenseSystemValues)) Then
                Me.CreateDynamicPortsForValue(systemValue, createUpdatePort)
            End If
        End Sub
    End Class
End Namespace
