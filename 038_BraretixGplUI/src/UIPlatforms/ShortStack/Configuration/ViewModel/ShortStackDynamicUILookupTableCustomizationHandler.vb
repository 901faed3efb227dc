' Adds a "..." button next to the signal interpretation editor of a ShortStack hardware input when
' that interpretation is TransTable. The button opens the lookup table dialog for the input's
' model resource. CanCustomizePropertyEditor picks the editor, and CustomizePropertyEditor
' attaches the button. On a click, the dialog's input range, units and table mode are set from the
' resource before it is shown modally.
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Win.Controls
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Data.Units

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
Public Class ShortStackDynamicUILookupTableCustomizationHandler
    Inherits DynamicUICustomizationHandler

#Region " Public Methods "
    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)

    End Sub
#End Region

#Region " Private Methods "
    Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True only for the SignalInterpretation property of a hardware input view model whose
    ''' current value is TransTable. Any other property, owner or interpretation gets False.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor) As Boolean
        If TypeOf prop.Owner Is ShortStackHardwareInputResourceViewModel Then
            Dim resource As ShortStackHardwareInputResourceViewModel = DirectCast(prop.Owner, ShortStackHardwareInputResourceViewModel)
            If prop Is resource.SignalInterpretation Then
                Select Case resource.SignalInterpretation.Value
                    Case InputSignalInterpretation.TransTable, _
                         InputSignalInterpretation.TransTable
                        Return True
                End Select
            End If
        End If
        Return False

    End Function


    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As PropertyEditor)
        ' No button is added when NotifyPropertyEditorCustomizing returns False.
        If NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim resource As ShortStackHardwareInputResourceViewModel = TryCast(prop.Owner, ShortStackHardwareInputResourceViewModel)

            If resource IsNot Nothing Then
                Dim showLookupTableConfigurationButton As New Button()
                showLookupTableConfigurationButton.Text = "..."
                ' Width is 30 scaled by the editor's scaling helper; height stays at the button's
                ' default.
                showLookupTableConfigurationButton.Size = editor.ScalingHelper.ScaleSize(New System.Drawing.Size(30, showLookupTableConfigurationButton.Size.Height))
                showLookupTableConfigurationButton.UseVisualStyleBackColor = True
                ' The lambda captures the view model and, on each click, passes its model
                ' resource, so the dialog works on the model resource rather than the view model.
                AddHandler showLookupTableConfigurationButton.Click, Sub(clickSender, clickEvent) Me.ShowResourceLookupTableConfiguration(DirectCast(DirectCast(resource, ShortStackResourceViewModel).ModelResource, ShortStackHardwareInputResource))
                editor.ExtraControls.Add(showLookupTableConfigurationButton)
            End If
        End If
    End Sub

    Private Sub ShowResourceLookupTableConfiguration(ByVal resource As ShortStackHardwareInputResource)
        Using dialog As New LookupTableConfiguration
            ' This cast requires the tree manager to be a DisplayableResourceManager; the dialog
            ' takes its application from it.
            dialog.Application = DirectCast(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application
            dialog.Resource = resource

            ' Each signal type sets the dialog's input range and unit. For example,
            ' Voltage0To10Volts gives 0 to 10 in volts. A signal type not listed here leaves the
            ' dialog's own values in place.
            Select Case resource.SignalType.Value
                Case InputSignalType.Resistance '0-350k ohm

                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 350000
                    dialog.InputUnits = UnitsManager.GetUnit(EngineeringUnits.OHMS)

                Case InputSignalType.Voltage0To5Volts
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 5
                    dialog.InputUnits = UnitsManager.GetUnit(EngineeringUnits.VOLTS)
                Case InputSignalType.Voltage0To10Volts
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 10
                    dialog.InputUnits = UnitsManager.GetUnit(EngineeringUnits.VOLTS)
                Case InputSignalType.Current0To20Milliamps
                    dialog.InputMinValue = 0
                    dialog.InputMaxValue = 20
                    dialog.InputUnits = UnitsManager.GetUnit(EngineeringUnits.MILLIAMPERES)

            End Select

            ' TransTable edits the table as state texts; any other interpretation edits it as
            ' numbers.
            If resource.SignalInterpretation.Value = InputSignalInterpretation.TransTable Then
                dialog.LookupTableMode = LookupTableMode.StateTextMode
            Else
                dialog.LookupTableMode = LookupTableMode.NumericMode

            End If
            ' The dialog is shown modally, and the Using block disposes it after it closes.
            dialog.ShowDialog()
        End Using
    End Sub
#End Region
End Class
End Namespace
