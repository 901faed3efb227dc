' Drives the flow-calibration network variable of a neuron chip VAV device through its balancing
' steps. The constructor finds that variable on the platform's device. When a flow format is also
' given, it switches the variable to the matching calibration format. Each command method writes a
' command name into the variable's first field, and some also write a number into the second field
' (damper percent) or the third field (flow), then call Save. The variable is the only state the
' methods share, and nothing here clears the second or third field between commands.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon

Namespace Configuration.NeuronChip

Public Class NeuronChipVavBalancingManager

    '''<summary>The platform associated with the neuron chip.</summary>
    Private m_Platform As Platforms.Platform

    ''' <summary>Get the platform on which the manager apply the changes.</summary>
    Public ReadOnly Property Platform As Platforms.Platform
        Get
            Return m_Platform
        End Get
    End Property

    '''<summary> nviFlowCalib network variable used to send the balancing commands to the device.</summary>
    Private m_NVFlowCalib As Braretix.Network.Data.Lon.INetworkVariable

    ''' <summary>Initialize the balancing manager with a neuron chip platform.</summary>
    Public Sub New(ByVal platform As Platforms.NeuronChip.NeuronChipPlatform)
        Me.m_Platform = platform
        ' The platform is cast back to NeuronChipPlatform to reach its Device, whose entity tree
        ' is queried for the network variable under LonMarkObjects whose ProgrammaticName is
        ' nviFlowCalib.
        Me.m_NVFlowCalib = CType(CType(CType(Me.Platform, Platforms.NeuronChip.NeuronChipPlatform).Device, Braretix.Network.Data.RootEntity).GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nviFlowCalib"), Braretix.Network.Data.Lon.INetworkVariable)
    End Sub

    ''' <summary>Initialize the balancing manager with a neuron chip platform and the flow format.</summary>
    Public Sub New(ByVal platform As Platforms.NeuronChip.NeuronChipPlatform, ByVal flowFormat As Braretix.Network.Data.Lon.TypeFormatInfo)
        Me.New(platform)
        Dim calibratedFlowFormat As Braretix.Network.Data.Lon.TypeFormatInfo
        ' Names are compared case-insensitively, so for example "snvt_flow#si" still maps to
        ' "UNVT_flow_calib#SI", which is resolved against the device's program ID.
        If flowFormat.FormatName.Equals("SNVT_flow#SI", StringComparison.InvariantCultureIgnoreCase) Then
            calibratedFlowFormat = New Braretix.Network.Data.Lon.TypeFormatInfo("UNVT_flow_calib#SI", Braretix.Network.Data.Lon.Drf.FileScope.First, CType(platform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId)
        ElseIf flowFormat.FormatName.Equals("UNVT_flow#SI_m3h", StringComparison.InvariantCultureIgnoreCase) Then
            calibratedFlowFormat = New Braretix.Network.Data.Lon.TypeFormatInfo("UNVT_flow_calib#SI_m3h", Braretix.Network.Data.Lon.Drf.FileScope.First, CType(platform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId)
        ElseIf flowFormat.FormatName.Equals("SNVT_flow#US", StringComparison.InvariantCultureIgnoreCase) Then
            calibratedFlowFormat = New Braretix.Network.Data.Lon.TypeFormatInfo("UNVT_flow_calib#US", Braretix.Network.Data.Lon.Drf.FileScope.First, CType(platform.Device, Braretix.Network.Data.Lon.LonDevice).ProgramId)
        Else
            ' Any other flow format throws before ChangeFormat runs, so the variable found by
            ' Me.New keeps its current format.
            Throw New InvalidExpressionException(My.Resources.Model_Strings.NeuronChipVavBalancingManager_New_InvalidFormat)
        End If
        Me.m_NVFlowCalib.ChangeFormat(calibratedFlowFormat, False)


    End Sub

    Public Sub InitializeDamper()
        ' Only the first field is written, so Save sends whatever values the second and third
        ' fields already hold.
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "DO_DAMPER_INIT"
        Me.m_NVFlowCalib.Save()
    End Sub

    Public Sub GoToDamperPosition(ByVal position As Double)
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "GOTO_PERCENT"
        ' The percentage goes to the second field, while the flow commands use the third field
        ' instead.
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(1), Braretix.Shared.Properties.ObjectProperty).Value = position
        Me.m_NVFlowCalib.Save()
    End Sub

    Public Sub CalibrateZeroPression()
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "DO_ZERO_CALIB"
        Me.m_NVFlowCalib.Save()
    End Sub

    Public Sub GoToFlowSetpoint(ByVal flowSetpint As Double)
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "GOTO_FLOW"
        ' Only the third field changes here, so a damper percentage written earlier stays in the
        ' second field.
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(2), Braretix.Shared.Properties.ObjectProperty).Value = flowSetpint
        Me.m_NVFlowCalib.Save()
    End Sub

    Public Sub CalibrateHiPoint(ByVal flowCalibrationPoint As Double)
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "DO_HI_POINT_CALIB"
        ' Like GoToFlowSetpoint, the calibration point is carried in the third field alongside the
        ' DO_HI_POINT_CALIB command.
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(2), Braretix.Shared.Properties.ObjectProperty).Value = flowCalibrationPoint
        Me.m_NVFlowCalib.Save()
    End Sub

    Public Sub ResetCalibration()
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "RESET_CALIBRATION"
        Me.m_NVFlowCalib.Save()
    End Sub

    Public Sub NormalOperation()
        ' As in every command here, the field change is followed by Save on the same variable.
        CType(Me.m_NVFlowCalib.RootFieldNode.Nodes(0), Braretix.Shared.Properties.ObjectProperty).Value = "NORMAL_OPERATION"
        Me.m_NVFlowCalib.Save()
    End Sub

End Class

End Namespace
