' Adds a "..." button to the property editor of a BACnet/IP hardware input's signal interpretation
' when that interpretation is a translation table or multi-level. CanCustomizePropertyEditor
' selects the editor, CustomizePropertyEditor attaches the button, and a click runs
' ShowResourceLookupTableConfiguration. That method fills a modal lookup table configuration from
' the resource's signal type and interpretation before showing it. The handler keeps no state
' between calls; each button remembers its own resource.
#Region " Imports "

Imports System.Drawing

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Win.Controls
Imports Braretix.Shared.Properties

#End Region 'Imports

Public Class IPDynamicUILookupTableCustomizationHandler
    Inherits DynamicUICustomizationHandler

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

#Region "ICustomizeProductModel"

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Accepts the editor only when three tests pass in order: the owner is a hardware input
    ''' resource, prop is that resource's own SignalInterpretation object (compared by reference,
    ''' not by value), and the current interpretation is TransTable or MultiLevel.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
        If TypeOf prop.Owner IsNot BacnetIPHardwareInputResource Then Return False
        Dim resource = CType(prop.Owner, BacnetIPHardwareInputResource)
        If Not ReferenceEquals(prop, resource.SignalInterpretation) Then Return False

        ' For example, an input whose interpretation is TransTable returns True here. Any other
        ' interpretation returns False at the end, so its editor gets no button.
        Select Case resource.SignalInterpretation.Value
            Case BacnetIPInputSignalInterpretation.TransTable, BacnetIPInputSignalInterpretation.MultiLevel
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' The button is added only when NotifyPropertyEditorCustomizing returns True. An owner that is
    ''' not a hardware input resource leaves the editor unchanged.
    ''' </summary>
    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
        If Me.NotifyPropertyEditorCustomizing(prop, editor) Then
            Dim resource = TryCast(prop.Owner, BacnetIPHardwareInputResource)

            If resource IsNot Nothing Then
                Dim button As New Button()
                button.Text = "..."
                ' Only the width is fixed, at 30 before scaling. The height stays at the button's
                ' default, and both are then passed through the editor's scaling helper.
                button.Size = editor.ScalingHelper.ScaleSize(New Size(30, button.Size.Height))
                button.UseVisualStyleBackColor = True
                ' The lambda captures this resource, so each button opens the configuration for
                ' the input it was built for.
                AddHandler button.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                             Me.ShowResourceLookupTableConfiguration(resource)
                                         End Sub

                editor.ExtraControls.Add(button)
            End If
        End If
    End Sub

#End Region

    Private Sub ShowResourceLookupTableConfiguration(resource As BacnetIPHardwareInputResource)
        Using configuration As New BacnetIPLookupTableConfiguration()
            configuration.Application = CType(DirectCast(Me.DynamicUIControl.TreeManager, DisplayableResourceManager), DisplayableResourceManager).Application
            configuration.Resource = resource

            ' Sets the input range and units from the signal type. For example, Voltage0To10Volts
            ' gives 0 to 10 in volts. A signal type not listed here leaves all three values as the
            ' configuration's defaults.
            Select Case resource.SignalType.Value
                Case BacnetIPInputSignalType.Resistance
                    configuration.InputMinValue = 0
                    configuration.InputMaxValue = 350000
                    configuration.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Ohms)
                Case BacnetIPInputSignalType.Voltage0To5Volts
                    configuration.InputMinValue = 0
                    configuration.InputMaxValue = 5
                    configuration.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Volts)
                Case BacnetIPInputSignalType.Voltage0To10Volts
                    configuration.InputMinValue = 0
                    configuration.InputMaxValue = 10
                    configuration.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Volts)
                Case BacnetIPInputSignalType.Current0To20Milliamps
                    configuration.InputMinValue = 0
                    configuration.InputMaxValue = 20
                    configuration.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Milliamperes)
            End Select

            ' MultiLevel inputs edit a table of state texts. Every other interpretation, here
            ' TransTable, edits a numeric table.
            If resource.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel Then
                configuration.LookupTableMode = BacnetIPLookupTableMode.StateTextMode
            Else
                configuration.LookupTableMode = BacnetIPLookupTableMode.NumericMode
            End If

            ' The dialog is modal, and the Using block disposes the configuration only after it
            ' closes.
            configuration.ShowDialog()
        End Using
    End Sub

End Class 'IPDynamicUILookupTableCustomizationHandler
