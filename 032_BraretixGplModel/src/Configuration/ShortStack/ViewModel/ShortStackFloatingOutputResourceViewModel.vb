' Lets the user configure a floating output block by choosing an output source device and a close
' and an open hardware output, plus timing and resync parameters that are bound to the underlying
' model resource. Each choice list is built on demand by the callbacks named in the
' CustomEnumProvider attributes. OnQueryOutputSourceMembers also fills the per-source index ranges
' that IsOutputIndexValidForSource reads, so output lists are only filtered correctly after the
' source list has been queried once. When the close or open output changes, the model-change
' handler marks the new hardware output Floating and releases the old one to Unassigned. It then
' refreshes both drop-downs so each one hides outputs already taken.
Imports System.ComponentModel
Imports Braretix.Network.Data.Units

Imports Braretix.Gpl.Info
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack

Namespace Configuration.ShortStack.ViewModel

    <ResourceBlockInfo(GetType(ShortStackFloatingOutput))>
    Public Class ShortStackFloatingOutputResourceViewModel
        Inherits ShortStackResourceViewModel

        Private Enum ConfigurationAction
            Reset = 0
            Assign = 1
        End Enum


#Region "Public Properties"

        ''' <summary>
        ''' The default of -1 matches the "None" entry and the &gt;= 0 checks used throughout, so -1
        ''' means no hardware output is assigned.
        ''' </summary>
        <MergableProperty(False)>
        <DisplayName("Output source")>
        <Category("Outputs Selection")>
        <CustomEnumProvider("OnQueryOutputSourceMembers", False, True)>
        <DefaultValue(-1)>
        Public ReadOnly Property OutputSource As GenericProperty(Of Integer)
            Get
                Return Me.Properties("OutputSource")
            End Get
        End Property

        <MergableProperty(False)>
        <DisplayName("Close output")>
        <Category("Outputs Selection")>
        <CustomEnumProvider("OnQueryAvailableCloseOutputs", False, True)>
        <DefaultValue(-1)>
        Public ReadOnly Property CloseOutput As GenericProperty(Of Integer)
            Get
                Return Me.Properties("CloseOutput")
            End Get
        End Property

        <MergableProperty(False)>
        <DisplayName("Open output")>
        <Category("Outputs Selection")>
        <CustomEnumProvider("OnQueryAvailableOpenOutputs", False, True)>
        <DefaultValue(-1)>
        Public ReadOnly Property OpenOutput As GenericProperty(Of Integer)
            Get
                Return Me.Properties("OpenOutput")
            End Get
        End Property


        <DisplayName("Min pulse on")>
        <Category("Parameters")>
        <DefaultValue(0.5)>
        Public ReadOnly Property MinPulseOn As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("MinPulseOn")
            End Get
        End Property

        <DisplayName("Min pulse off")>
        <Category("Parameters")>
        <DefaultValue(10)>
        Public ReadOnly Property MinPulseOff As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("MinPulseOff")
            End Get
        End Property

        <DisplayName("Resync deadband")>
        <Category("Parameters")>
        <DefaultValue(5)>
        Public ReadOnly Property ResyncDeadBand As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("ResyncDeadBand")
            End Get
        End Property

        <DisplayName("Drive time")>
        <Category("Parameters")>
        <DefaultValue(95)>
        Public ReadOnly Property DriveTime As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("DriveTime")
            End Get
        End Property


        <DisplayName("On init resync")>
        <Category("Parameters")>
        Public ReadOnly Property InitSyncMode As GenericProperty(Of FloatingOutputDirection)
            Get
                Return Me.Properties("InitSyncMode")
            End Get
        End Property

#End Region

        Public Sub New(ByVal owner As AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub


        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            ' Each view property below is registered against the matching model property, and the
            ' public accessors then fetch it by the same name from Properties.
            Dim _floatingOutput As ShortStackFloatingOutputResource = Me.ModelResource

            Me.AddViewModelPropertyWithReference(_floatingOutput.OutputSource,
                                                 New GenericProperty(Of Integer)(Me, "OutputSource"))
            Me.AddViewModelPropertyWithReference(_floatingOutput.CloseOutput,
                                                 New GenericProperty(Of Integer)(Me, "CloseOutput"))
            Me.AddViewModelPropertyWithReference(_floatingOutput.OpenOutput,
                                                 New GenericProperty(Of Integer)(Me, "OpenOutput"))

            Me.AddViewModelPropertyWithReference(
                _floatingOutput.MinPulseOn,
                New PropertyWithUnits(Of Single)(Me, "MinPulseOn", EngineeringUnits.seconds))

            Me.AddViewModelPropertyWithReference(_floatingOutput.MinPulseOff,
                                                 New PropertyWithUnits(Of Single)(Me, "MinPulseOff",
                                                                                  EngineeringUnits.seconds))

            Me.AddViewModelPropertyWithReference(_floatingOutput.ResyncDeadBand,
                                                 New PropertyWithUnits(Of Single)(Me, "ResyncDeadBand",
                                                                                  EngineeringUnits.percent))

            Me.AddViewModelPropertyWithReference(_floatingOutput.DriveTime,
                                                 New PropertyWithUnits(Of Single)(Me, "DriveTime",
                                                                                  EngineeringUnits.seconds))

            ' The model's Direction property is exposed under the name InitSyncMode, so the view
            ' name and the model name differ here.
            Me.AddViewModelPropertyWithReference(_floatingOutput.Direction,
                                                 New GenericProperty(Of FloatingOutputDirection)(Me, "InitSyncMode"))

            ' This has to run after the registrations above, because these accessors look the
            ' properties up by name.
            Me.MinPulseOff.FreezeUnits = True
            Me.DriveTime.FreezeUnits = True
            Me.MinPulseOn.FreezeUnits = True
            Me.ResyncDeadBand.FreezeUnits = True

            ' Only the close and open picks get KeepDefaultOnClone; OutputSource, the parameters
            ' and the init sync mode are left without it.
            Me.CloseOutput.KeepDefaultOnClone = True
            Me.OpenOutput.KeepDefaultOnClone = True
        End Sub
#Region "Model Resource Property Changed Handler"

        Protected Overrides Sub OnModelResourceResourcePropertyChanged(ByVal sender As Object,
                                                                       ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)
            ' While a renumbering is at an intermediate step, index values are in flux, so no
            ' hardware output is re-tagged and no list is refreshed.
            If Me.ModelResource.ResourceRenumberStatus = ResourceRenumberStatus.IntermediateStep Then
                Return
            End If

            Select Case True
                Case e.Property.Name.Equals("CloseOutput") OrElse e.Property.Name.Equals("OpenOutput")
                    ' An old value of -1 ("None") has no hardware output to release, so only a
                    ' real index is reset to Unassigned.
                    If e.OldValue >= 0 Then
                        CType(Me.ModelResource.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource),
                                                                               e.OldValue), ShortStackHardwareOutputResource
                            ).SignalType.Value = OutputSignalType.Unassigned
                    End If
                    ' Marking the newly chosen output Floating removes it from the other
                    ' drop-down's candidates, because IsOutputAvailableForFlaotingPair rejects
                    ' outputs that are already Floating.
                    If e.NewValue >= 0 Then
                        CType(Me.ModelResource.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource),
                                                                               e.NewValue), ShortStackHardwareOutputResource
                            ).SignalType.Value = OutputSignalType.Floating
                    End If
                    Me.UpdateViewModels()

                ' The valid index range depends on the source, so both output lists are re-queried
                ' whenever the source changes.
                Case e.Property.Name.Equals("OutputSource")
                    Me.CloseOutput.NotifyValueChanged(Me.CloseOutput, Nothing)
                    Me.OpenOutput.NotifyValueChanged(Me.OpenOutput, Nothing)

            End Select
        End Sub

        Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)
            ' When the block is renamed and has no source relations to hardware outputs, a Name
            ' change is raised on each assigned output with its old and new values equal, so
            ' anything listening re-reads those names. NotifyHardwareOutputResourceNameChanged
            ' ignores -1 and missing outputs.
            If e.PropertyName = "Name" Then
                If CType(Me.ModelResource, ShortStackFloatingOutputResource).GetRelationsAsSource(
                    GetType(ShortStackHardwareOutputResource)).Count = 0 Then
                    NotifyHardwareOutputResourceNameChanged(Me.CloseOutput.Value)
                    NotifyHardwareOutputResourceNameChanged(Me.OpenOutput.Value)
                End If
            End If
        End Sub

        Private Sub NotifyHardwareOutputResourceNameChanged(ByVal index As Integer)
            If index < 0 Then Return

            Dim _output As ShortStackHardwareOutputResource =
                    Me.ModelResource.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource), index)
            If _output Is Nothing Then Return

            _output.NotifyPropertyChanged(
                New PropertyChangedEventArgs(_output, "Name", _output.Name, _output.Name))

        End Sub

#End Region

#Region "Property Provider"

        Private m_RangeMins As New Dictionary(Of Integer, Integer)
        Private m_RangeMaxs As New Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Checks an index against the range cached for the model's current OutputSource. The
        ''' result is False for a source that is not in the cache, which includes every source
        ''' before OnQueryOutputSourceMembers has run.
        ''' </summary>
        Public Function IsOutputIndexValidForSource(ByVal outputIndex As Integer) As Boolean

            Dim _key As Integer = CType(Me.ModelResource, ShortStackFloatingOutputResource).OutputSource.Value
            If Not Me.m_RangeMins.ContainsKey(_key) Then Return False
            Return (outputIndex >= m_RangeMins(_key)) AndAlso (outputIndex <= m_RangeMaxs(_key))

        End Function

        Private m_OutputSourceMembers As List(Of PropertyEnumMember) = Nothing
        Private Function OnQueryOutputSourceMembers() As List(Of Braretix.Shared.Properties.PropertyEnumMember)
            ' The list and the range dictionaries are built once and reused, so later changes to
            ' the platform are not picked up by this instance.
            If Me.m_OutputSourceMembers IsNot Nothing Then
                Return Me.m_OutputSourceMembers
            End If
            Me.m_OutputSourceMembers = New List(Of PropertyEnumMember)

            Me.m_RangeMins.Clear()
            Me.m_RangeMaxs.Clear()
            With Me.m_OutputSourceMembers
                ' The main device owns the low indices and each extended IO module owns a block of
                ' NumberOfOutputs at the top. For example, with a maximum of 20, 2 modules and 4
                ' outputs each, the main device gets 0 to 11, module 1 gets 12 to 15 and module 2
                ' gets 16 to 19.
                Dim _MaxCount As Integer = Me.ModelResource.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackHardwareOutputResource))
                If CType(Me.ModelResource.DevicePlatform, ShortStackPlatform).SupportsExtendedIO Then
                    Dim ExtendedIO As ExtendedIOComponent = CType(CType(Me.ModelResource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

                    .Add(New Braretix.Shared.Properties.PropertyEnumMember(0, ExtendedIO.MainDeviceName))
                    Me.m_RangeMins.Add(0, 0)
                    Me.m_RangeMaxs.Add(0, _MaxCount - ((ExtendedIO.MaximumQuantity * ExtendedIO.NumberOfOutputs) + 1))
                    Dim _range As Integer
                    For i As Integer = 1 To ExtendedIO.MaximumQuantity
                        ' The member value i is 1-based, because 0 is the main device.
                        ' GetExtendedIOModule takes a 0-based position, which is why i - 1 is
                        ' passed.
                        .Add(New Braretix.Shared.Properties.PropertyEnumMember(i, ExtendedIO.GetExtendedIOModule(i - 1).Name))
                        _range = _MaxCount - ((ExtendedIO.MaximumQuantity - i + 1) * ExtendedIO.NumberOfOutputs)
                        Me.m_RangeMins.Add(i, _range)
                        Me.m_RangeMaxs.Add(i, _range + ExtendedIO.NumberOfOutputs - 1)
                    Next
                Else
                    ' Without extended IO, only source 0 exists and it covers every index from 0
                    ' to the maximum minus 1. The OutputSource property is given an
                    ' OperationalAttribute(False).
                    Me.m_RangeMins.Add(0, 0)
                    Me.m_RangeMaxs.Add(0, _MaxCount - 1)
                    Me.OutputSource.AddAttribute(New OperationalAttribute(False))
                End If      'extended IO
            End With
            Return Me.m_OutputSourceMembers
        End Function

        Private Function OnQueryAvailableOpenOutputs() As List(Of PropertyEnumMember)
            Return Me.GetAvailableHardwareOutputs(Me.GetOpenOutputResource())
        End Function


        Private Function OnQueryAvailableCloseOutputs() As List(Of PropertyEnumMember)
            Return Me.GetAvailableHardwareOutputs(Me.GetCloseOutputResource())
        End Function


        Private Function GetAvailableHardwareOutputs(ByVal currentOutputResource As ShortStackHardwareOutputResource) _
            As List(Of PropertyEnumMember)
            Dim _result As New List(Of PropertyEnumMember)
            ' The list always starts with "None" (-1), so the user can clear an assignment.
            _result.Add(New PropertyEnumMember(-1, "None"))

            For Each _outputResource As ShortStackHardwareOutputResource In _
                Me.ModelResource.ResourceManager.GetResources(GetType(ShortStackHardwareOutputResource), True)
                ' The output currently assigned to this pick is kept even though it is already
                ' Floating. Otherwise the current value would be missing from its own list.
                If _outputResource Is currentOutputResource OrElse _
                   Me.IsOutputAvailableForFlaotingPair(_outputResource) Then
                    _result.Add(
                        New PropertyEnumMember(_outputResource.Index, _outputResource.GetDefaultNameToDisplay()))
                End If
            Next

            Return _result
        End Function

        Private Function IsOutputAvailableForFlaotingPair(ByVal outputResource As ShortStackHardwareOutputResource) _
            As Boolean
            ' An output qualifies only if it can be Floating, is not already Floating, falls in
            ' the current source's range and has no resource users.
            If Not outputResource.SupportsSignalType(OutputSignalType.Floating) OrElse _
               outputResource.SignalType.Value = OutputSignalType.Floating Then
                Return False
            End If

            If Not Me.IsOutputIndexValidForSource(outputResource.Index) Then Return False

            If outputResource.ResourceUsers.Count > 0 Then
                Return False
            End If

            Return True
        End Function

        Public Function GetOpenOutputResource() As ShortStackHardwareOutputResource
            Return Me.GetHardwareOutputResource(Me.OpenOutput.Value)
        End Function


        Public Function GetCloseOutputResource() As ShortStackHardwareOutputResource
            Return Me.GetHardwareOutputResource(Me.CloseOutput.Value)
        End Function

        Public Function GetHardwareOutputResource(ByVal index As Integer) As ShortStackHardwareOutputResource
            ' Without a resource manager there is nothing to look up, so the open and close
            ' getters also return Nothing.
            If Me.ModelResource.ResourceManager Is Nothing Then
                Return Nothing
            End If
            Return _
                CType(
                    Me.ModelResource.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource), index),
                    ShortStackHardwareOutputResource)
        End Function

        ''' <summary>
        ''' Re-raises value changes on both picks so that their lists are rebuilt after one of them
        ''' takes or frees an output.
        ''' </summary>
        Private Sub UpdateViewModels()
            Me.OpenOutput.NotifyValueChanged(Me.OpenOutput, Nothing)
            Me.CloseOutput.NotifyValueChanged(Me.CloseOutput, Nothing)
        End Sub
#End Region


    End Class

End Namespace
