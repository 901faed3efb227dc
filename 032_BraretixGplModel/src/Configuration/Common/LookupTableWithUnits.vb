' Extends the lookup table chain with units. The property creates a LookupTableWithUnits, which in
' turn creates LookupTableEntryWithUnits entries, so every entry exposes unit-aware X and Y
' values. The table's unit setters and the property's measurement-system change apply one setting
' to all entries at once. The typed For Each loops cast each entry and would raise
' InvalidCastException on an entry of another type.
Option Strict On
Option Explicit On
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration.Common.Behaviors

Namespace Configuration.Common

    Public Class LookupTableWithUnitsProperty
        Inherits LookupTableProperty
        Implements IChangeableMeasurementSystem

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(owner, name, numberOfEntries, xType, yType)
        End Sub


        ''' <summary>
        ''' Passes itself as owner of the new table.
        ''' </summary>
        Protected Overrides Function CreateLookupTable(ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType) As LookupTable
            Return New LookupTableWithUnits(Me, numberOfEntries, xType, yType)
        End Function

        ''' <summary>
        ''' Converts both axes of every entry, so the whole table switches system together.
        ''' </summary>
        Public Sub ChangeMeasurementSystem(newSystem As MeasurementSystem) Implements IChangeableMeasurementSystem.ChangeMeasurementSystem
            For Each entry As LookupTableEntryWithUnits In Me.Value.Entries
                entry.XValue.ChangeMeasurementSystem(newSystem)
                entry.YValue.ChangeMeasurementSystem(newSystem)
            Next
        End Sub
    End Class


    Public Class LookupTableWithUnits
        Inherits LookupTable


        Public Sub New()
        End Sub


        Public Sub New(ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(numberOfEntries, xType, yType)
        End Sub


        Public Sub New(ByVal owner As Object, ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(owner, numberOfEntries, xType, yType)
        End Sub

        Protected Overrides Function CreateLookupTableEntry(ByVal name As String, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType) As LookupTableEntry
            Return New LookupTableEntryWithUnits(Me, name, xType, yType)
        End Function


        ''' <summary>
        ''' Sets the X Units of every entry, while SetXBaseUnits calls each X value's SetBaseUnits
        ''' instead; the Y methods below do the same for the Y axis.
        ''' </summary>
        Public Sub SetXUnits(ByVal units As Unit)
            For Each entry As LookupTableEntryWithUnits In Me.Entries
                entry.XValue.Units = units
            Next
        End Sub

        Public Sub SetXBaseUnits(ByVal units As Unit)
            For Each entry As LookupTableEntryWithUnits In Me.Entries
                entry.XValue.SetBaseUnits(units)
            Next
        End Sub


        Public Sub SetYUnits(ByVal units As Unit)
            For Each entry As LookupTableEntryWithUnits In Me.Entries
                entry.YValue.Units = units
            Next
        End Sub

        Public Sub SetYBaseUnits(ByVal units As Unit)
            For Each entry As LookupTableEntryWithUnits In Me.Entries
                entry.YValue.SetBaseUnits(units)
            Next

        End Sub

    End Class


End Namespace
