' A BACnet analog value that plays one role in a PID loop in IP mode. It adds units, COV
' increment, relinquish default and loop-role properties to the base object-value resource. It
' finds its owning PID resource through the resource manager's relations and uses it to build its
' display name. It keeps ObjectUnit, the COV increment's base units and ResourceFormat in step
' with each other. When its object name changes, it renames the value resources it owns by
' replacing their name prefix.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP

    <Serializable>
    <PresentValueCompatible(False)>
    <Description("Analog Value")>
    <DefaultResourceMode(ResourceMode.IP)>
    <ResourceConfigurationInfo("BacnetAnalogValue")>
    <ResourceBlockInfo(GetType(BacnetIPAnalogValue))>
    <ObjectXmlReader(GetType(BacnetIPPidAnalogValueResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPObjectResourceXmlWriter))>
    Public Class BacnetIPPidAnalogValueResource
        Inherits BacnetIPObjectValueResource

#Region "Properties"

        '''<inheritdoc/>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                ' The BACnet object type is fixed to AnalogValue whatever role the value plays in
                ' the loop.
                Return ObjectType.AnalogValue
            End Get
        End Property

#Region "Bacnet Properties"

        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <[Shared].Properties.XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.Enumeration)>
        <DefaultValue(EngineeringUnits.NoUnits)>
        <Operational(False, PropertyOperationState.Commissioning)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                ' Units can only be changed during commissioning, and the value is also set from
                ' ResourceFormat changes in OnPropertyChanged.
                Return Me.Properties("ObjectUnit")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("CovIncrement")
            End Get
        End Property

        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <[Shared].Properties.XmlElementName("RelinquishDefault")>
        <DefaultValue(Single.NaN)>
        <Operational(False, PropertyOperationState.Commissioning)>
        Public ReadOnly Property DefaultValue As GenericProperty(Of Single)
            Get
                Return Me.Properties("DefaultValue")
            End Get
        End Property

        ''' <summary>
        ''' This is the value's role within the PID loop, hidden from both browsing and XML.
        ''' </summary>
        <Browsable(False)>
        <DefaultValue(IPPidLoopObjectValueType.Input)>
        <XmlVisible(False)>
        Public ReadOnly Property ValueType As GenericProperty(Of IPPidLoopObjectValueType)
            Get
                Return Me.Properties("ValueType")
            End Get
        End Property

#End Region

        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                ' The identifier is one-based: Index 0 yields "PIDAV1".
                Return "PIDAV" & (Me.Index + 1)
            End Get
        End Property

#End Region

#Region "Life cycle"

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' These keys must match those used by the property getters above.
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            Me.Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Me.Properties.Add(New GenericProperty(Of Single)(Me, "DefaultValue"))
            Me.Properties.Add(New GenericProperty(Of IPPidLoopObjectValueType)(Me, "ValueType"))

            ' Tags is moved to index Count - 2, counted after the four new properties are
            ' appended.
            Me.Properties.MoveItemToIndex(Me.Tags, Me.Properties.Count - 2)
            ' Broadcast mode is inherited but hidden from the property browser for this resource.
            Me.BroadcastMode.AddAttribute(New BrowsableAttribute(False))

            ' The units are frozen here; the base units are still changed later through
            ' SetBaseUnits when ObjectUnit changes.
            Me.CovIncrement.FreezeUnits = True
        End Sub

#End Region

#Region "Methods"

        Public Function GetPidResource() As BacnetIPPidResource
            If Me.ResourceManager Is Nothing Then Return Nothing

            ' Only relations where this value is the target and the source is a PID resource are
            ' taken; if there are several, only the first is used.
            Dim relations = Me.ResourceManager.GetRelationsAsTarget(Me, GetType(BacnetIPPidResource))
            If relations.Count = 0 Then Return Nothing

            Return relations(0).FromResource
        End Function

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' This fallback covers a call made before the ValueType property exists.
            If Me.ValueType Is Nothing Then Return "Pid Loop Analog Value"

            Dim resource = Me.GetPidResource
            If Not resource Is Nothing Then
                ' For example, a PID resource named "Loop1" with ValueType Input gives "Loop1
                ' Input".
                Return resource.Name & " " & Me.ValueType.Value.ToString
            Else
                Return "Pid Loop " & Me.ValueType.Value.ToString
            End If
        End Function

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)

            ' When the serialized data has no ValueType, it is derived from the index; for
            ' example, index 13 gives enum value 3. It is saved at once so it persists as a
            ' committed value.
            If Not SerializationTools.SerializationInfoContainsElementName(info, "ValueType") Then
                Me.ValueType.Value = CType(Me.Index Mod 10, IPPidLoopObjectValueType)
                Me.ValueType.Save()
            End If
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' The unit id is copied into ObjectUnit only if it fits in a byte (0 to 255); larger
            ' ids leave ObjectUnit as it was.
            If e.PropertyName = "ResourceFormat" AndAlso TypeOf e.NewValue Is EngineeringUnitsFormat Then
                Dim format = CType(e.NewValue, EngineeringUnitsFormat)
                If CInt(format.Units.Id) <= Byte.MaxValue Then
                    Me.ObjectUnit.Value = CType(format.Units.Id, EngineeringUnits)
                    Me.ObjectUnit.Save()
                End If
            End If
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Select Case True runs only the first branch whose condition matches the changed
            ' property.
            Select Case True
                Case e.Property Is Me.ObjectName
                    If Not Me.ResourceManager Is Nothing Then
                        ' Only SingleOwnership relations from this value to another PID analog
                        ' value are renamed.
                        For Each relation In Me.ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPPidAnalogValueResource))
                            If relation.Type = ResourceRelationshipType.SingleOwnership Then
                                Dim input = CType(relation.ToResource, BacnetIPPidAnalogValueResource)
                                Dim prefix As String = CStr(e.OldValue)

                                ' The prefix is replaced only when the child's name starts with
                                ' the old name; for example, old "PID1", child "PID1 Setpoint" and
                                ' new "Loop" give "Loop Setpoint". Other children keep their
                                ' names.
                                If input.ObjectName.Value.StartsWith(prefix) Then
                                    input.ObjectName.Value = Me.ObjectName.Value & _
                                        input.ObjectName.Value.Substring(prefix.Length)
                                    input.ObjectName.Save()
                                End If
                            End If
                        Next relation
                    End If

                Case e.Property Is Me.ObjectUnit
                    ' With NoUnits the COV increment has no base units; otherwise UnitsManager
                    ' supplies the unit matching ObjectUnit.
                    If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                        Me.CovIncrement.SetBaseUnits(Nothing)
                    Else
                        Me.CovIncrement.SetBaseUnits(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                    End If

            End Select
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub InternalSave()
            ' After the base save, ResourceFormat is rebuilt from ObjectUnit, which is the reverse
            ' of the mapping in OnPropertyChanged.
            MyBase.InternalSave()

            If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                Me.ResourceFormat = Nothing
            Else
                Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
            End If
        End Sub

#End Region

    End Class

End Namespace
