' Holds an ordered table of numeric X/Y entries as a property-based component, with the entries
' kept in the "Entries" property that InitializeProperties registers. The table is sized with
' AdjustNumberOfEntries, filled by position with SetXValues/SetYValues or CopyTo, and queried for
' the minimum and maximum of each axis. Unit, range and precision settings are written onto the X
' or Y property of each entry that exists at call time, so they must be applied again after
' entries are added. Binary serialization writes each entry as an "EntryN" string, and loading
' reads those keys back from index 0 until one is missing.
#Region "Imports"

Imports System.Runtime.Serialization

#End Region

Namespace Configuration.IP

    <Serializable()>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPLookupTableXmlWriter))>
    <Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(BacnetIPLookupTableXmlReader))>
    Public Class BacnetIPLookupTable
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' Holds the count last passed to AdjustNumberOfEntries; NonSerialized keeps it out of
        ''' binary serialization, so only the entries themselves are persisted.
        ''' </summary>
        <NonSerialized()>
        Private m_NumberOfEntries As Integer

#Region "Component overrides"

        ''' <summary>
        ''' Hidden from XML output and from the property browser, so the name of a lookup table is
        ''' neither shown nor written as XML.
        ''' </summary>
        <Braretix.Shared.Properties.XmlVisible(False)>
        <System.ComponentModel.Browsable(False)>
        Public Overloads Overrides ReadOnly Property Name As Braretix.Shared.Properties.GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

#End Region

#Region "Properties"

        ''' <summary>
        ''' Retrieve the entries of the lookup table
        ''' </summary>
        Public ReadOnly Property Entries As Braretix.Shared.Properties.GenericProperty(Of Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of BacnetIPLookupTableEntry))
            Get
                ' The key must match the one registered in InitializeProperties, or this lookup
                ' finds no property.
                Return Properties("Entries")
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Create new instance
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Create new instance with given name
        ''' </summary>
        ''' <param name="name">Name of the lookup table</param>
        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Creates a new instance with serialization infos
        ''' </summary>
        ''' <param name="info">SerializationInfo</param>
        ''' <param name="context">StreamingContext</param>
        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Deserialization counterpart of GetObjectData below; it only forwards to the base
            ' component.
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overrides"

        Protected Overloads Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The collection starts empty, so a new table has zero entries until
            ' AdjustNumberOfEntries or deserialization adds some.
            Me.AddProperty(New Braretix.Shared.Properties.GenericProperty(Of Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of BacnetIPLookupTableEntry))(Me, "Entries", New Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of BacnetIPLookupTableEntry)()))
        End Sub

        ''' <summary>
        ''' Copy to given component
        ''' </summary>
        Public Overloads Overrides Sub CopyTo(ByVal target As Braretix.Shared.Properties.Component)
            ' Targets of any other type are ignored silently, and MyBase.CopyTo is not called, so
            ' only the entry values are copied.
            Dim lookupTableTarget As BacnetIPLookupTable = TryCast(target, BacnetIPLookupTable)

            If (Not lookupTableTarget Is Nothing) Then
                ' Copies by position up to the smaller of the two counts; for example, a 5-entry
                ' source and a 3-entry target copy indices 0 to 2, and the target never gains or
                ' loses entries.
                For index As Integer = 0 To (Me.Entries.Value.Count - 1) Step 1
                    If (lookupTableTarget.Entries.Value.Count <= index) Then
                        Exit For
                    End If

                    ' Only the X and Y values move across; the target entries keep their own
                    ' names, units, ranges and precision.
                    lookupTableTarget.Entries.Value(index).SetValues(Me.Entries.Value(index).XValue.Value, Me.Entries.Value(index).YValue.Value)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates a clone of this instance
        ''' </summary>
        ''' <returns>Component</returns>
        Public Overrides Function Clone() As Braretix.Shared.Properties.Component
            Dim result As New BacnetIPLookupTable()
            ' The clone must be sized first, because CopyTo writes only into entries that already
            ' exist in the target.
            Call result.AdjustNumberOfEntries(Me.Entries.Value.Count)

            Me.CopyTo(result)
            result.Save()

            Return result
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Adjust the number of entries
        ''' </summary>
        ''' <param name="numberOfEntries">Number of entries to set</param>
        Public Sub AdjustNumberOfEntries(ByVal numberOfEntries As Integer)
            ' Zero empties the table. The loop below grows the collection one entry at a time
            ' until it reaches the requested count.
            Me.m_NumberOfEntries = numberOfEntries

            If (Me.Entries.Value.Count <> numberOfEntries) Then
                If (Me.Entries.Value.Count > numberOfEntries) Then
                    ' Shrinking drops the tail, so the entries that remain keep their index and
                    ' values.
                    Me.Entries.Value.RemoveRange(numberOfEntries, Me.Entries.Value.Count - numberOfEntries)
                Else
                    Do While (Me.Entries.Value.Count < numberOfEntries)
                        ' Labels are 1-based: growing from 2 to 4 entries appends "Entry #3" and
                        ' "Entry #4". New entries carry none of the units, ranges or precision set
                        ' earlier.
                        Dim index As Integer = Me.Entries.Value.Count + 1

                        Me.Entries.Value.Add(New BacnetIPLookupTableEntry("Entry #" & index))
                    Loop
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reset values of every entries
        ''' </summary>
        Public Sub ResetValues()
            For Each itm As BacnetIPLookupTableEntry In Me.Entries.Value
                itm.ResetValues()
            Next
        End Sub

        ''' <summary>
        ''' Reset values from index
        ''' </summary>
        ''' <param name="startIndex">entry index start</param>
        Public Sub ResetValuesFromIndex(ByVal startIndex As Integer)
            ' A startIndex at or past Count leaves every entry unchanged; entries before
            ' startIndex keep their values.
            For index As Integer = startIndex To (Me.Entries.Value.Count - 1) Step 1
                Me.Entries.Value(index).ResetValues()
            Next
        End Sub

        ''' <summary>
        ''' Returns the minimum x value
        ''' </summary>
        ''' <returns>Double</returns>
        Public Function GetMinimumXValue() As Double
            ' An empty table returns Double.MaxValue, so callers must check Count before trusting
            ' the result.
            Dim res As Double = Double.MaxValue

            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                If (entry.XValue.Value < res) Then
                    res = entry.XValue.Value
                End If
            Next

            Return res
        End Function

        ''' <summary>
        ''' Returns the minimum y value
        ''' </summary>
        ''' <returns>Double</returns>
        Public Function GetMinimumYValue() As Double
            Dim res As Double = Double.MaxValue
            ' The first entry's Y is always taken, even when its X is 0; later entries count only
            ' when X is nonzero.
            Dim isFirstEntry As Boolean = True

            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                ' Example: entries (0,5), (0,1) and (2,3) give 5 from the first entry, skip the
                ' second because X is 0, then take 3 because X is 2 and 3 < 5, returning 3.
                If (isFirstEntry OrElse ((entry.XValue.Value <> 0) AndAlso (entry.YValue.Value < res))) Then
                    res = entry.YValue.Value
                End If
                isFirstEntry = False
            Next

            Return res
        End Function

        ''' <summary>
        ''' Returns the maximum x value
        ''' </summary>
        ''' <returns>Double</returns>
        Public Function GetMaximumXValue() As Double
            ' An empty table returns Double.MinValue.
            Dim res As Double = Double.MinValue

            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                If (entry.XValue.Value > res) Then
                    res = entry.XValue.Value
                End If
            Next

            Return res
        End Function

        ''' <summary>
        ''' Returns the maximum y value
        ''' </summary>
        ''' <returns>Double</returns>
        Public Function GetMaximumYValue() As Double
            Dim res As Double = Double.MinValue

            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                If (entry.YValue.Value > res) Then
                    res = entry.YValue.Value
                End If
            Next

            Return res
        End Function

        ''' <summary>
        ''' Set x value
        ''' </summary>
        ''' <param name="startIndex">Start index of entries</param>
        ''' <param name="values">List of values</param>
        Public Sub SetXValues(ByVal startIndex As Integer, ByVal ParamArray values As Double())
            ' Writes values to consecutive entries from startIndex and drops what does not fit:
            ' startIndex 2 with three values on 4 entries sets indices 2 and 3 and ignores the
            ' third value.
            For index As Integer = startIndex To (startIndex + values.Length - 1) Step 1
                If (index >= Me.Entries.Value.Count) Then
                    Exit For
                End If

                ' index - startIndex maps the entry position back to the position in values,
                ' starting at 0.
                Me.Entries.Value(index).XValue.Value = values(index - startIndex)
            Next
        End Sub

        ''' <summary>
        ''' Set y value
        ''' </summary>
        ''' <param name="startIndex">Start index of entries</param>
        ''' <param name="values">List of values</param>
        Public Sub SetYValues(ByVal startIndex As Integer, ByVal ParamArray values As Double())
            For index As Integer = startIndex To (startIndex + values.Length - 1) Step 1
                If (index >= Me.Entries.Value.Count) Then
                    Exit For
                End If

                Me.Entries.Value(index).YValue.Value = values(index - startIndex)
            Next
        End Sub

        ''' <summary>
        ''' Set x value unit
        ''' </summary>
        ''' <param name="unit">Network.Data.Units.Unit to set</param>
        Public Sub SetXValuesUnit(ByVal unit As Braretix.Network.Data.Units.Unit)
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                ' Only entries present now receive the unit, so call this again after
                ' AdjustNumberOfEntries grows the table.
                entry.XValue.SetBaseUnits(unit)
            Next
        End Sub

        ''' <summary>
        ''' Set y value unit
        ''' </summary>
        ''' <param name="unit">Network.Data.Units.Unit to set</param>
        Public Sub SetYValuesUnit(ByVal unit As Braretix.Network.Data.Units.Unit)
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                entry.YValue.SetBaseUnits(unit)
            Next
        End Sub

        ''' <summary>
        ''' Set range on x value
        ''' </summary>
        ''' <param name="minimumValue">Minimum x value</param>
        ''' <param name="maximumValue">Maximum x value</param>
        Public Sub SetXValuesRange(ByVal minimumValue As Double, ByVal maximumValue As Double)
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                ' Each entry gets its own RangeAttribute instance with the same bounds;
                ' ResetXValuesRange removes it by type.
                entry.XValue.AddAttribute(New Braretix.Shared.Properties.RangeAttribute(minimumValue, maximumValue))
            Next
        End Sub

        ''' <summary>
        ''' Set range on y value
        ''' </summary>
        ''' <param name="minimumValue">Minimum y value</param>
        ''' <param name="maximumValue">Maximum y value</param>
        Public Sub SetYValuesRange(ByVal minimumValue As Double, ByVal maximumValue As Double)
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                entry.YValue.AddAttribute(New Braretix.Shared.Properties.RangeAttribute(minimumValue, maximumValue))
            Next
        End Sub

        ''' <summary>
        ''' Reset range on x value
        ''' </summary>
        Public Sub ResetXValuesRange()
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                ' Removal is by attribute type, so whatever range is on each X value goes,
                ' regardless of its bounds.
                entry.XValue.RemoveAttribute(Of Braretix.Shared.Properties.RangeAttribute)()
            Next
        End Sub

        ''' <summary>
        ''' Reset range on y value
        ''' </summary>
        Public Sub ResetYValuesRange()
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                entry.YValue.RemoveAttribute(Of Braretix.Shared.Properties.RangeAttribute)()
            Next
        End Sub

        ''' <summary>
        ''' Set number of decimals to appear on x value
        ''' </summary>
        ''' <param name="numberOfDecimals">Number or decimals</param>
        Public Sub SetXValuesPrecision(ByVal numberOfDecimals As Integer)
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                ' Same per-entry pattern as the range setters; ResetXValuesPrecision removes this
                ' attribute by type.
                entry.XValue.AddAttribute(New Braretix.Shared.Properties.NumericPrecisionAttribute(numberOfDecimals))
            Next
        End Sub

        ''' <summary>
        ''' Set number of decimals to appear on y value
        ''' </summary>
        ''' <param name="numberOfDecimals">Number or decimals</param>
        Public Sub SetYValuesPrecision(ByVal numberOfDecimals As Integer)
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                entry.YValue.AddAttribute(New Braretix.Shared.Properties.NumericPrecisionAttribute(numberOfDecimals))
            Next
        End Sub

        ''' <summary>
        ''' Reset number of decimals on x value
        ''' </summary>
        Public Sub ResetXValuesPrecision()
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                entry.XValue.RemoveAttribute(Of Braretix.Shared.Properties.NumericPrecisionAttribute)()
            Next
        End Sub

        ''' <summary>
        ''' Reset number of decimals on y value
        ''' </summary>
        Public Sub ResetYValuesPrecision()
            For Each entry As BacnetIPLookupTableEntry In Me.Entries.Value
                entry.YValue.RemoveAttribute(Of Braretix.Shared.Properties.NumericPrecisionAttribute)()
            Next
        End Sub

#End Region

#Region "Serialization"

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Only the entries are written here; the base data is not added by this override.
            Me.SaveEntriesSerializationInfo(info, context)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            Me.LoadEntriesSerializationInfo(info)
        End Sub

        Private Sub SaveEntriesSerializationInfo(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Tracks whether an all-zero (0,0) entry has already been written; the first one is
            ' kept and a second one ends the output.
            Dim isDesignedAtDefined As Boolean = False

            For entryIndex As Integer = 0 To (Me.Entries.Value.Count - 1) Step 1
                ' Example: entries (0,0), (1,2), (0,0), (3,4) write Entry0 and Entry1, then stop
                ' at index 2, so index 3 is never written and loading yields two entries.
                If (Me.Entries.Value(entryIndex).XValue.Value = 0 AndAlso Me.Entries.Value(entryIndex).YValue.Value = 0) Then
                    If (isDesignedAtDefined) Then
                        Exit For
                    Else
                        isDesignedAtDefined = True
                    End If
                End If
                Dim key As String = String.Format("Entry{0}", entryIndex)
                ' The invariant culture and the "R" round-trip format keep the decimal point and
                ' the digits the same on every machine, for example "x=1.5, y=-2".
                Dim value As String = String.Format(System.Globalization.CultureInfo.InvariantCulture(), "x={0:R}, y={1:R}", Me.Entries.Value(entryIndex).XValue.Value, Me.Entries.Value(entryIndex).YValue.Value)

                info.AddValue(key, value)
            Next
        End Sub

        Private Sub LoadEntriesSerializationInfo(ByVal info As SerializationInfo)
            Dim entryIndex As Integer
            Dim fieldValue As String = Nothing

            Do
                Dim fieldName As String = String.Format("Entry{0}", entryIndex)

                ' The loop ends only when this lookup leaves fieldValue as Nothing, so it relies
                ' on the lookup doing that for a missing key.
                Call Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, fieldName, fieldValue, Nothing)

                If (Not fieldValue Is Nothing) Then
                    ' "x=1.5, y=2" splits into "x=1.5" and " y=2"; the text after each "=" is
                    ' trimmed below, leaving "1.5" and "2".
                    Dim valueSplit() As String = fieldValue.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim xValue As String = valueSplit(0).Substring(valueSplit(0).IndexOf("=") + 1)
                    Dim yValue As String = valueSplit(1).Substring(valueSplit(1).IndexOf("=") + 1)
                    Dim newEntry As BacnetIPLookupTableEntry

                    ' Entries beyond the current count are appended with the same 1-based label
                    ' AdjustNumberOfEntries uses; existing entries are overwritten in place, and
                    ' entries past the last stored key stay as they were.
                    If (Me.Entries.Value.Count - 1 < entryIndex) Then
                        newEntry = New BacnetIPLookupTableEntry("Entry #" & (entryIndex + 1))

                        Me.Entries.Value.Add(newEntry)
                    Else
                        newEntry = Me.Entries.Value(entryIndex)
                    End If

                    ' Parsing uses the invariant culture to match the invariant formatting in
                    ' SaveEntriesSerializationInfo.
                    newEntry.XValue.Value = Convert.ToSingle(xValue.Trim(), System.Globalization.CultureInfo.InvariantCulture)
                    newEntry.YValue.Value = Convert.ToSingle(yValue.Trim(), System.Globalization.CultureInfo.InvariantCulture)

                    newEntry.Save()

                    ' Keys must be contiguous from Entry0, since reading stops at the first index
                    ' that is missing.
                    entryIndex += 1
                End If
            Loop While (Not fieldValue Is Nothing)
        End Sub

#End Region

    End Class

End Namespace
