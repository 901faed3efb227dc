' Wraps a LookupTable as a resource property whose binary image is every entry's X bytes then Y
' bytes, in entry order, and whose serialized form is that image as little-endian Base64. It keeps
' the saved table reference beside the current one. HasChanged compares the two and then asks the
' table itself, while Save and Cancel move between them and cascade into the table. Entry edits
' reach this property through the table and are raised as its own change events.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration
    Public Class LookupTableProperty
        Inherits ResourceProperty
        Implements IObjectPropertyValueHandler

        ''' <summary>
        ''' The table as of the last Save. The constructor sets it to the same instance as m_Value,
        ''' so at first only edits inside the table count as changes.
        ''' </summary>
        Private m_OldValue As LookupTable
        Private m_Value As LookupTable

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                Dim size As Integer
                ' Sums each entry's X and Y sizes. It reads m_Value, so it follows whichever table
                ' is current.
                For index As Integer = 0 To Me.m_Value.Entries.Count - 1
                    size += Me.m_Value.Entries(index).XValue.BinarySize
                    size += Me.m_Value.Entries(index).YValue.BinarySize
                Next
                Return size
            End Get
        End Property

        Public Shadows Property Value() As LookupTable
            Get
                Return CType(MyBase.Value, LookupTable)
            End Get
            Set(ByVal value As LookupTable)
                MyBase.Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                Return GetType(LookupTable)
            End Get
        End Property

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(owner, name)
            Me.m_Value = CreateLookupTable(numberOfEntries, xType, yType)
            Me.m_OldValue = Me.m_Value
        End Sub

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            ' The array is sized from BinarySize up front and filled using a running index. With
            ' two entries of 4-byte X and 2-byte Y, the X values land at 0 and 6 and the Y values
            ' at 4 and 10, 12 bytes in all.
            Dim data(Me.BinarySize - 1) As Byte
            Dim propData() As Byte
            Dim index As Integer
            For Each entry As LookupTableEntry In Me.m_Value.Entries
                propData = entry.XValue.GetBinaryData(endianness)
                Array.Copy(propData, 0, data, index, propData.Length)
                index += propData.Length

                propData = entry.YValue.GetBinaryData(endianness)
                Array.Copy(propData, 0, data, index, propData.Length)
                index += propData.Length
            Next entry

            Return data
        End Function

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            Dim propData() As Byte
            Dim index As Integer
            For Each entry As LookupTableEntry In Me.m_Value.Entries
                ' Reads the same layout GetBinaryData writes, so data must hold at least
                ' BinarySize bytes or Array.Copy throws.
                ReDim propData(entry.XValue.BinarySize - 1)
                Array.Copy(data, index, propData, 0, entry.XValue.BinarySize)
                entry.XValue.SetBinaryData(propData, endianness, saveAfter)
                index += propData.Length


                ReDim propData(entry.YValue.BinarySize - 1)
                Array.Copy(data, index, propData, 0, entry.YValue.BinarySize)
                entry.YValue.SetBinaryData(propData, endianness, saveAfter)
                index += propData.Length
            Next entry

            ' Each scalar has already saved itself when saveAfter is set. This call also records
            ' the current table as the saved one.
            If saveAfter Then Save()
        End Sub

        Public Overrides Function GetSerializedValue() As String
            Return Convert.ToBase64String(GetBinaryData(Endianness.Little))
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            Dim data() As Byte = Convert.FromBase64String(value)
            SetBinaryData(data, Endianness.Little, True)
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            Me.m_OldValue = Me.m_Value
            ' The table is saved as well as the reference, because HasChanged also asks the table.
            Me.m_Value.Save()
        End Sub

        ''' <summary>
        ''' When changed, the saved table comes back and reverts its entries, and listeners get the
        ''' table and the saved table.
        ''' </summary>
        Public Overrides Sub Cancel()
            If Me.HasChanged = True Then
                Dim prevent As New PropertyValueChangedEventArgs(Me, Me.m_Value, Me.m_OldValue)
                Me.m_Value = Me.m_OldValue
                Me.m_Value.Cancel()
                OnValueChanged(prevent)
            Else : Me.m_Value = Me.m_OldValue
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            ' When the current table does not equal the saved one, it counts as a change without
            ' looking at the entries. Otherwise the table's own change state decides.
            If Not Object.Equals(m_Value, Me.m_OldValue) Then Return True
            Return Me.m_Value.HasChanged()
        End Function

        Protected Overrides Function GetValue() As Object
            Return Me.m_Value
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            If Me.IsReadOnly = True Then Throw New System.InvalidOperationException(System.String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.Name, Me.Owner.GetType()))
            Dim prevent As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
            Me.m_Value = CType(value, LookupTable)
            ' The event is raised only when the new table is not the saved one. Putting the saved
            ' table back stores it without notifying.
            If Me.m_Value Is Me.m_OldValue = False Then Me.OnValueChanged(prevent)
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
            ' Unlike SetValue, this ignores read-only and always raises a change event.
            Dim prevent As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
            Me.m_Value = CType(value, LookupTable)
            Me.OnValueChanged(prevent)
        End Sub

        Protected Overridable Function CreateLookupTable(ByVal numberOfEntries As Integer, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType) As LookupTable
            ' The table is given this property as its owner. That way entry notifications come
            ' back through NotifyValueChanged, and the table adds this property's offset to entry
            ' offsets.
            Return New LookupTable(Me, numberOfEntries, xType, yType)
        End Function

        Private Sub NotifyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs) Implements IObjectPropertyValueHandler.NotifyValueChanged
            ' Re-raises notifications from the table as this property's change event, passing the
            ' entry-level event arguments through unchanged.
            OnValueChanged(changeEvent)
        End Sub

        Private Sub ReadPropertyValue(ByVal prop As ObjectProperty) Implements IObjectPropertyValueHandler.ReadPropertyValue
        End Sub

        Private Sub SaveValue(ByVal prop As ObjectProperty) Implements IObjectPropertyValueHandler.SaveValue
        End Sub
    End Class
End Namespace
