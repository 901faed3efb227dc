' Holds an ordered set of X/Y pairs, each a LookupTableEntry kept as a named property of the
' component, and offers bulk setters, min/max scans, cloning and copying over them. Entry value
' changes that reach the table are passed on to its owner when the owner handles them. The table
' also reports where a given entry sits in the binary image by summing the sizes of the entries
' before it and adding its owner's offset.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports System.Collections.ObjectModel
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration
    Public Class LookupTable
        Inherits [Shared].Properties.Component
        Implements [Shared].Properties.IObjectPropertyValueHandler
        Implements IResourcePropertyContainer

        ''' <summary>
        ''' Entries come from the component's property values in the order they were added, so index
        ''' i matches the entry named "Entry[i]".
        ''' </summary>
        Public ReadOnly Property Entries() As ReadOnlyCollection(Of LookupTableEntry)
            Get
                Return Properties.ToReadOnlyValueCollection(Of LookupTableEntry)()
            End Get
        End Property

        Public Sub New()
            MyBase.New(String.Empty)
        End Sub

        Public Sub New(ByVal owner As Object)
            MyBase.New(String.Empty)
            Me.SetOwner(owner)
        End Sub

        Public Sub New(ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            Me.New(Nothing, numberOfEntries, xType, yType)
        End Sub

        ''' <summary>
        ''' For numberOfEntries = 3 this adds Entry[0], Entry[1] and Entry[2], all with the same X
        ''' and Y scalar types. A count of zero or less gives an empty table.
        ''' </summary>
        Public Sub New(ByVal owner As Object, ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(String.Empty)
            Me.SetOwner(owner)
            For index As Integer = 0 To numberOfEntries - 1
                Dim entryName As String = String.Format("Entry[{0}]", index)
                MyBase.AddProperty(New GenericProperty(Of LookupTableEntry)(Me, entryName, CreateLookupTableEntry(entryName, xType, yType)))
            Next
        End Sub

        Public Sub ResetValues()
            For Each entry As LookupTableEntry In Me.Entries
                entry.XValue.Value = 0
                entry.YValue.Value = 0
            Next
        End Sub

        ''' <summary>
        ''' Override to supply a derived entry type. The table passes itself as the entry's owner so
        ''' the entry can forward its notifications here.
        ''' </summary>
        Protected Overridable Function CreateLookupTableEntry(ByVal name As String, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType) As LookupTableEntry
            Return New LookupTableEntry(Me, name, xType, yType)
        End Function

        Private Sub NotifyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs) Implements IObjectPropertyValueHandler.NotifyValueChanged
            ' Notifications go up only when the owner handles them, such as a LookupTableProperty.
            ' A table without such an owner drops them.
            If TypeOf Me.Owner Is IObjectPropertyValueHandler Then
                DirectCast(Me.Owner, IObjectPropertyValueHandler).NotifyValueChanged(prop, changeEvent)
            End If
        End Sub

        Private Sub ReadPropertyValue(ByVal prop As ObjectProperty) Implements IObjectPropertyValueHandler.ReadPropertyValue
        End Sub

        Private Sub SaveValue(ByVal prop As ObjectProperty) Implements IObjectPropertyValueHandler.SaveValue
        End Sub


        Public Function GetMinimumXValue() As Double
            ' Starts at Double.MaxValue, which is also the result for an empty table.
            Dim minValue As Double = Double.MaxValue
            For Each entry As LookupTableEntry In Me.Entries
                If entry.XValue.Value < minValue Then
                    minValue = entry.XValue.Value
                End If
            Next

            Return minValue
        End Function

        Public Function GetMinimumYValue() As Double
            Dim minValue As Double = Double.MaxValue
            Dim isFirstEntry As Boolean = True

            For Each entry As LookupTableEntry In Me.Entries
                ' The first entry's Y is always taken. Later entries replace it only when their X
                ' is nonzero and their Y is smaller. For the pairs (0,5), (0,1), (2,3), the start
                ' is 5, the second pair is skipped because its X is 0, and the third gives 3.
                If isFirstEntry OrElse (entry.XValue.Value <> 0 AndAlso entry.YValue.Value < minValue) Then
                    minValue = entry.YValue.Value
                End If

                isFirstEntry = False
            Next

            Return minValue
        End Function

        Public Function GetMaximumXValue() As Double
            ' Starts at Double.MinValue, which is also the result for an empty table.
            ' GetMaximumYValue works the same way over Y.
            Dim maxValue As Double = Double.MinValue
            For Each entry As LookupTableEntry In Me.Entries
                If entry.XValue.Value > maxValue Then
                    maxValue = entry.XValue.Value
                End If
            Next

            Return maxValue
        End Function

        Public Function GetMaximumYValue() As Double
            Dim maxValue As Double = Double.MinValue
            For Each entry As LookupTableEntry In Me.Entries
                If entry.YValue.Value > maxValue Then
                    maxValue = entry.YValue.Value
                End If
            Next

            Return maxValue
        End Function

        Public Sub SetXValues(ByVal startIndex As Integer, ByVal ParamArray values() As Double)
            ' Values are written from startIndex onward, and any that would pass the last entry
            ' are dropped. With 4 entries, startIndex 2 and values 1, 2, 3, entries 2 and 3 get 1
            ' and 2.
            For index As Integer = startIndex To startIndex + values.Length - 1
                If index >= Entries.Count Then Exit For
                Entries(index).XValue.Value = values(index - startIndex)
            Next index
        End Sub

        Public Sub SetYValues(ByVal startIndex As Integer, ByVal ParamArray values() As Double)
            For index As Integer = startIndex To startIndex + values.Length - 1
                If index >= Entries.Count Then Exit For
                Entries(index).YValue.Value = values(index - startIndex)
            Next index
        End Sub

        Public Overrides Function Clone() As Braretix.Shared.Properties.Component
            ' An empty table has no entry to copy types from, so the clone defaults to 32-bit
            ' reals.
            Dim xType As ScalarPropertyType = ScalarPropertyType.Real32Bits
            Dim yType As ScalarPropertyType = ScalarPropertyType.Real32Bits
            If Me.Entries.Count > 0 Then
                xType = Me.Entries(0).XValue.Type
                yType = Me.Entries(0).YValue.Type
            End If
            ' The clone is built without an owner, so its notifications and offsets do not reach
            ' this table's owner.
            Dim clonedTable As LookupTable = New LookupTable(Me.Entries.Count, xType, yType)
            Me.CopyTo(clonedTable)
            ' Saving makes the copied values the clone's baseline, so it starts unchanged.
            clonedTable.Save()

            Return clonedTable
        End Function

        Public Overrides Sub CopyTo(ByVal target As [Shared].Properties.Component)
            Dim lookupTableTarget As LookupTable = TryCast(target, LookupTable)
            If lookupTableTarget IsNot Nothing Then
                For index As Integer = 0 To Me.Entries.Count - 1
                    ' Only as many entries as both tables have are copied. A target that is not a
                    ' LookupTable is left untouched.
                    If lookupTableTarget.Entries.Count <= index Then Exit For
                    lookupTableTarget.Entries(index).SetValues(Me.Entries(index).XValue.Value, Me.Entries(index).YValue.Value)
                Next
            End If
        End Sub

        Public Function GetPropertyMemoryOffset(ByVal prop As ResourceProperty) As Integer Implements IResourcePropertyContainer.GetPropertyMemoryOffset
            Dim offset As Integer
            Dim foundProperty As Boolean
            ' Sums the binary size of every entry before the match. If every X and Y takes 4
            ' bytes, the third entry sits at 16.
            For Each entry As LookupTableEntry In Me.Entries
                If entry Is prop Then
                    foundProperty = True
                    Exit For
                End If
                offset += entry.BinarySize
            Next

            If foundProperty = False Then
                ' -1 marks a property that is not one of this table's entries.
                Return -1
            End If

            ' Adds the owning property's own position, so the offset is absolute within the
            ' enclosing image.
            If TypeOf Me.Owner Is ResourceProperty Then
                offset += (CType(Me.Owner, ResourceProperty)).GetMemoryOffset()
            End If

            Return offset
        End Function
    End Class
End Namespace
