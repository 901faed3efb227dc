' Converts a numeric value into the form used to write a BACnet present value, chosen by the
' target object's type; the class has only shared members and a private constructor.
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.Bacnet
    Public NotInheritable Class BacnetObjectPropertyHelper

        Private Sub New()
        End Sub

        Public Shared Function GetPresentValueToWrite(ByVal objectid As ObjectIdentifier, ByVal value As Object) As Object
            Dim result As Object = Nothing

            ' NaN yields Nothing. Binary types map 0 to Inactive and other values to Active,
            ' multi-state types round (2.6 becomes 3), and all other types become Single.
            If Not Single.IsNaN(CSng(value)) Then
                Select Case objectid.ObjectType
                    Case ObjectType.BinaryInput, ObjectType.BinaryOutput, ObjectType.BinaryValue
                        If value = 0 Then
                            result = BinaryPV.Inactive
                        Else
                            result = BinaryPV.Active
                        End If
                    Case ObjectType.MultiStateInput, ObjectType.MultiStateOutput, ObjectType.MultiStateValue
                        result = CUInt(value)
                    Case Else
                        result = CSng(value)
                End Select
            End If

            Return result
        End Function

    End Class
End Namespace
