' Rebuilds the device-side fields and project-side properties that a NeuronChip mode-and-value
' wrapper reads and writes. It matches the resource's runtime type to the platform lookup that
' fits it.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data.Lon.Drf

Namespace UIPlatforms.ResourceViewers.NeuronChip

    Partial Public Class ModeAndValueResourceWrapper

        ''' <summary>
        ''' Looks up the device fields of the resource (value, and the manual/auto mode where the
        ''' resource has one) and takes the values stored in the project as the editable copies.
        ''' The wrapper is valid when the device holds a value field for the resource.
        ''' </summary>
        Private Sub ReloadModeAndValueFields()
            ' On any other platform TryCast yields Nothing, so no device field is found and the
            ' wrapper ends up invalid.
            Dim platform As NeuronChipPlatform = TryCast(Me.Resource.DevicePlatform, NeuronChipPlatform)
            Dim index As Integer = Me.Resource.Index

            ' Both fields are cleared first, so a reload that finds nothing does not keep fields
            ' from an earlier device.
            m_ValueField = Nothing
            m_ModeField = Nothing

            If platform IsNot Nothing AndAlso platform.Device IsNot Nothing Then
                ' Select Case True takes the first case whose test is True, so the order of these
                ' type checks decides which lookup runs.
                Select Case True
                    Case TypeOf Me.Resource Is NeuronChipConstantResource
                        ' Constants have a value field only, and m_ModeField stays Nothing for
                        ' them.
                        m_ValueField = platform.GetConstantField(index, TypeOf Me.Resource Is NeuronChipConstantNumeric)
                    Case TypeOf Me.Resource Is NeuronChipVariableResource
                        m_ValueField = platform.GetVariableField(index, TypeOf Me.Resource Is NeuronChipVariableNumeric, False)
                        ' The same lookup is made twice: False asks for the value field and True
                        ' for the mode field. A mode node that is not a BitFieldTreeNode leaves
                        ' m_ModeField Nothing.
                        m_ModeField = TryCast(platform.GetVariableField(index, TypeOf Me.Resource Is NeuronChipVariableNumeric, True), BitFieldTreeNode)
                    Case TypeOf Me.Resource Is NeuronChipHardwareInput, TypeOf Me.Resource Is NeuronChipHardwareOutput
                        m_ValueField = platform.GetHardwareIOField(index, TypeOf Me.Resource Is NeuronChipHardwareInput, False)
                        m_ModeField = TryCast(platform.GetHardwareIOField(index, TypeOf Me.Resource Is NeuronChipHardwareInput, True), BitFieldTreeNode)
                    Case TypeOf Me.Resource Is NeuronChipWirelessInputResource, TypeOf Me.Resource Is NeuronChipSmartSensorOutputResource
                        m_ValueField = platform.GetComInputField(index, TypeOf Me.Resource Is NeuronChipWirelessInputResource, False)
                        m_ModeField = TryCast(platform.GetComInputField(index, TypeOf Me.Resource Is NeuronChipWirelessInputResource, True), BitFieldTreeNode)
                End Select
            End If

            ' IModifyValue is tested before the constant type, so a resource matching both takes
            ' its value and mode from IModifyValue.
            If TypeOf Me.Resource Is IModifyValue Then
                m_ValueProperty = CType(Me.Resource, IModifyValue).Value
                m_ModeProperty = CType(Me.Resource, IModifyValue).Mode
            ElseIf TypeOf Me.Resource Is NeuronChipConstantResource Then
                m_ValueProperty = CType(Me.Resource, NeuronChipConstantResource).ConstantValue
            End If

            ' Validity rests on the device field alone. Project properties found above do not make
            ' the wrapper valid on their own.
            m_IsValid = m_ValueField IsNot Nothing
        End Sub

    End Class

End Namespace
