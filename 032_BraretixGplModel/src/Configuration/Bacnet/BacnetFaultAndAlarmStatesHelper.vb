' Converts between a 32-bit set of enumeration-state flags and a semicolon-separated list of state
' names, where bit i stands for member i of the enumeration. Only the first 32 members can be
' represented, and later members are ignored by all three conversions.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Bacnet
Imports System.Linq

Namespace Configuration.Bacnet
    Public Class BacnetFaultAndAlarmStatesHelper

#Region "Constants"

        Public Const FaultAndAlarmEmptyValues As String = "No values"
        Private Const NumberOfStatesSupportingAlarm As Integer = 32

#End Region

#Region "Variables"

        Private m_Resource As BacnetObjectResource

#End Region

#Region "Methods"

        Public Shared Function FormatEnumStateNames(ByVal enumeration As Enumeration, ByVal stateFlags As UInt32) As String
            Dim result As String = String.Empty

            If enumeration IsNot Nothing Then
                ' Example: with members A, B and C, flags 5 (bits 0 and 2) give "A;C"; flags with
                ' no matching member, or a Nothing enumeration, return FaultAndAlarmEmptyValues.
                For i As Integer = 0 To Math.Min(enumeration.Members.Count, NumberOfStatesSupportingAlarm) - 1
                    Dim currentMask As UInt32 = CType(1, UInt32)
                    currentMask = currentMask << i
                    If (stateFlags And currentMask) = currentMask Then
                        If Not String.IsNullOrEmpty(result) Then
                            result = result & ";"
                        End If

                        result = result & enumeration.Members(i).TextValue
                    End If
                Next
            End If

            If String.IsNullOrEmpty(result) Then
                Return FaultAndAlarmEmptyValues
            End If

            Return result
        End Function

        Public Shared Function FormatBitsValue(ByVal enumeration As Enumeration, ByVal stateNames As String) As UInt32
            ' Names are split on ';' and matched with List.Contains, so matching is exact and
            ' case-sensitive and unknown names are ignored; stateNames must not be Nothing.
            Dim stateNamesList As New List(Of String)(stateNames.Split(";"c))

            Dim bitFieldSelectionProperty As New BitFieldProperty(Nothing, "SelectionBits", NumberOfStatesSupportingAlarm)

            If enumeration IsNot Nothing Then
                For i As Integer = 0 To Math.Min(enumeration.Members.Count, NumberOfStatesSupportingAlarm) - 1
                    bitFieldSelectionProperty.Bits(i).Value = stateNamesList.Contains(enumeration.Members(i).TextValue)
                Next
            End If

            ' The bit field becomes a UInt32 through its big-endian binary form; a Nothing
            ' enumeration leaves every bit False.
            Return Braretix.Shared.Tools.BinaryConverter.ToUInt32(bitFieldSelectionProperty.GetBinaryData(Braretix.Shared.Tools.Endianness.BigEndian))
        End Function

        Public Shared Function CleanupUnapplicableEnumStates(ByVal enumeration As Enumeration, ByVal stateFlags As UInt32) As UInt32
            Dim newStateFlags As UInt32 = CType(0, UInt32)

            If enumeration IsNot Nothing Then
                ' Keeps only the flags for bits below the member count: with 3 members, flags 26
                ' (bits 1, 3 and 4) become 2; a Nothing enumeration gives 0.
                For i As Integer = 0 To Math.Min(enumeration.Members.Count, NumberOfStatesSupportingAlarm) - 1
                    Dim currentMask As UInt32 = CType(1, UInt32)
                    currentMask = currentMask << i
                    If (stateFlags And currentMask) = currentMask Then
                        newStateFlags = newStateFlags Or currentMask
                    End If
                Next
            End If

            Return newStateFlags
        End Function
#End Region


    End Class
End Namespace
