' Specializes a lookup table entry so that both coordinates are scalar properties carrying units.
' The base class obtains its X and Y properties through the overridden factory methods. The
' shadowing XValue and YValue then return those properties already cast to the unit-aware type.
Option Strict On
Option Explicit On
Imports Braretix.Gpl.Model.Configuration.Common.Behaviors

Namespace Configuration.Common

    Public Class LookupTableEntryWithUnits
        Inherits LookupTableEntry

        Public Overloads ReadOnly Property XValue As ScalarWithUnitsProperty
            Get
                ' The cast holds because CreateXProperty below builds a ScalarWithUnitsProperty;
                ' any other type would raise InvalidCastException, and the same holds for YValue.
                Return CType(MyBase.XValue, ScalarWithUnitsProperty)
            End Get
        End Property


        Public Overloads ReadOnly Property YValue As ScalarWithUnitsProperty
            Get
                Return CType(MyBase.YValue, ScalarWithUnitsProperty)
            End Get
        End Property


        Public Sub New(ByVal lookupTable As LookupTable, ByVal name As String, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(lookupTable, name, xType, yType)
        End Sub


        Public Sub New(ByVal name As String, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            ' Creates an entry not attached to any table.
            MyBase.New(Nothing, name, xType, yType)
        End Sub


        Protected Overrides Overloads Function CreateXProperty(ByVal xType As ScalarPropertyType) As ScalarProperty
            Return New ScalarWithUnitsProperty(Me, "X", xType)
        End Function


        Protected Overrides Overloads Function CreateYProperty(ByVal yType As ScalarPropertyType) As ScalarProperty
            Return New ScalarWithUnitsProperty(Me, "Y", yType)
        End Function
    End Class


End Namespace
