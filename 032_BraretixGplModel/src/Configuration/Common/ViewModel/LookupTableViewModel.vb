' Wraps a lookup table model for editing: LookupTableViewModel holds one LookupTableEntryViewModel
' per model entry. Each entry exposes the model entry's X and Y as unit-bearing single values
' linked through AddViewModelPropertyWithReference. The table fills its Entries collection during
' InitializeViewProperties by asking the ViewModelManager for each model entry's view model, in
' model order. The other table methods loop over that collection to set, reset or measure values,
' or to add or remove range and precision attributes. Clone and CopyTo transfer values by
' position.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Network.Data

Namespace Configuration.Common.ViewModel
    ''' <summary>
    ''' Edits one LookupTableEntry. Its display name comes from where the entry sits in its owning
    ''' table.
    ''' </summary>
    Public Class LookupTableEntryViewModel
        Inherits ResourcePropertyViewModel

        ''' <summary>
        ''' We snap our models to a binding substructure which doesn't include the name & description
        ''' prop, but we need these twp for validation rules ( function of entry index )
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <BindableProperty(False)>
        Public ReadOnly Property XValue As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("XValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <BindableProperty(False)>
        Public ReadOnly Property YValue As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("YValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HasValues As Boolean
            Get
                ' An entry whose X and Y are both zero counts as empty, which is the state
                ' ResetValues leaves. An entry of (0, 2.5) still has values.
                Return (Me.XValue.Value <> 0 OrElse Me.YValue.Value <> 0)
            End Get
        End Property

        Public Sub New(ByVal owner As LookupTableEntry)
            ' The name is computed before the base constructor runs, from the entry's position at
            ' that moment; later reordering does not rename it.
            MyBase.New(owner, LookupTableEntryViewModel.GetEntryName(owner))
        End Sub

        Private Shared Function GetEntryName(ByVal value As LookupTableEntry) As String
            Dim entryName = "Entry"

            ' The entry's Owner is assumed to be a LookupTable; a different owner type makes this
            ' cast throw.
            Dim owner = CType(value.Owner, LookupTable)
            If owner.Entries.Contains(value) Then
                ' Numbering starts at 1, so the entry at index 2 is named "Entry #3". An entry not
                ' found in the table keeps the plain name "Entry".
                entryName = String.Format("{0} #{1}", entryName, owner.Entries.IndexOf(value) + 1)
            End If

            Return entryName
        End Function

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            Dim modelEntry = CType(Me.ModelObject, LookupTableEntry)

            ' Each view property is paired with its model counterpart, so the view's X and Y
            ' follow the model entry's values.
            Me.AddViewModelPropertyWithReference(modelEntry.XValue, New PropertyWithUnits(Of Single)(Me, "XValue"))
            Me.AddViewModelPropertyWithReference(modelEntry.YValue, New PropertyWithUnits(Of Single)(Me, "YValue"))

            ' The base units are set here once and can still be changed later through
            ' SetBaseUnits, which SetXValuesUnit and SetYValuesUnit call on every entry.
            Me.XValue.FreezeUnits = True
            Me.YValue.FreezeUnits = True

        End Sub

        Public Sub SetValues(ByVal xValue As Double, ByVal yValue As Double)
            ' Doubles are narrowed to Single, so values keep only about seven significant digits;
            ' 1.23456789 is stored as roughly 1.234568.
            Me.XValue.Value = CSng(xValue)
            Me.YValue.Value = CSng(yValue)
        End Sub

        Public Sub ResetValues()
            Me.XValue.Value = 0
            Me.YValue.Value = 0
        End Sub

        Public Sub UpdateViewModel()
            Me.ReinitializeViewProperties()
        End Sub

    End Class

    Public Class LookupTableViewModel
        Inherits ResourcePropertyViewModel

        ''' <summary>
        ''' We snap our models to a binding substructure which doesn't include the name & description
        ''' prop, but we need these twp for validation rules ( function of entry index )
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        Public ReadOnly Property Entries As GenericProperty(Of ObjectPropertyContainerCollection(Of LookupTableEntryViewModel))
            Get
                Return DirectCast(Me.Properties("Entries"), GenericProperty(Of ObjectPropertyContainerCollection(Of LookupTableEntryViewModel)))
            End Get
        End Property

        Public Sub New(ByVal prop As LookupTableProperty)
            MyBase.New(prop)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' A fresh Entries property with an empty collection is added on each initialization.
            Me.AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of LookupTableEntryViewModel))(Me, "Entries", New ObjectPropertyContainerCollection(Of LookupTableEntryViewModel)))

            Dim modelProp = CType(Me.ModelObject, LookupTableProperty)

            Me.Entries.Value.Clear()
            For i As Integer = 0 To modelProp.Value.Entries.Count - 1
                ' Each model entry is mapped to the view model the manager already holds for it,
                ' which keeps positions aligned with the model's Entries list.
                Me.Entries.Value.Add(CType(Me.ViewModelManager.GetViewModelObject(modelProp.Value.Entries(i)), LookupTableEntryViewModel))
            Next

        End Sub

        Public Overrides Sub CopyTo(ByVal target As Braretix.Shared.Properties.Component)
            Dim lookupTargetObject = TryCast(target, LookupTableViewModel)

            ' A target that is not a LookupTableViewModel receives nothing.
            If lookupTargetObject IsNot Nothing Then

                For i As Integer = 0 To Me.Entries.Value.Count - 1


                    ' Copying stops at the shorter table: copying 5 entries into a table of 3
                    ' fills only the first 3, and the source's last 2 are ignored.
                    If lookupTargetObject.Entries.Value.Count <= i Then Exit For

                    lookupTargetObject.Entries.Value(i).SetValues(Me.Entries.Value(i).XValue.Value, Me.Entries.Value(i).YValue.Value)

                Next
            End If

        End Sub

        Public Overrides Function Clone() As Braretix.Shared.Properties.Component
            ' The clone wraps the same model property, so its entry count matches this table
            ' before any values are copied.
            Dim newLookupTable As New LookupTableViewModel(CType(Me.ModelObject, LookupTableProperty))
            Me.CopyTo(newLookupTable)

            ' Save is called only after CopyTo, so the clone is saved with this table's X and Y
            ' values.
            newLookupTable.Save()

            Return newLookupTable
        End Function

        Public Sub ResetValues()
            For Each entry In Me.Entries.Value
                entry.ResetValues()
            Next
        End Sub

        Public Sub ResetValuesFromIndex(ByVal startIndex As Integer)
            ' A startIndex at or past the entry count resets nothing; index 2 in a table of 5
            ' clears the last three entries.
            For i = startIndex To Me.Entries.Value.Count - 1
                Me.Entries.Value(i).ResetValues()
            Next
        End Sub

        Public Function GetMinimumXValue() As Double
            ' With no entries, Double.MaxValue is returned unchanged.
            Dim result As Double = Double.MaxValue

            For Each entry In Me.Entries.Value
                If entry.XValue.Value < result Then
                    result = entry.XValue.Value
                End If
            Next

            Return result
        End Function

        Public Function GetMinimumYValue() As Double
            Dim result As Double = Double.MaxValue
            Dim firstEntry As Boolean = True

            For Each entry In Me.Entries.Value
                ' The first entry's Y is always taken, and later entries count only when their X
                ' is non-zero. For (0,5), (0,1), (2,3) the result is 3, because (0,1) is skipped.
                If firstEntry OrElse (entry.XValue.Value <> 0 AndAlso entry.YValue.Value < result) Then
                    result = entry.YValue.Value
                End If
                firstEntry = False
            Next

            Return result
        End Function

        Public Function GetMaximumXValue() As Double
            ' Double.MinValue is the most negative Double, so any entry beats it; with no entries
            ' it is returned unchanged.
            Dim result As Double = Double.MinValue

            For Each entry In Me.Entries.Value
                If entry.XValue.Value > result Then
                    result = entry.XValue.Value
                End If
            Next

            Return result
        End Function

        Public Function GetMaximumYValue() As Double
            Dim result As Double = Double.MinValue

            For Each entry In Me.Entries.Value
                If entry.YValue.Value > result Then
                    result = entry.YValue.Value
                End If
            Next

            Return result
        End Function

        Public Sub SetXValues(ByVal startIndex As Integer, ByVal ParamArray values() As Double)
            ' Values fill consecutive entries from startIndex, and extra values past the table end
            ' are dropped. With startIndex 2, values 1, 2, 3 and a table of 4 entries, entries 2
            ' and 3 get 1 and 2.
            For i = startIndex To startIndex + values.Length - 1
                If i >= Me.Entries.Value.Count Then Exit For

                Me.Entries.Value(i).XValue.Value = CSng(values(i - startIndex))
            Next
        End Sub

        Public Sub SetYValues(ByVal startIndex As Integer, ByVal ParamArray values() As Double)
            For i = startIndex To startIndex + values.Length - 1
                If i >= Me.Entries.Value.Count Then Exit For

                Me.Entries.Value(i).YValue.Value = CSng(values(i - startIndex))
            Next

        End Sub

        Public Sub SetXValuesUnit(ByVal unit As Unit)
            For Each entry In Me.Entries.Value
                entry.XValue.SetBaseUnits(unit)
            Next
        End Sub

        Public Sub SetYValuesUnit(ByVal unit As unit)
            For Each entry In Me.Entries.Value
                entry.YValue.SetBaseUnits(unit)
            Next
        End Sub

        Public Sub SetXValuesRange(ByVal minimumValue As Double, ByVal maximumValue As Double)
            For Each entry In Me.Entries.Value
                ' Every call adds a new RangeAttribute to each entry, and ResetXValuesRange
                ' removes it by type.
                entry.XValue.AddAttribute(New RangeAttribute(minimumValue, maximumValue))
            Next
        End Sub

        Public Sub SetYValuesRange(ByVal minimumValue As Double, ByVal maximumValue As Double)
            For Each entry In Me.Entries.Value
                entry.YValue.AddAttribute(New RangeAttribute(minimumValue, maximumValue))
            Next
        End Sub

        Public Sub ResetXValuesRange()
            For Each entry In Me.Entries.Value
                entry.XValue.RemoveAttribute(Of RangeAttribute)()
            Next
        End Sub

        Public Sub ResetYValuesRange()
            For Each entry In Me.Entries.Value
                entry.YValue.RemoveAttribute(Of RangeAttribute)()
            Next
        End Sub

        Public Sub SetXValuesPrecision(ByVal numberOfDecimals As Integer)
            For Each entry In Me.Entries.Value
                ' Every call adds a new NumericPrecisionAttribute to each entry, and
                ' ResetXValuesPrecision removes it by type.
                entry.XValue.AddAttribute(New NumericPrecisionAttribute(numberOfDecimals))
            Next
        End Sub

        Public Sub SetYValuesPrecision(ByVal numberOfDecimals As Integer)
            For Each entry In Me.Entries.Value
                entry.YValue.AddAttribute(New NumericPrecisionAttribute(numberOfDecimals))
            Next
        End Sub

        Public Sub ResetXValuesPrecision()
            For Each entry In Me.Entries.Value
                entry.XValue.RemoveAttribute(Of NumericPrecisionAttribute)()
            Next
        End Sub

        Public Sub ResetYValuesPrecision()
            For Each entry In Me.Entries.Value
                entry.YValue.RemoveAttribute(Of NumericPrecisionAttribute)()
            Next
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Each entry is disposed before the list is cleared, so the collection is left holding
            ' no disposed entries.
            If disposing AndAlso Me.Entries.Value IsNot Nothing Then
                For Each entry In Me.Entries.Value
                    entry.Dispose()
                Next

                Me.Entries.Value.Clear()
            End If

            MyBase.Dispose(disposing)
        End Sub


    End Class
End Namespace
