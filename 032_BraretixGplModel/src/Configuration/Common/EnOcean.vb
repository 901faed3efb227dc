' Defines equipment profile codes and a check for the rocker-switch ones. RockerSwitches holds six
' of the enum values as plain integers, so IsRockerSwitch can match a raw profile number, and
' codes such as EEP_A5_06_01 are not counted.
Namespace Configuration.Common
    Public Class EnOcean
        Public Shared RockerSwitches As Integer() = New Integer() {
                    EquipmentProfile.EEP_05_02_01,
                    EquipmentProfile.EEP_05_02_02,
                    EquipmentProfile.EEP_05_03_01,
                    EquipmentProfile.EEP_F6_02_01,
                    EquipmentProfile.EEP_F6_02_02,
                    EquipmentProfile.EEP_F6_03_01
                }

        ''' <summary>
        ''' Each value stores the name's three hex fields in reverse byte order, e.g. EEP_F6_02_01
        ''' is &amp;H102F6.
        ''' </summary>
        Public Enum EquipmentProfile
            EEP_05_02_01 = &H10205
            EEP_05_02_02 = &H20205
            EEP_05_03_01 = &H10305
            EEP_07_06_01 = &H10607
            EEP_F6_02_01 = &H102F6
            EEP_F6_02_02 = &H202F6
            EEP_F6_03_01 = &H103F6
            EEP_A5_06_01 = &H106A5
            EEP_A5_06_02 = &H206A5
        End Enum


        Public Enum RockerToggleMode
            Normal
            Momentary
            Toggle
        End Enum

        Public Shared Function IsRockerSwitch(eep As Integer) As Boolean
            Return Not Array.IndexOf(Of Integer)(RockerSwitches, eep) = -1
        End Function

    End Class
End Namespace
