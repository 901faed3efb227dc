' Builds the property editing panel for a BACnet IP hardware input resource, choosing which
' property groups appear from the resource's current signal interpretation. The constructor hooks
' the builder's editor-created and group-generating events. Whenever the container changes, the
' resource's three value-changed subscriptions move from the old resource to the new one. A change
' of interpretation suspends layout and queues a full rebuild. For the Linear and SetpointOffset
' layouts, the lookup-table group is replaced by a small min/max grid, and its header labels
' follow signal type and unit changes. Validation checks that grid's signal order before running
' the base validation.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.EventManagement
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Network.Win.Core
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Win
Imports Braretix.Win.Controls
Imports Infragistics.Shared

''' <summary>
''' Property panel whose group layout depends on the resource's signal interpretation; the Resource
''' must be assigned before BuildUI runs, since every layout method reads it without a null check.
''' </summary>
Public Class BacnetIPHardwareInputConfiguration
    Inherits PropertyContainerDynamicUI

#Region " Properties "
    ''' <summary>
    ''' Set once by the constructor and only exposed read-only; nothing else in this class reads it.
    ''' </summary>
    Private m_Application As GplApplication

    Public ReadOnly Property Application As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the base PropertyContainer. The getter uses DirectCast, so a container of any
    ''' other type throws InvalidCastException instead of returning Nothing.
    ''' </summary>
    Public Shadows Property Resource As BacnetIPHardwareInputResource
        Get
            Return DirectCast(Me.PropertyContainer, BacnetIPHardwareInputResource)
        End Get
        Set(value As BacnetIPHardwareInputResource)
            Me.PropertyContainer = value
        End Set
    End Property
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Only the builder events are wired here; resource handlers are attached later in
    ''' OnPropertyContainerChanged, once a resource exists.
    ''' </summary>
    Public Sub New(application As GplApplication)
        m_Application = application

        AddHandler Me.Builder.EditorCreator.EditorCreated, AddressOf Me.OnEditorCreated
        AddHandler Me.Builder.PropertyContainerBuilder.PropertyGroupGenerating, AddressOf Me.OnPropertyGroupGenerating
    End Sub

    ''' <summary>
    ''' Detaches every handler this class attached, so neither the builder nor the resource keeps
    ''' calling into a disposed panel.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        RemoveHandler Me.Builder.EditorCreator.EditorCreated, AddressOf Me.OnEditorCreated
        RemoveHandler Me.Builder.PropertyContainerBuilder.PropertyGroupGenerating, AddressOf Me.OnPropertyGroupGenerating

        ' With no resource assigned, no resource handlers were ever attached, so there is nothing
        ' to remove.
        If Me.Resource IsNot Nothing Then
            RemoveHandler Me.Resource.SignalInterpretation.ValueChanged, AddressOf Me.OnSignalInterpretationChanged
            RemoveHandler Me.Resource.SignalType.ValueChanged, AddressOf Me.OnSignalTypeChanged
            RemoveHandler Me.Resource.ObjectUnit.ValueChanged, AddressOf Me.OnObjectUnitChanged
        End If
    End Sub
#End Region

#Region " Methods "

    ''' <summary>
    ''' Keeps exactly one set of subscriptions, on the current resource. Both containers are cast to
    ''' BacnetIPHardwareInputResource, so any other container type throws InvalidCastException here.
    ''' </summary>
    Protected Overrides Sub OnPropertyContainerChanged(oldContainer As Braretix.Shared.Properties.IObjectPropertyContainer, newContainer As Braretix.Shared.Properties.IObjectPropertyContainer)
        MyBase.OnPropertyContainerChanged(oldContainer, newContainer)

        If oldContainer IsNot Nothing Then
            RemoveHandler DirectCast(oldContainer, BacnetIPHardwareInputResource).SignalInterpretation.ValueChanged, AddressOf Me.OnSignalInterpretationChanged
            RemoveHandler DirectCast(oldContainer, BacnetIPHardwareInputResource).SignalType.ValueChanged, AddressOf Me.OnSignalTypeChanged
            RemoveHandler DirectCast(oldContainer, BacnetIPHardwareInputResource).ObjectUnit.ValueChanged, AddressOf Me.OnObjectUnitChanged
        End If

        If newContainer IsNot Nothing Then
            AddHandler DirectCast(newContainer, BacnetIPHardwareInputResource).SignalInterpretation.ValueChanged, AddressOf Me.OnSignalInterpretationChanged
            AddHandler DirectCast(newContainer, BacnetIPHardwareInputResource).SignalType.ValueChanged, AddressOf Me.OnSignalTypeChanged
            AddHandler DirectCast(newContainer, BacnetIPHardwareInputResource).ObjectUnit.ValueChanged, AddressOf Me.OnObjectUnitChanged
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the interpretation value read at call time; OnSignalInterpretationChanged
    ''' calls this again after every real change, so each rebuild reflects the latest value.
    ''' </summary>
    Public Overrides Sub BuildUI()
        Select Case Me.Resource.SignalInterpretation.Value
            Case BacnetIPInputSignalInterpretation.Disconnected
                Me.BuildDisconnectedUI()
            Case BacnetIPInputSignalInterpretation.Digital
                Me.BuildDigitalUI()
            Case BacnetIPInputSignalInterpretation.Linear
                Me.BuildLinearUI()
            Case BacnetIPInputSignalInterpretation.MultiLevel
                Me.BuildMultiLevelUI()
            Case BacnetIPInputSignalInterpretation.Pulse
                Me.BuildPulseUI()
            Case BacnetIPInputSignalInterpretation.Thermistor
                Me.BuildThermistorUI()
            Case BacnetIPInputSignalInterpretation.SetpointOffset
                Me.BuildSetpointOffsetUI()
            Case BacnetIPInputSignalInterpretation.TransTable
                Me.BuildTransTableUI()
            ' Any interpretation not listed above falls back to the builder's automatic layout of
            ' the whole resource.
            Case Else
                ' Default to automatic UI building
                Me.BuildAutoUI()
        End Select
    End Sub

    Private Sub BuildAutoUI()
        Me.Builder.BuildUI(Me, Me.Resource)
    End Sub

    ''' <summary>
    ''' Disconnected layout: no object type or instance, no metadata and no alarm group, only
    ''' naming, BACnet reporting settings, the interpretation selector and trending.
    ''' </summary>
    Private Sub BuildDisconnectedUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' Digital layout: adds PersistBinaryStats to General and offers ReverseAction as its only
    ''' option; it has no signal type, lookup table or range groups.
    ''' </summary>
    Private Sub BuildDigitalUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription, Me.Resource.PersistBinaryStats))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Output Configuration", Me.Resource.Default))

        groups.Add(New PropertyGroup("Options", Me.Resource.ReverseAction))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        ' The alarm group is added only when the resource already holds an alarm value; a Nothing
        ' value drops the group rather than showing an empty editor.
        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' Linear layout: the "Signal Configuration" group holds LookupTable, which
    ''' OnPropertyGroupGenerating swaps for the two-point min/max grid built from entries 0 and 1.
    ''' </summary>
    Private Sub BuildLinearUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Selection", Me.Resource.SignalType))
        ' This group is found by its LookupTable property, not by its title, when its container
        ' control is replaced.
        groups.Add(New PropertyGroup("Signal Configuration", Me.Resource.LookupTable))

        groups.Add(New PropertyGroup("Output Configuration", Me.Resource.Default))
        groups.Add(New PropertyGroup("Out Of Range Management", Me.Resource.CheckOutOfRange, Me.Resource.Minimum, Me.Resource.Maximum))
        groups.Add(New PropertyGroup("Electrical Fault Management", Me.Resource.CheckSignalFault, Me.Resource.SignalLowLimit, Me.Resource.SignalHighLimit))

        groups.Add(New PropertyGroup("Options", Me.Resource.UseFilter))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' MultiLevel layout: signal type selection and electrical fault limits, but no lookup table,
    ''' out-of-range checks or options group.
    ''' </summary>
    Private Sub BuildMultiLevelUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Selection", Me.Resource.SignalType))
        groups.Add(New PropertyGroup("Output Configuration", Me.Resource.Default))
        groups.Add(New PropertyGroup("Electrical Fault Management", Me.Resource.CheckSignalFault, Me.Resource.SignalLowLimit, Me.Resource.SignalHighLimit))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' Pulse layout: Minimum and Maximum sit in "Configuration" and are renamed to falling and
    ''' rising increments by OnEditorCreated.
    ''' </summary>
    Private Sub BuildPulseUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Configuration", Me.Resource.Minimum, Me.Resource.Maximum))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' Thermistor layout: ThermistorType takes the place of SignalType, and both Offset and
    ''' UseOverride are offered; there is no electrical fault group.
    ''' </summary>
    Private Sub BuildThermistorUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Selection", Me.Resource.ThermistorType, Me.Resource.SignalOffset))

        groups.Add(New PropertyGroup("Output Configuration", Me.Resource.Offset, Me.Resource.Default))
        groups.Add(New PropertyGroup("Out Of Range Management", Me.Resource.CheckOutOfRange, Me.Resource.Minimum, Me.Resource.Maximum))
        groups.Add(New PropertyGroup("Options", Me.Resource.UseFilter, Me.Resource.UseOverride))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' SetpointOffset layout: no Selection group; its lookup-table grid edits entries 0 and 3.
    ''' </summary>
    Private Sub BuildSetpointOffsetUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Signal Configuration", Me.Resource.LookupTable))

        groups.Add(New PropertyGroup("Output Configuration", Me.Resource.Default))
        groups.Add(New PropertyGroup("Out Of Range Management", Me.Resource.CheckOutOfRange, Me.Resource.Minimum, Me.Resource.Maximum))
        groups.Add(New PropertyGroup("Electrical Fault Management", Me.Resource.CheckSignalFault, Me.Resource.SignalLowLimit, Me.Resource.SignalHighLimit))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

    ''' <summary>
    ''' TransTable layout: LookupTable is not included, so no custom grid is built; Options adds
    ''' UseBezierInterpolation.
    ''' </summary>
    Private Sub BuildTransTableUI()
        Dim groups As New PropertyGroupCollection

        groups.Add(New PropertyGroup("General", Me.Resource.ObjectName, Me.Resource.ObjectDescription))

        groups.Add(New PropertyGroup("BACnet Properties", Me.Resource.BacnetObjectTypeProperty, Me.Resource.BacnetObjectInstanceProperty, Me.Resource.BroadcastMode, Me.Resource.CovMinSendTime, Me.Resource.CovPeriod, Me.Resource.CovIncrement, Me.Resource.ObjectUnit))

        groups.Add(New PropertyGroup("Signal", Me.Resource.SignalInterpretation))

        groups.Add(New PropertyGroup("Selection", Me.Resource.SignalType, Me.Resource.SignalOffset))

        groups.Add(New PropertyGroup("Output Configuration", Me.Resource.Offset, Me.Resource.Default))
        groups.Add(New PropertyGroup("Out Of Range Management", Me.Resource.CheckOutOfRange, Me.Resource.Minimum, Me.Resource.Maximum))
        groups.Add(New PropertyGroup("Electrical Fault Management", Me.Resource.CheckSignalFault, Me.Resource.SignalLowLimit, Me.Resource.SignalHighLimit))
        groups.Add(New PropertyGroup("Options", Me.Resource.UseFilter, Me.Resource.UseOverride, Me.Resource.UseBezierInterpolation))
        groups.Add(New PropertyGroup("Metadata", Me.Resource.Tags))

        If Me.Resource.AlarmProperty.Value IsNot Nothing Then
            groups.Add(New PropertyGroup("Alarm", Me.Resource.AlarmProperty))
        End If

        groups.Add(New PropertyGroup("Trending", Me.Resource.GenerateTrendLogProperty))

        Me.Builder.BuildUI(Me, groups)
    End Sub

#Region " Signal Configuration - Screen 5 "
    ''' <summary>
    ''' Runs for each group the builder generates. Only a group containing LookupTable, under Linear
    ''' or SetpointOffset, gets a custom container; in every other case ContainerControl is left as
    ''' the builder set it.
    ''' </summary>
    Private Sub OnPropertyGroupGenerating(sender As Object, e As PropertyGroupGeneratingEventArgs)
        If e.Group.Properties.Contains(Me.Resource.LookupTable) Then
            Select Case Me.Resource.SignalInterpretation.Value
                Case BacnetIPInputSignalInterpretation.Linear
                    e.ContainerControl = Me.CreateLinearSignalConfigurationControl()
                Case BacnetIPInputSignalInterpretation.SetpointOffset
                    e.ContainerControl = Me.CreateSetpointOffsetSignalConfigurationControl()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Uses entries 0 and 1 as the minimum and maximum points, so the table needs at least two
    ''' entries. The DirectCast throws if the builder returns an editor other than
    ''' NumericPropertyEditor.
    ''' </summary>
    Private Function CreateLinearSignalConfigurationControl() As Control
        Dim minXEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(0).XValue), NumericPropertyEditor)
        Dim minYEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(0).YValue), NumericPropertyEditor)

        Dim maxXEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(1).XValue), NumericPropertyEditor)
        Dim maxYEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(1).YValue), NumericPropertyEditor)

        Return Me.CreateSignalConfigurationControl(minXEditor, minYEditor, maxXEditor, maxYEditor)
    End Function

    ''' <summary>
    ''' Uses the first and fourth entries (indexes 0 and 3) as the minimum and maximum points, so
    ''' the table needs at least four entries; entries 1 and 2 are not shown in this grid.
    ''' </summary>
    Private Function CreateSetpointOffsetSignalConfigurationControl() As Control
        Dim minXEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(0).XValue), NumericPropertyEditor)
        Dim minYEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(0).YValue), NumericPropertyEditor)

        Dim maxXEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(3).XValue), NumericPropertyEditor)
        Dim maxYEditor = DirectCast(Me.Builder.CreateEditor(Me.Resource.LookupTable.Value.Entries.Value(3).YValue), NumericPropertyEditor)

        Return Me.CreateSignalConfigurationControl(minXEditor, minYEditor, maxXEditor, maxYEditor)
    End Function

    ''' <summary>
    ''' Kept so the refresh methods can update the grid headers later. Both are replaced on each
    ''' grid build, so only the newest grid's headers are refreshed, and both stay Nothing until the
    ''' first grid exists.
    ''' </summary>
    Private m_SignalXLabel As Label
    Private m_SignalYLabel As Label
    ''' <summary>
    ''' Lays out a grid with the header row at row 0 (Signal in column 1, Output in column 2), the
    ''' row captions in column 0, and the minimum and maximum editors in rows 1 and 2.
    ''' </summary>
    Private Function CreateSignalConfigurationControl(minXEditor As NumericPropertyEditor, minYEditor As NumericPropertyEditor, maxXEditor As NumericPropertyEditor, maxYEditor As NumericPropertyEditor) As Control
        Dim table As New TableLayoutPanel() With {
            .RowCount = 3,
            .ColumnCount = 4,
            .AutoSize = True
        }

        m_SignalXLabel = New Label() With {.TextAlign = ContentAlignment.MiddleCenter, .Dock = DockStyle.Fill}
        m_SignalYLabel = New Label() With {.TextAlign = ContentAlignment.MiddleCenter, .Dock = DockStyle.Fill}
        ' The label fields must be assigned before these calls, because both refresh methods
        ' return early while their label is Nothing. The table is not yet their parent, so no
        ' layout suspension happens here.
        RefreshSignalXLabel()
        RefreshSignalYLabel()

        Dim minLabel = New Label() With {.Text = "Minimum: ", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
        Dim maxLabel = New Label() With {.Text = "Maximum: ", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}

        Dim editors = New List(Of NumericPropertyEditor)({minXEditor, minYEditor, maxXEditor, maxYEditor})
        ' Each editor hides its own name and range and shows only a short unit name, because the
        ' row captions and column headers already carry that information.
        editors.ForEach(Sub(editor)
                            editor.PropertyNameVisible = False
                        End Sub)
        editors.ForEach(Sub(editor)
                            editor.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
                        End Sub)
        editors.ForEach(Sub(editor)
                            editor.RangeVisible = False
                        End Sub)

        ' AddRange places controls in flow order; the SetCellPosition calls below then move each
        ' one to its fixed cell.
        table.Controls.AddRange(editors.OfType(Of Control).ToArray)
        table.Controls.AddRange(New Control() {minLabel, maxLabel, m_SignalXLabel, m_SignalYLabel})

        table.SetCellPosition(m_SignalXLabel, New TableLayoutPanelCellPosition(1, 0))
        table.SetCellPosition(m_SignalYLabel, New TableLayoutPanelCellPosition(2, 0))
        table.SetCellPosition(minLabel, New TableLayoutPanelCellPosition(0, 1))
        table.SetCellPosition(maxLabel, New TableLayoutPanelCellPosition(0, 2))

        table.SetCellPosition(minXEditor, New TableLayoutPanelCellPosition(1, 1))
        table.SetCellPosition(minYEditor, New TableLayoutPanelCellPosition(2, 1))
        table.SetCellPosition(maxXEditor, New TableLayoutPanelCellPosition(1, 2))
        table.SetCellPosition(maxYEditor, New TableLayoutPanelCellPosition(2, 2))

        ' Only the header row gets an explicit height, taken from the header label's preferred
        ' height. Columns are the caption width plus 8 and each editor width plus 30; a caption
        ' preferred width of 60, for example, gives a 68-pixel first column.
        table.RowStyles.Add(New RowStyle(SizeType.Absolute, m_SignalXLabel.PreferredHeight))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, minLabel.PreferredWidth + 8))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, minXEditor.EditingControlWidth + 30))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, minYEditor.EditingControlWidth + 30))

        Return table
    End Function

    ''' <summary>
    ''' Called for every editor the builder creates. Only in Pulse mode are Minimum and Maximum,
    ''' matched by reference, given new captions; other modes keep their default names.
    ''' </summary>
    Private Sub OnEditorCreated(sender As Object, e As EditorCreatedEventArgs)
        Select Case Me.Resource.SignalInterpretation.Value
            Case BacnetIPInputSignalInterpretation.Pulse
                If e.Property Is Me.Resource.Minimum Then
                    e.Editor.PropertyName = "Falling increment:"
                End If

                If e.Property Is Me.Resource.Maximum Then
                    e.Editor.PropertyName = "Rising increment:"
                End If
        End Select
    End Sub

    Private Sub OnSignalInterpretationChanged(sender As Object, e As PropertyValueChangedEventArgs)
        ' Object.Equals on the root event's values skips rebuilds when a value is set to what it
        ' already was. Layout is suspended at once, and BeginInvoke queues BuildUI on the UI
        ' thread so the rebuild runs after the current change notification returns.
        If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            Me.LayoutLogic.SuspendLayout()
            Me.BeginInvoke(Sub() Me.BuildUI())
        End If
    End Sub

    ''' <summary>
    ''' Only the Linear grid's Signal header shows the signal type's unit, so other modes ignore
    ''' this change.
    ''' </summary>
    Private Sub OnSignalTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
        If (Me.Resource.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Linear) Then
            RefreshSignalXLabel()
        End If
    End Sub

    ''' <summary>
    ''' Both grid layouts show the object unit in the Output header, so both refresh it.
    ''' </summary>
    Private Sub OnObjectUnitChanged(sender As Object, e As PropertyValueChangedEventArgs)
        Select Case Me.Resource.SignalInterpretation.Value
            Case BacnetIPInputSignalInterpretation.Linear, BacnetIPInputSignalInterpretation.SetpointOffset
                RefreshSignalYLabel()
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the Signal header from the range attribute of entry 0's X value. With a range of 0
    ''' to 10000, the "#,0.#" format gives "[0 - 10,000]", followed by three spaces and the signal
    ''' type's short unit name.
    ''' </summary>
    Private Sub RefreshSignalXLabel()
        If m_SignalXLabel IsNot Nothing Then
            ' The table is the parent of both labels, so suspending it around the text change
            ' avoids relayout on each assignment; before the label is placed in the table, this
            ' step is skipped.
            If m_SignalYLabel.Parent IsNot Nothing Then
                Braretix.Win.Controls.LayoutLogic.SuspendLayout(m_SignalYLabel.Parent)
            End If

            ' The range is read from entry 0's X value only; the maximum entry's attributes are
            ' not consulted.
            Dim range As RangeAttribute = Me.Resource.LookupTable.Value.Entries.Value(0).XValue.GetAttribute(Of RangeAttribute)(True)
            If range IsNot Nothing Then
                m_SignalXLabel.Text = $"Signal{Environment.NewLine}[{range.MinimumValue:#,0.#} - {range.MaximumValue:#,0.#}]   {Me.Resource.UnitForSignalType.ShortName}"
            Else
                m_SignalXLabel.Text = $"Signal{Environment.NewLine}{Me.Resource.UnitForSignalType.ShortName}"
            End If

            If m_SignalYLabel.Parent IsNot Nothing Then
                Braretix.Win.Controls.LayoutLogic.ResumeLayout(m_SignalYLabel.Parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the Output header. When the object has no unit, or its unit is
    ''' EngineeringUnits.Custom, the unit text stays empty and the header reads just "Output".
    ''' </summary>
    Private Sub RefreshSignalYLabel()
        If m_SignalYLabel IsNot Nothing Then
            Dim unit As String = String.Empty
            If Me.Resource.UnitFromObject IsNot Nothing AndAlso Me.Resource.UnitFromObject.Id <> EngineeringUnits.Custom Then
                unit = Me.Resource.UnitFromObject.ShortName
            End If
            m_SignalYLabel.Text = $"Output{Environment.NewLine}{unit}"
        End If
    End Sub
#End Region

#Region " Validation "
    ''' <summary>
    ''' The lookup-table order is checked first; if it throws, the base validation does not run.
    ''' </summary>
    Protected Overrides Sub ISupportsValidation_Validate()
        Me.ValidateLookupTableMinMaxSignalOrder()
        MyBase.ISupportsValidation_Validate()
    End Sub

    ''' <summary>
    ''' Checks the same two X entries that the grid edits. Equal values pass. For example, minimum 4
    ''' and maximum 10 clears the error, while minimum 10 and maximum 4 marks the maximum editor and
    ''' throws. Other interpretations leave both properties Nothing and skip the check.
    ''' </summary>
    Private Sub ValidateLookupTableMinMaxSignalOrder()
        Dim oMinXProp As ObjectProperty = Nothing, oMaxXProp As ObjectProperty = Nothing

        Select Case Me.Resource.SignalInterpretation.Value
            Case BacnetIPInputSignalInterpretation.Linear
                oMinXProp = Me.Resource.LookupTable.Value.Entries.Value(0).XValue
                oMaxXProp = Me.Resource.LookupTable.Value.Entries.Value(1).XValue

            Case BacnetIPInputSignalInterpretation.SetpointOffset
                oMinXProp = Me.Resource.LookupTable.Value.Entries.Value(0).XValue
                oMaxXProp = Me.Resource.LookupTable.Value.Entries.Value(3).XValue
        End Select

        If oMinXProp IsNot Nothing AndAlso oMaxXProp IsNot Nothing Then
            ' The error is shown on the maximum editor only; it is Nothing when no editor for that
            ' property is currently displayed.
            Dim errEditor As PropertyEditor = Me.FindPropertyEditor(oMaxXProp)

            If oMinXProp.Value > oMaxXProp.Value Then
                ' The editor error is set before throwing so the panel still marks the field while
                ' the exception propagates to the caller.
                If errEditor IsNot Nothing Then : errEditor.CustomError = "Item value is not set in ascending order" : End If

                Throw New InvalidConfigurationException("Signal values are not set in ascending order")
            Else
                ' Clears any error left from an earlier failed check once the order is correct
                ' again.
                If errEditor IsNot Nothing Then : errEditor.CustomError = String.Empty : End If
            End If
        End If
    End Sub
#End Region

#Region " PropertyEditor, editing and finding "

    ''' <summary>
    ''' Depth-first search that returns the first editor whose BoundProperty is the same object as
    ''' prop. When recursive, it also descends into each control's children, including editors' own
    ''' children, and returns Nothing when nothing matches.
    ''' </summary>
    Private Function FindPropertyEditorWithinControls(prop As ObjectProperty, controls As Control.ControlCollection, recursive As Boolean) As PropertyEditor
        For Each ctrl As Control In controls
            If TypeOf ctrl Is PropertyEditor Then
                Dim editor As PropertyEditor = CType(ctrl, PropertyEditor)
                If editor.BoundProperty Is prop Then : Return editor : End If
            End If

            If recursive Then
                Dim editor As PropertyEditor = Me.FindPropertyEditorWithinControls(prop, ctrl.Controls, True)
                If editor IsNot Nothing Then : Return editor : End If
            End If
        Next : Return Nothing
    End Function

    ''' <summary>
    ''' Searches the whole control tree of this panel, so editors nested inside the custom grid are
    ''' found too.
    ''' </summary>
    Private Function FindPropertyEditor(prop As ObjectProperty) As PropertyEditor
        Return Me.FindPropertyEditorWithinControls(prop, Me.Controls, True)
    End Function
#End Region

#End Region

End Class
