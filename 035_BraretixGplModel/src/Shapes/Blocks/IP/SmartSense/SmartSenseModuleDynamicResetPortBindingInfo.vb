' Wraps a collection of memory element reset infos as a dynamic port binding. Another binding
' counts as equal only if it is also a reset binding whose reset infos match by element type,
' index and reset value, in any order.
Imports Braretix.Gpl.Model.Compilation.IP

Namespace Shapes.Blocks.IP.SmartSense

    Public Class SmartSenseModuleDynamicResetPortBindingInfo
        Inherits SmartSenseModuleDynamicPortBindingInfo

        Public ReadOnly Property ElementResetInfos As IPMemoryElementResetInfoCollection
            Get
                ' CType raises an InvalidCastException if BoundObject holds anything other than
                ' this collection type.
                Return CType(BoundObject, IPMemoryElementResetInfoCollection)
            End Get
        End Property

        Public Sub New(ByVal elementResetInfos As IPMemoryElementResetInfoCollection)
            MyBase.New(elementResetInfos)
        End Sub

        Protected Overrides Function IsBindingInfoEqual(ByVal otherInstancce As SmartSenseModuleDynamicPortBindingInfo) As Boolean

            ' TryCast yields Nothing both for Nothing and for any other binding subclass, so such
            ' inputs compare unequal.
            Dim otherObj As SmartSenseModuleDynamicResetPortBindingInfo = TryCast(otherInstancce, SmartSenseModuleDynamicResetPortBindingInfo)
            If otherObj Is Nothing Then
                Return False
            ElseIf ReferenceEquals(otherObj, Me) Then
                Return True
            Else
                Return AreElementResetInfosEqual(otherObj.ElementResetInfos)
            End If
        End Function

        Private Function AreElementResetInfosEqual(ByVal otherElementResetInfos As IPMemoryElementResetInfoCollection) As Boolean

            If otherElementResetInfos.Count <> ElementResetInfos.Count Then
                Return False
            End If

            ' After the counts match, each of the other's items needs some item here with the same
            ' three fields, and Object.Equals treats two Nothing reset values as equal. Duplicates
            ' are not paired off, so {A, A, B} and {A, B, B} compare equal.
            For Each elementResetInfo As IPMemoryElementResetInfo In otherElementResetInfos
                If Not ElementResetInfos.Any(Function(e) e.ElementType = elementResetInfo.ElementType AndAlso
                                                           e.ElementIndex = elementResetInfo.ElementIndex AndAlso
                                                           Object.Equals(e.ResetValue, elementResetInfo.ResetValue)) Then
                    Return False
                End If
            Next

            Return True

        End Function

    End Class

End Namespace
