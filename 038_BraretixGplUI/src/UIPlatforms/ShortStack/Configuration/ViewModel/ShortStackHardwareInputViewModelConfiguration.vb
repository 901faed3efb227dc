' Builds the configuration panel of a ShortStack hardware input and keeps it in step with the
' input's signal settings. A handler on the builder's group-generation event swaps the group
' holding the lookup table for a minimum/maximum table when the interpretation is Linear or
' SetpointOffset. Handlers moved onto each new container rebuild the panel when the interpretation
' changes, and they rewrite the Signal and Output headers when the signal type or object unit
' changes. Validation rejects a minimum signal above the maximum.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
''' <summary>
''' Configuration panel for a ShortStack hardware input. For the Linear and SetpointOffset
''' interpretations, the property group holding the lookup table is replaced by a compact
''' minimum/maximum signal table; every other group is built by the default builder.
''' </summary>
Public Class ShortStackHardwareInputViewModelConfiguration
   Inherits PropertyContainerDynamicUI

   Private m_Application As GplApplication

   Public ReadOnly Property Application As GplApplication
      Get
         Return m_Application
      End Get
   End Property

   ''' -----------------------------------------------------------------------------
   ''' <summary>
   ''' The Resource represented by the wrapper
   ''' </summary>
   ''' -----------------------------------------------------------------------------
   Public Shadows Property Resource() As ShortStackHardwareInputResourceViewModel
      Get
         ' Stored in the base PropertyContainer. The handlers that follow the resource's values
         ' are attached in OnPropertyContainerChanged, not here.
         Return PropertyContainer
      End Get
      Set(ByVal value As ShortStackHardwareInputResourceViewModel)
         MyBase.PropertyContainer = value
      End Set
   End Property


   ''' <summary>
   ''' Column headers of the signal table. They are replaced each time the table is created and are
   ''' Nothing before the first one, which the refresh methods check.
   ''' </summary>
   Private m_SignalXLabel As Label
   Private m_SignalYLabel As Label

   ''' -----------------------------------------------------------------------------
   ''' <summary>
   ''' Creates a new ShortStackHardwareInputViewModelConfiguration
   ''' </summary>
   ''' -----------------------------------------------------------------------------
   Public Sub New(ByVal application As GplApplication)
      m_Application = application
      ' Subscribed in the constructor, so the lookup-table group is swapped on every build,
      ' including the first.
      AddHandler MyBase.Builder.PropertyContainerBuilder.PropertyGroupGenerating, AddressOf OnPropertyGroupGenerating
   End Sub

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      RemoveHandler MyBase.Builder.PropertyContainerBuilder.PropertyGroupGenerating, AddressOf OnPropertyGroupGenerating

      ' Detaching from the current resource stops a disposed panel from being called when its
      ' signal properties change.
      If Resource IsNot Nothing Then
         RemoveHandler Resource.SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged
         RemoveHandler Resource.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
         RemoveHandler Resource.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
      End If
   End Sub

   Protected Overrides Sub OnPropertyContainerChanged(oldContainer As IObjectPropertyContainer, newContainer As IObjectPropertyContainer)
      MyBase.OnPropertyContainerChanged(oldContainer, newContainer)

      If oldContainer IsNot Nothing Then

         ' Both containers are cast to hardware input view models. Handlers move from the old one
         ' to the new one, so only the shown resource drives the panel.
         Dim oldValueObject As ShortStackHardwareInputResourceViewModel = oldContainer

         RemoveHandler oldValueObject.SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged
         RemoveHandler oldValueObject.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
         RemoveHandler oldValueObject.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
      End If
      If newContainer IsNot Nothing Then

         Dim newValueObject As ShortStackHardwareInputResourceViewModel = newContainer

         AddHandler newValueObject.SignalInterpretation.ValueChanged, AddressOf OnSignalInterpretationChanged
         AddHandler newValueObject.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
         AddHandler newValueObject.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
      End If
   End Sub

   Public Overrides Sub BuildUI()
      Dim enabledGroups As PropertyGroupCollection

      ' Only the resource's property groups, as returned by the helper, are built;
      ' OnPropertyGroupGenerating may replace one of them while the builder runs.
      enabledGroups = ObjectPropertyContainerHelper.GetPropertyGroups(Resource)

      MyBase.Builder.BuildUI(Me, enabledGroups)
   End Sub

   Private Sub BuildAutoUI()
      MyBase.Builder.BuildUI(Me, Resource)
   End Sub

   Private Sub OnPropertyGroupGenerating(sender As Object, e As PropertyGroupGeneratingEventArgs)
      ' Any group containing the LookupTable property is replaced for Linear and SetpointOffset.
      ' For other interpretations, ContainerControl is left as the builder set it.
      If e.Group.Properties.Contains(Resource.LookupTable) Then
         Select Case Resource.SignalInterpretation.Value
            Case InputSignalInterpretation.Linear
               e.ContainerControl = CreateLinearSignalConfigurationControl()
            Case InputSignalInterpretation.SetpointOffset
               e.ContainerControl = CreateSetpointOffsetSignalConfigurationControl()
         End Select
      End If
   End Sub

   ''' <summary>
   ''' Linear is edited through the first two table entries: entry 0 is the minimum and entry 1 the
   ''' maximum, each with a signal (X) and an output (Y) value.
   ''' </summary>
   Private Function CreateLinearSignalConfigurationControl() As Control
      Dim signalXEditor As NumericPropertyEditor
      Dim signalYEditor As NumericPropertyEditor
      Dim outputXEditor As NumericPropertyEditor
      Dim outputYEditor As NumericPropertyEditor

      signalXEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(0).XValue)
      signalYEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(0).YValue)
      outputXEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(1).XValue)
      outputYEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(1).YValue)

      Return CreateSignalConfigurationControl(signalXEditor, signalYEditor, outputXEditor, outputYEditor)
   End Function

   ''' <summary>
   ''' SetpointOffset uses entry 0 for the minimum and entry 3 for the maximum, so the table needs
   ''' at least four entries; entries 1 and 2 get no editor here.
   ''' </summary>
   Private Function CreateSetpointOffsetSignalConfigurationControl() As Control
      Dim signalXEditor As NumericPropertyEditor
      Dim signalYEditor As NumericPropertyEditor
      Dim outputXEditor As NumericPropertyEditor
      Dim outputYEditor As NumericPropertyEditor

      signalXEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(0).XValue)
      signalYEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(0).YValue)
      outputXEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(3).XValue)
      outputYEditor = Builder.CreateEditor(Resource.LookupTable.Value.Entries.Value(3).YValue)

      Return CreateSignalConfigurationControl(signalXEditor, signalYEditor, outputXEditor, outputYEditor)
   End Function

   Private Function CreateSignalConfigurationControl(minXEditor As NumericPropertyEditor, minYEditor As NumericPropertyEditor, maxXEditor As NumericPropertyEditor, maxYEditor As NumericPropertyEditor) As Control
      ' Row 0 holds the Signal and Output headers in columns 1 and 2. Rows 1 and 2 hold the
      ' Minimum and Maximum labels in column 0, with their X and Y editors beside them.
      Dim table As New TableLayoutPanel
      table.RowCount = 3
      table.ColumnCount = 4
      table.AutoSize = True

      m_SignalXLabel = New Label
      m_SignalXLabel.TextAlign = ContentAlignment.MiddleCenter
      m_SignalXLabel.Dock = DockStyle.Fill

      m_SignalYLabel = New Label
      m_SignalYLabel.TextAlign = ContentAlignment.MiddleCenter
      m_SignalYLabel.Dock = DockStyle.Fill

      RefreshSignalXLabel()
      RefreshSignalYLabel()

      Dim minLabel As New Label
      minLabel.Text = "Minimum: "
      minLabel.Dock = DockStyle.Fill
      minLabel.TextAlign = ContentAlignment.MiddleLeft

      Dim maxLabel As New Label
      maxLabel.Text = "Maximum: "
      maxLabel.Dock = DockStyle.Fill
      maxLabel.TextAlign = ContentAlignment.MiddleLeft

      Dim editors As New List(Of NumericPropertyEditor)(New NumericPropertyEditor() {minXEditor, minYEditor, maxXEditor, maxYEditor})

      ' Each editor hides its name and range and shows units by short name, leaving the column
      ' headers to name the values.
      editors.ForEach(Sub(editor) editor.PropertyNameVisible = False)
      editors.ForEach(Sub(editor) editor.UnitsDisplayMode = UnitsDisplayMode.ShortName)
      editors.ForEach(Sub(editor) editor.RangeVisible = False)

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
      ' Only the header row gets a fixed height, the label's preferred height. The label column is
      ' its preferred width plus 8, and each editor column is the editing width plus 30.
      table.RowStyles.Add(New RowStyle(SizeType.Absolute, m_SignalXLabel.PreferredHeight))
      table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, minLabel.PreferredWidth + 8))
      table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, minXEditor.EditingControlWidth + 30))
      table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, minYEditor.EditingControlWidth + 30))

      Return table
   End Function

   Private Sub OnSignalInterpretationChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
      ' A change that ends on the same value does nothing. Otherwise layout is suspended and
      ' BuildUI is posted through BeginInvoke, so the rebuild runs after the current change
      ' handling returns. The lookup-table group is then generated again for the new
      ' interpretation.
      If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
         LayoutLogic.SuspendLayout()

         Me.BeginInvoke(Sub() BuildUI())
      End If
   End Sub

   Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
      ' The signal type only feeds the X header, shown in both modes that show the signal table.
      If Resource.SignalInterpretation.Value = InputSignalInterpretation.Linear OrElse Resource.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
         RefreshSignalXLabel()
      End If
   End Sub

   ''' <summary>
   ''' The Output header is refreshed only while the interpretation is one that shows the signal
   ''' table.
   ''' </summary>
   Private Sub OnObjectUnitChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
      Select Case Resource.SignalInterpretation.Value
         Case InputSignalInterpretation.Linear, InputSignalInterpretation.SetpointOffset
            RefreshSignalYLabel()
      End Select
   End Sub

   Private Sub RefreshSignalXLabel()
      If m_SignalXLabel IsNot Nothing Then
         If m_SignalYLabel.Parent IsNot Nothing Then
            Braretix.Win.Controls.LayoutLogic.SuspendLayout(m_SignalYLabel.Parent)
         End If

         Dim rangeAttribute As RangeAttribute

         ' The range comes from the RangeAttribute on entry 0's signal value. For a range of 0 to
         ' 1234.56, the header reads Signal, then a line break, then [0 - 1,234.6] followed by the
         ' unit's short name. Without the attribute, only the unit appears below Signal.
         rangeAttribute = Resource.LookupTable.Value.Entries.Value(0).XValue.GetAttribute(Of RangeAttribute)(True)

         If rangeAttribute IsNot Nothing Then
            m_SignalXLabel.Text = String.Format("Signal{0}[{1:#,0.#} - {2:#,0.#}]   {3}", Environment.NewLine, rangeAttribute.MinimumValue, rangeAttribute.MaximumValue, Resource.UnitForSignalType.ShortName)
         Else
            m_SignalXLabel.Text = String.Format("Signal{0}{1}", Environment.NewLine, Resource.UnitForSignalType.ShortName)
         End If

         If m_SignalYLabel.Parent IsNot Nothing Then
            Braretix.Win.Controls.LayoutLogic.ResumeLayout(m_SignalYLabel.Parent)
         End If
      End If
   End Sub

   Private Sub RefreshSignalYLabel()
      If m_SignalYLabel IsNot Nothing Then
         Dim unitLabel As String

         unitLabel = String.Empty

         ' With no unit, or with the no_units unit, the header is Output over an empty line.
         If Resource.UnitFromObject IsNot Nothing AndAlso Resource.UnitFromObject.Id <> EngineeringUnits.no_units Then
            unitLabel = Resource.UnitFromObject.ShortName
         End If

         m_SignalYLabel.Text = String.Format("Output{0}{1}", Environment.NewLine, unitLabel)
      End If
   End Sub

   ''' <summary>
   ''' Signal order is checked first; an order error throws, so base validation does not run in that
   ''' case.
   ''' </summary>
   Protected Overrides Sub ISupportsValidation_Validate()
      ValidateLookupTableMinMaxSignalOrder()

      MyBase.ISupportsValidation_Validate()
   End Sub

   Private Sub ValidateLookupTableMinMaxSignalOrder()
      'Verify that the minimum and maximum signals are set in correct order
      Dim minSignal As ObjectProperty = Nothing
      Dim maxSignal As ObjectProperty = Nothing

      ' Other interpretations select no entries, so nothing is checked.
      Select Case Resource.SignalInterpretation.Value
         Case InputSignalInterpretation.Linear
            minSignal = Resource.LookupTable.Value.Entries.Value(0).XValue
            maxSignal = Resource.LookupTable.Value.Entries.Value(1).XValue
         Case InputSignalInterpretation.SetpointOffset
            minSignal = Resource.LookupTable.Value.Entries.Value(0).XValue
            maxSignal = Resource.LookupTable.Value.Entries.Value(3).XValue
      End Select

      If minSignal IsNot Nothing AndAlso maxSignal IsNot Nothing Then
         Dim maxSignalEditor As PropertyEditor

         ' The editor is searched for among this panel's controls and may be Nothing; in that case
         ' only the exception reports the order.
         maxSignalEditor = FindPropertyEditor(maxSignal)

         ' For example, a minimum of 5 and a maximum of 2 marks the maximum editor and throws
         ' InvalidConfigurationException. With 2 and 5, or equal values, any earlier error on that
         ' editor is cleared.
         If minSignal.Value > maxSignal.Value Then

            If maxSignalEditor IsNot Nothing Then
               maxSignalEditor.CustomError = "Item value is not set in ascending order"
            End If

            Throw New Gpl.Model.Configuration.InvalidConfigurationException("Signal values are not set in ascending order")
         End If

         If maxSignalEditor IsNot Nothing Then
            maxSignalEditor.CustomError = String.Empty
         End If
      End If
   End Sub

   ''' <summary>
   ''' Depth-first search: each control is tested for a PropertyEditor bound to this exact property
   ''' object before its children are searched. The first match is returned, and Nothing is returned
   ''' when none matches.
   ''' </summary>
   Private Function FindPropertyEditorWithinControls(prop As ObjectProperty, controls As Control.ControlCollection, recursive As Boolean) As PropertyEditor
      For Each control As Control In controls
         If TypeOf control Is PropertyEditor Then
            Dim editor As PropertyEditor

            editor = DirectCast(control, PropertyEditor)

            If editor.BoundProperty Is prop Then
               Return editor
            End If
         End If

         If recursive Then
            Dim editor As PropertyEditor

            editor = FindPropertyEditorWithinControls(prop, control.Controls, True)

            If editor IsNot Nothing Then
               Return editor
            End If
         End If
      Next

      Return Nothing
   End Function

   Private Function FindPropertyEditor(prop As ObjectProperty) As PropertyEditor
      Return FindPropertyEditorWithinControls(prop, Me.Controls, True)
   End Function

End Class
End Namespace
