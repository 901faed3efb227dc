Imports NLog
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Models
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Shared.Runtime

Namespace Configuration.NeuronChip
  <Serializable()> _
  <Description("Floating Output")> _
  <IncludeInStatistics(True)> _
  <LegacyTypeSupported(ResourceType.FloatingOutput)> _
  Public Class NeuronChipFloatingOutput
    Inherits ConfigurableResource
    Implements ICustomProjectResourceInsertion

#Region "constant"
    ''' <summary>
    ''' Each pair occupies a fixed-size record starting at FloatingConfigurationPos. Pair index 2
    ''' starts at 112 + 10 * 2 = 132.
    ''' </summary>
    Public Const FloatingConfigurationSize As Integer = 10
    Public Const FloatingConfigurationPos As Integer = 112
    Public Const NumberOfFloatingConfig As Integer = 6
    ''' <summary>
    ''' Start-output value that marks a pair with no outputs assigned, in both directions of
    ''' transfer.
    ''' </summary>
    Public Const UnconfigureFloatingStartOutput As Integer = 12
#End Region

#Region "variables"
#Region "properties"
    '    Open Output
    '     Close Output
    '    If Open Output <> -1 Then
    '     Uses “Open Output” directly to command both “Open Output” and “Close Output” (e.g. < Open Output > <Open Output + 1 > ). The first configured output is executed when the input signal is high and the second configured output, the Output + 1 is executed when the input signal is low.
    '    If Open Output = -1 Then
    '     The Close Output is used directly.
    '    Min Pulse On
    '     The minimum pulse On time for the concerned floating outputs.
    '    Min Pulse Off
    '     The minimum pulse Off time for the concerned floating outputs.
    '    Drive Time
    '     This is the total time needed for the actuator to complete a full cycle (i.e. closed to open or open to closed).
    '    Direction
    '     Reversing Output
    '     0 = Not Reversing (right master for fan coil)
    '     1 = Reversing (left slave for fan coil)
    '     Floating Control Behavior
    '     0 = Inching/Pulse
    '     1 = PI Control
    '     2 = 2 Positions
    '     Position after self-calibration
    '     0 = Close
    '     1 = Open
    '    Reversing Couple Address
    '     -1 if reversing is not used
    '     0 to “last output – 1”

    '*************************************************************
#Region "Configuration Property"

    ''' <summary>
    ''' These properties are not serialized directly; GetObjectData stores their raw bytes as hex
    ''' strings instead.
    ''' </summary>
    <NonSerialized()> _
    Dim WithEvents m_CloseOutput As New UnboundConfigurationProperty
    <NonSerialized()> _
    Dim WithEvents m_OpenOutput As New UnboundConfigurationProperty
    <NonSerialized()> _
    Private m_StartOutput As New UnboundConfigurationProperty
    <NonSerialized()> _
    Private m_MinPulseOn As New UnboundConfigurationProperty
    <NonSerialized()> _
    Private m_MinPulseOff As New UnboundConfigurationProperty
    <NonSerialized()> _
    Private m_DriveTime As New UnboundConfigurationProperty
    <NonSerialized()> _
    Private m_Direction As New UnboundConfigurationProperty

#End Region

#Region "nonconfiguration Property"
    <NonSerialized()> _
    Dim m_AllCps As New List(Of UnboundConfigurationProperty)

#End Region

#End Region

    Public ReadOnly Property CloseOutput() As UnboundConfigurationProperty
      Get
        Return m_CloseOutput
      End Get
    End Property

    Public ReadOnly Property OpenOutput() As UnboundConfigurationProperty
      Get
        Return m_OpenOutput
      End Get
    End Property

    Public ReadOnly Property MinPulseOn() As UnboundConfigurationProperty
      Get
        Return m_MinPulseOn
      End Get
    End Property

    Public ReadOnly Property MinPulseOff() As UnboundConfigurationProperty
      Get
        Return m_MinPulseOff
      End Get
    End Property

    Public ReadOnly Property DriveTime() As UnboundConfigurationProperty
      Get
        Return m_DriveTime
      End Get
    End Property

    Public ReadOnly Property Direction() As UnboundConfigurationProperty
      Get
        Return m_Direction
      End Get
    End Property

#End Region


#Region "constructors"
    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
      InitializeObjects()

    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

      MyBase.New(info, context)
      InitializeObjects()

      ' Kept so InternalSetupResource can restore the fields saved by GetObjectData.
      m_SerializedData = info

    End Sub

#End Region

    Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platform)

      Dim Log As Logger = LogManager.GetLogger("PlatformTraceSource")
      Log.Info(My.Resources.Model_Strings.NeuronChipFloatingOutput_ReadConfigurationFromDevice_Reading)

      Try
        Dim data As New FileTransfer
        data.FileIndex = 6
        ' Same file index and record offset as the write in InternalConfigureDevice.
        data.StartPosition = FloatingConfigurationPos + (FloatingConfigurationSize * Index)
        data.ReadBufferLength = FloatingConfigurationSize
        CType(platform.Device, LonDevice).ReadFtpFile(data)
        ReadConfigurationFromDevice(data.Data)
      Catch ex As Exception
        Log.Error(My.Resources.Model_Strings.NeuronChipFloatingOutput_ReadConfigurationFromDevice_ReadFailed)
        ' Rethrown after logging, so the success message below is logged only when the read and
        ' parse both succeed.
        Throw
      End Try
      Log.Info(My.Resources.Model_Strings.NeuronChipFloatingOutput_ReadConfigurationFromDevice_ReadSucceeded)


    End Sub

    Public Overloads Sub ReadConfigurationFromDevice(ByVal configuration As Byte())

      ' Read the different fields from the configuration module and store them in the structure
      Dim pos As Integer
      Dim value As Byte()
      ' The order of m_AllCps is the byte order of the device record. Open and close outputs are
      ' not stored there; they are rebuilt from the start output and the direction bit.
      For Each cp As UnboundConfigurationProperty In m_AllCps
        ' Each field's width is taken from its current RawValue length, so the formats set in
        ' InternalSetupResource decide where each field starts.
        ReDim value(cp.RawValue.Length - 1)
        Array.Copy(configuration, pos, value, 0, cp.RawValue.Length)
        cp.RawValue = value
        pos += cp.RawValue.Length
      Next

      ' Start outputs that are negative, odd or above FloatingConfigurationSize become the
      ' unconfigured marker, so 4 is kept while 5 or 14 become 12.
      If (m_StartOutput.Value < 0 _
        Or m_StartOutput.Value > NeuronChipFloatingOutput.FloatingConfigurationSize _
        Or (m_StartOutput.Value Mod 2) <> 0) Then
        m_StartOutput.Value = UnconfigureFloatingStartOutput
      End If

      ' Start Output and direction are known ('0' = 'close=start')
      If (m_StartOutput.Value <> NeuronChipFloatingOutput.UnconfigureFloatingStartOutput) Then
        ' Nodes(0) is the direction bit. With start 4 and bit 0, close is 4 and open is 5; with
        ' bit 1, close is 5 and open is 4.
        If (m_Direction.RootFieldNode.Nodes(0).Value = 0) Then
          m_CloseOutput.Value = m_StartOutput.Value
          m_OpenOutput.Value = m_StartOutput.Value + 1
        Else
          m_CloseOutput.Value = m_StartOutput.Value + 1
          m_OpenOutput.Value = m_StartOutput.Value
        End If
      Else
        ' StartOutput is Unconfigured
        m_CloseOutput.Value = -1
        m_OpenOutput.Value = -1
      End If

      ' Make sure sub-resources are properly created/setup
      AcquireSubResources(False)
      If (Name = String.Empty) Then
        ' Default name is 1-based, so index 0 becomes "Floating Pair 1".
        Name = "Floating Pair " & (Index + 1)
      End If

      ' Save
      Save()

    End Sub

    Private Sub InitializeObjects()
      ' The add order here defines the on-device field order used by both reading and writing.
      m_AllCps.Add(m_StartOutput)
      m_AllCps.Add(m_MinPulseOn)
      m_AllCps.Add(m_MinPulseOff)
      m_AllCps.Add(m_DriveTime)
      m_AllCps.Add(m_Direction)
    End Sub


    Protected Overrides Sub InternalSetupResource()
      Dim configRootNode As New UserNodeInfo
      configRootNode.SetSize(2)
      Dim s As New StructureTreeNode(Nothing, configRootNode, 3)
      Dim UINTField As New UserNodeInfo
      UINTField.SetSize(1)
      UINTField.SetOffset(1)
      Dim DirectionNode As New BitFieldTreeNode(s, UINTField, 0, 1, 1, 0, 0, False, 7, 1)
      Dim BehaviorNode As New BitFieldTreeNode(s, UINTField, 0, 1, 1, 0, 0, False, 6, 1)

      'Set the type for every configuration properties
      m_StartOutput.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))  'UNL: UINT
      m_OpenOutput.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))  'UNL: UINT
      m_CloseOutput.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedChar))  'UNL: UINT
      m_MinPulseOn.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedLong)) ' UNL: UINT
      m_MinPulseOff.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedLong)) ' UNL: UINT
      m_DriveTime.ChangeFormat(New TypeFormatInfo(NodeType.UnsignedLong))  'UNL: UINT
      ' The default drive time of 950 set below satisfies this minimum.
      CType(m_DriveTime.RootFieldNode, ScalarTreeNode).CustomLimits.Minimum = 100
      ' DirectionNode is added first so it becomes Nodes(0), the bit used to derive open and close
      ' outputs.
      s.AddNode(DirectionNode)
      s.AddNode(BehaviorNode)
      m_Direction.SetCustomRootFieldNode(s)

      'Check if a serialized data is present
      If Not m_SerializedData Is Nothing Then
        ' Restores the hex strings written by GetObjectData under the same keys.
        m_CloseOutput.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("CLO"))
        m_OpenOutput.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("OPO"))
        m_MinPulseOn.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MPON"))
        m_MinPulseOff.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("MPOFF"))
        m_DriveTime.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DT"))
        m_Direction.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("DIR"))
        ' Cleared so the restore runs only once. Later setups then fall through to the IsNew
        ' branch or do nothing.
        m_SerializedData = Nothing
        For Each rel As ResourceRelationship In GetRelationsAsSource()
          rel.ToResource.Active = True
        Next
        Save()
      ElseIf IsNew Then
        'Initial value
        m_OpenOutput.Value = -1
        m_CloseOutput.Value = -1
        m_MinPulseOn.Value = 5
        m_MinPulseOff.Value = 100
        m_DriveTime.Value = 950
        m_Direction.RootFieldNode.Value = "0|0|0"

        Save()
      End If
    End Sub


    Public Function GetBinarySettings(ByVal platform As Platform) As Byte()

      Dim bytes As New List(Of Byte)

      'Calculate the direction
      m_Direction.RootFieldNode.Nodes(0).Value = IIf(m_CloseOutput.Value > m_OpenOutput.Value, 1, 0)
      m_Direction.Save()
      ' If either output is unassigned, the unconfigured marker is written instead of a start
      ' output.
      If m_CloseOutput.Value = -1 Or m_OpenOutput.Value = -1 Then
        m_StartOutput.Value = UnconfigureFloatingStartOutput

      ElseIf (m_CloseOutput.Value < m_OpenOutput.Value) Then
        m_StartOutput.Value = m_CloseOutput.Value
      Else
        m_StartOutput.Value = m_OpenOutput.Value
      End If
      ' Keep this order identical to InitializeObjects, which the reader uses to split the record.
      bytes.AddRange(m_StartOutput.RawValue)
      bytes.AddRange(m_MinPulseOn.RawValue)
      bytes.AddRange(m_MinPulseOff.RawValue)
      bytes.AddRange(m_DriveTime.RawValue)
      bytes.AddRange(m_Direction.RawValue)

      Return bytes.ToArray()

    End Function

#Region "Copy"

    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

      MyBase.GetObjectData(info, context)

      '*******************************************************
      '* This tag is used to encode unique data for this class
      '*******************************************************
      info.AddValue("CLO", NeuronChipSerializer.ConvertByteArrayToHexString(m_CloseOutput.RawValue))
      info.AddValue("OPO", NeuronChipSerializer.ConvertByteArrayToHexString(m_OpenOutput.RawValue))
      info.AddValue("MPON", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinPulseOn.RawValue))
      info.AddValue("MPOFF", NeuronChipSerializer.ConvertByteArrayToHexString(m_MinPulseOff.RawValue))
      info.AddValue("DT", NeuronChipSerializer.ConvertByteArrayToHexString(m_DriveTime.RawValue))
      info.AddValue("DIR", NeuronChipSerializer.ConvertByteArrayToHexString(m_Direction.RawValue))

    End Sub

#End Region

    Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
    End Sub

#Region "Dependecies and fui Management"

    Public Overrides Sub Save()
      For Each cp As UnboundConfigurationProperty In m_AllCps
        cp.Save()
      Next
      ' Sub-resources are acquired after the properties and relations are saved, so they see the
      ' committed output indices.
      Me.SaveRelations()
      ' Do this in order to assure that subresources were created
      AcquireSubResources(False)
    End Sub

    Public Overrides Sub Cancel()
      For Each cp As UnboundConfigurationProperty In m_AllCps
        cp.Cancel()
      Next
      Me.CancelRelations()
    End Sub

    ' If this resource requires to be configured and the platform is online the configuration MUST be sent to the device
    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)

      ' Do this in order to assure that subresources were created
      AcquireSubResources(True)

      ' Send the configuration to the device
      If platform.DeviceIsOnline Then
        Dim Log As Logger = LogManager.GetLogger("PlatformTraceSource")
        Log.Info(My.Resources.Model_Strings.NeuronChipFloatingOutput_ConfigureDevice_SendingConfig)
        Dim data As New FileTransfer
        Try
          data.Data = GetBinarySettings(platform)
          data.FileIndex = 6
          ' Same record offset as the read in ReadConfigurationFromDevice.
          data.StartPosition = FloatingConfigurationPos + (FloatingConfigurationSize * Index)
          CType(platform.Device, LonDevice).WriteFtpFile(data)
          ' The resource version is recorded only after a successful write; a failure rethrows and
          ' skips it.
          ResourceVersionManager.SetResourceVersion(Me, platform)
          Log.Info(My.Resources.Model_Strings.NeuronChipFloatingOutput_ConfigureDevice_SendSucceeded)
        Catch ex As Exception
          Log.Error(My.Resources.Model_Strings.NeuronChipFloatingOutput_ConfigureDevice_SendFailed)
          Throw
        End Try
      End If

    End Sub

    Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
      MyBase.ValidateConfiguration(platform)
      ' The close output is checked first, so a pair with neither output assigned reports the
      ' close-output error.
      If (m_CloseOutput.Value = -1) Then
        Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidCloseOutput)
      ElseIf (m_OpenOutput.Value = -1) Then
        Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidOpenOutput)
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Allocates or remove outputs resulting from configuring the current Floating Output.
    ''' </summary>
    ''' <remarks>
    ''' The configuration of this resource can influence the status of others resources. For example the
    ''' Floating Output can enable hardware outputs. This method is used to handle the creation and the
    ''' destruction of the implied resources.
    ''' </remarks>
    Private Sub AcquireSubResources(ByVal configureSubResources As Boolean)
      If (ResourceManager Is Nothing) Then Exit Sub

      ' This locates all the outputs in use with the floating output.
      Dim physicalOutputUsed As New List(Of NeuronChipHardwareOutput)
      ' Outputs whose index no longer matches either assigned output are collected first and freed
      ' in a separate loop, so the relation list is not walked while they are deleted.
      For Each Rel As ResourceRelationship In Me.GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
        If (Rel.ToResource.Index <> m_CloseOutput.Value And Rel.ToResource.Index <> m_OpenOutput.Value) Then
          physicalOutputUsed.Add(CType(Rel.ToResource, NeuronChipHardwareOutput))
        End If
      Next

      ' Free unused output resources
      For Each phOut As NeuronChipHardwareOutput In physicalOutputUsed
        ' A freed output is reset to inactive with signal type 0, and is pushed to the device
        ' before deletion only when configureSubResources is set.
        phOut.Name = String.Empty
        phOut.Active = False
        phOut.SignalType.Value = 0
        phOut.Save()
        If (configureSubResources) Then
          phOut.ConfigureDevice(Me.DevicePlatform)
        End If
        phOut.Delete()
      Next

      Dim createdOutput As New List(Of NeuronChipHardwareOutput)
      Dim allRel As List(Of ResourceRelationship) = Me.GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
      ' With no related outputs, both are created. With one, only the missing one is created. With
      ' two, nothing is created. Unassigned (-1) outputs are always skipped.
      If (allRel.Count = 0) Then
        ' Create 2 new outputs
        If (m_CloseOutput.Value <> -1) Then
          createdOutput.Add(CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), CType(m_CloseOutput.Value, Integer)), NeuronChipHardwareOutput))
        End If
        If (m_OpenOutput.Value <> -1) Then
          createdOutput.Add(CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), CType(m_OpenOutput.Value, Integer)), NeuronChipHardwareOutput))
        End If

      ElseIf (allRel.Count = 1) Then
        ' If the existing output is not the close output, it is taken to be the open one, so the
        ' close output is created.
        If (CType(allRel(0).ToResource, NeuronChipHardwareOutput).Index <> m_CloseOutput.Value) Then
          If (m_CloseOutput.Value <> -1) Then
            createdOutput.Add(CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), CType(m_CloseOutput.Value, Integer)), NeuronChipHardwareOutput))
          End If
        Else
          If (m_OpenOutput.Value <> -1) Then
            createdOutput.Add(CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), CType(m_OpenOutput.Value, Integer)), NeuronChipHardwareOutput))
          End If
        End If
      End If

      ' Create Resource and configure them
      For Each phOuty As NeuronChipHardwareOutput In createdOutput
        ' Signal type 5 marks an output as taken by a floating pair; InsertIntoProject treats it
        ' as a conflict.
        phOuty.SignalType.Value = 5
        phOuty.Save()
        ResourceManager.AddResourceInfo(phOuty)
        phOuty.Active = True
        ResourceManager.AddRelation(Me, phOuty, ResourceRelationshipType.SingleOwnership)
      Next

      ' Handle the configuration of sub-resources
      If (configureSubResources) Then
        For Each rel As ResourceRelationship In GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
          CType(rel.ToResource, NeuronChipHardwareOutput).ConfigureDevice(DevicePlatform)
        Next
      End If

      ' Rename all children
      For Each rel As ResourceRelationship In Me.GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
        ' The lower index is named "Position" and the higher "State", the same rule
        ' GetPositionOutput and GetStateOutput use. With close 4 and open 5, output 4 is
        ' "Position".
        If (rel.ToResource.Index = Math.Min(m_CloseOutput.Value, m_OpenOutput.Value)) Then
          rel.ToResource.Name = "Position"
        Else
          rel.ToResource.Name = "State"
        End If
      Next


    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
      MyBase.OnPropertyChanged(e)

      ' Fix name to children
      If e.PropertyName = "Name" Then
        For Each Rel As ResourceRelationship In Me.GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
          ' Raised with identical old and new values so listeners on each child re-read its name
          ' after the parent's name changes.
          Rel.ToResource.NotifyPropertyChanged(New PropertyChangedEventArgs(Rel.ToResource, "Name", Rel.ToResource.Name, Rel.ToResource.Name))
        Next
      End If

    End Sub

    ' The class will find its hardware out resource
    Public Function GetHardwareOutputResource(ByVal index As Integer) As NeuronChipHardwareOutput
      For Each rel As ResourceRelationship In Me.GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
        If rel.ToResource.Index = index Then
          Return CType(rel.ToResource, NeuronChipHardwareOutput)
        End If
      Next
      Return Nothing
    End Function

    Public Function GetHardwareOutputResource(ByVal name As String) As NeuronChipHardwareOutput
      For Each rel As ResourceRelationship In Me.GetRelationsAsSource(GetType(NeuronChipHardwareOutput))
        If rel.ToResource.Name = name Then
          Return CType(rel.ToResource, NeuronChipHardwareOutput)
        End If
      Next
      Return Nothing
    End Function


    ''' <summary>
    ''' Cleans up the parent properties when the user of the Floating Output is removed.
    ''' </summary>
    ''' <remarks>
    ''' This resource reserves an Index for NeuroChipFloatingOutput block.
    ''' </remarks>
    Public Overrides Sub Delete()
      ' Walks users from the end, so the remaining indices stay valid if a release removes its
      ' entry. Every user must be a FloatingOutput or the cast throws.
      For i As Integer = Me.ResourceUsers.Count - 1 To 0 Step -1
        CType(ResourceUsers(i).User, FloatingOutput).IndexProperty.ReleaseResource()
      Next
      MyBase.Delete()
    End Sub

    Protected Overrides Sub ManageLastUserRemoved(ByVal user As ResourceUserInfo)
    End Sub

    Private Function InsertIntoProject(ByVal placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, ByVal prj As Project, ByVal preferredIndex As Integer, ByVal overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
      'Create the resource
      Dim res As NeuronChipFloatingOutput = CType(prj.ResourceManager.GetResourceInfo(Me.GetType(), preferredIndex), NeuronChipFloatingOutput)
      ' A pair already present at the preferred index is reused untouched and reported as not
      ' newly created.
      If res IsNot Nothing Then
        ' The object already exist
        Return New CustomProjectResourceInsertionResult(res, False)
      End If

      ' Get next available index
      res = CType(prj.ResourceManager.CreateNextResource(Me.GetType(), Nothing), NeuronChipFloatingOutput)

      'Create 2 new outputs
      Dim CloseOuty As NeuronChipHardwareOutput = CType(prj.ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), OpenOutput.Value), NeuronChipHardwareOutput)
      Dim OpenOuty As NeuronChipHardwareOutput = CType(prj.ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), CloseOutput.Value), NeuronChipHardwareOutput)
      Dim CanCreate As Boolean = True

      'Check the conflict and throw a warning
      If CloseOuty IsNot Nothing Then
        ' An output that is active, or already marked with signal type 5, counts as used, so the
        ' pair is inserted without outputs.
        If CloseOuty.Active OrElse (CloseOuty.SignalType.Value = 5) Then
          CanCreate = False
        End If
      End If

      If OpenOuty IsNot Nothing Then
        If OpenOuty.Active OrElse (OpenOuty.SignalType.Value = 5) Then
          CanCreate = False
        End If
      End If

      ' Settings are copied even on conflict. CopyTo saves, and saving can create relations to the
      ' copied output indices, which the conflict branch below removes again.
      CopyTo((res))
      res.Name = Me.Name
      res.Description = Me.Description

      If Not CanCreate Then
        'Error Message and return
        res.OpenOutput.Value = -1
        res.CloseOutput.Value = -1
        For Each rel As ResourceRelationship In res.GetRelationsAsSource
          prj.ResourceManager.RemoveRelation(rel.FromResource, rel.ToResource)
        Next
        ErrorManager.LogMessage("Unable to insert the resource """ & Me.Name & """ because the Open or the Close Output is already used in the project.", "Floating resource", MessageSeverity.Warning)
      Else
        'Add the 2 hardware outputs
        prj.ResourceManager.AddRelation(res, CloseOuty, ResourceRelationshipType.SingleOwnership)
        prj.ResourceManager.AddRelation(res, OpenOuty, ResourceRelationshipType.SingleOwnership)
      End If

      ' Returned as created even when the outputs were dropped because of a conflict; only a
      ' warning is logged.
      Return New CustomProjectResourceInsertionResult(res, True)
    End Function

    Public Function GetPositionOutput() As NeuronChipHardwareOutput
      If (Math.Min(m_CloseOutput.Value, m_OpenOutput.Value) = m_CloseOutput.Value) Then
        Return CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), m_CloseOutput.Value), NeuronChipHardwareOutput)
      Else
        Return CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), m_OpenOutput.Value), NeuronChipHardwareOutput)
      End If
    End Function

    Public Function GetStateOutput() As NeuronChipHardwareOutput
      If (Math.Min(m_CloseOutput.Value, m_OpenOutput.Value) = m_CloseOutput.Value) Then
        Return CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), m_OpenOutput.Value), NeuronChipHardwareOutput)
      Else
        Return CType(ResourceManager.CreateInactiveResource(GetType(NeuronChipHardwareOutput), m_CloseOutput.Value), NeuronChipHardwareOutput)
      End If
    End Function


    Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
      Dim resTo As NeuronChipFloatingOutput = TryCast(resource, NeuronChipFloatingOutput)
      If resTo IsNot Nothing Then
        ' The start output is not copied; it is derived from these values whenever settings are
        ' written.
        resTo.CloseOutput.RawValue = Me.CloseOutput.RawValue
        resTo.OpenOutput.RawValue = Me.OpenOutput.RawValue
        resTo.MinPulseOn.RawValue = Me.MinPulseOn.RawValue
        resTo.MinPulseOff.RawValue = Me.MinPulseOff.RawValue
        resTo.DriveTime.RawValue = Me.DriveTime.RawValue
        resTo.Direction.RawValue = Me.Direction.RawValue
        resTo.Save()
      End If
    End Sub


    ''' <summary>
    ''' Holds deserialization data from the serialization constructor until InternalSetupResource
    ''' consumes it.
    ''' </summary>
    <NonSerialized()> _
    Private m_SerializedData As SerializationInfo

  End Class

End Namespace
