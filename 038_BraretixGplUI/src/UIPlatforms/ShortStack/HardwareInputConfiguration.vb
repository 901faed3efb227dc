' Configuration form for one hardware input resource of a short-stack device. On load it reads the
' device template's feature flags for this input's index. It uses those flags to drop
' signal-interpretation and signal-type choices the input can't support, then shows, hides,
' retitles and re-ranges editors to match the chosen interpretation. Changes to the bound resource
' arrive through OnResourcePropertyChanged, which dispatches to layout, range or enable updates. A
' changed interpretation is only flagged; the network variable type is reconciled with it when the
' configuration is sent, possibly through a type selection dialog. Validation adds an
' ascending-order check on lookup-table X values before the base validation runs.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports System.ComponentModel
Imports Braretix.Network.Win
Imports System.Windows.Forms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.UI.TypeSelection
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports System.Collections.ObjectModel


Namespace UIPlatforms.ShortStack
Public Class HardwareInputConfiguration
    Inherits ShortStackResourceConfiguration

    ''' <summary>
    ''' Bitmask of the features this input supports. Every filter below tests it with a bitwise And.
    ''' It stays None until Load assigns it, and the filter handlers that read it are attached only
    ''' after that assignment.
    ''' </summary>
    Private m_Features As HardwareInputFeatures = HardwareInputFeatures.None
    ''' <summary>
    ''' Set when SignalInterpretation changes and read in SendConfigurationToDevice to decide
    ''' whether the network variable type must be rechecked. Nothing in this class sets it back to
    ''' False, so every later send repeats the check.
    ''' </summary>
    Private m_SignalInterpretationHasChanged As Boolean

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez toute initialisation après l'appel InitializeComponent().

    End Sub

    ''' <summary>
    ''' Narrows the base Resource to the hardware input type. DirectCast throws InvalidCastException
    ''' if the base holds another resource type, and yields Nothing when the base holds Nothing.
    ''' </summary>
    Public Shadows Property Resource() As ShortStackHardwareInputResource
        Get
            Return DirectCast(MyBase.Resource, ShortStackHardwareInputResource)
        End Get
        Set(ByVal value As ShortStackHardwareInputResource)
            MyBase.Resource = value
        End Set
    End Property


    ''' <summary>
    ''' Order matters here. m_Features must be filled before the enum filters are attached, because
    ''' the filters read it. Ranges and thermistor items are also set up before the first layout
    ''' pass, which refreshes peSignalType.
    ''' </summary>
    Private Sub HardwareInputConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        ' The fixed design height of 620 goes through the form's scaling helper before it is
        ' applied.
        Me.Height = Me.ScalingHelper.ScaleHeight(620)

        ' Finds the template's HardwareInputComponent and asks it for the features of this
        ' resource's Index. The CType throws if the platform isn't a ShortStackPlatform. A
        ' template without the component yields Nothing, and the GetHardwareInputFeatures call
        ' then throws NullReferenceException.
        m_Features = CType(CType(Resource.DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(HardwareInputComponent)), HardwareInputComponent).GetHardwareInputFeatures(Resource.Index)
        'special labels
        Me.ogbIndividual.Text = Resource.LmoName + " - " + Me.Resource.OutputVariableName + " (Status)"
        ' The common status box is titled from the programmatic name of the object that owns the
        ' shared network variable. That owner must be castable to ILonObject, or the CType throws.
        Dim common As INetworkVariable = Me.Resource.GetCommonNetworkVariable()
        Me.ogbCommon.Text = (CType(common.Owner, ILonObject)).ProgrammaticName + " - " + Me.Resource.CommonOutputVariableName + " (Common Status)"

        ' Populate SignalType
        AddHandler Me.peSignalInterpretation.AddingEnumMember, AddressOf OnAddingSignalInterpretation
        ' Each handler is called per enum member while the editor builds its list, and can cancel
        ' members the hardware lacks.
        AddHandler Me.peSignalType.AddingEnumMember, AddressOf OnAddingSignalType

        ' Applies limit-checking validation, ranges, units and number formats for the current
        ' signal type before the first layout.
        ConfigureRangesFromSignalType()

        'Populate ThermistorType
        LoadThermistorTypes()

        ' First layout pass for the current interpretation; later passes happen only through
        ' OnSignalInterpretationChanged.
        DisplayInterfaceForSignalInterpretation()

        ' The COV timing editors, both individual and common, always show seconds; they are not
        ' touched by the unit logic in ConfigureRangesFromSignalInterpretation.
        Me.peCovMinSendTime.CustomUnits = "s"
        Me.peCovPeriod.CustomUnits = "s"
        Me.peCovMinSendTimeCommon.CustomUnits = "s"
        Me.peCovPeriodCommon.CustomUnits = "s"

        ' For SNVT_switch the COV increment is a structured value, so the editor binds to the
        ' first node of its value. Any other type binds to the CovIncrement property itself.
        If Me.Resource.Type.FullTypeName = "SNVT_switch" Then
            Me.peCovIncrement.ObjectQuery = "CovIncrement/ValueNode/Nodes(0)"
        Else
            Me.peCovIncrement.ObjectQuery = "CovIncrement"
        End If

    End Sub

    ''' <summary>
    ''' Detaches the two enum filters attached in Load, so the editors stop calling into this form
    ''' once it is closed.
    ''' </summary>
    Private Sub HardwareInputConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler Me.peSignalType.AddingEnumMember, AddressOf OnAddingSignalType
        RemoveHandler Me.peSignalInterpretation.AddingEnumMember, AddressOf OnAddingSignalInterpretation
    End Sub


    ''' <summary>
    ''' Opens the lookup table editor with the raw signal's X-axis range and units taken from the
    ''' current signal type. For example, Voltage0To10Volts gives 0 to 10 in volts. A signal type
    ''' outside these four cases leaves the dialog's input range and units unset by this method.
    ''' </summary>
    Private Sub btnLookupTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLookupTable.Click
        Using dlg As New LookupTableConfiguration()
            dlg.Application = Me.Application
            dlg.Resource = Me.Resource
            dlg.ErrorProvider = Me.ErrorProvider

            Select Case Me.Resource.SignalType.Value
                Case InputSignalType.Resistance
                    dlg.InputMinValue = 0
                    dlg.InputMaxValue = 350000
                    dlg.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Ohms)
                Case InputSignalType.Voltage0To5Volts
                    dlg.InputMinValue = 0
                    dlg.InputMaxValue = 5
                    dlg.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Volts)
                Case InputSignalType.Voltage0To10Volts
                    dlg.InputMinValue = 0
                    dlg.InputMaxValue = 10
                    dlg.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Volts)
                Case InputSignalType.Current0To20Milliamps
                    dlg.InputMinValue = 0
                    dlg.InputMaxValue = 20
                    dlg.InputUnits = UnitsManager.GetUnit(EngineeringUnits.Milliamperes)
            End Select
            ' The table is always edited in numeric mode here, whatever the signal type.
            dlg.LookupTableMode = LookupTableMode.NumericMode
            dlg.ShowDialog()
        End Using
    End Sub

    Protected Overrides ReadOnly Property AutoChangeMeasurementSystem() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' The type reconciliation runs before the base send, so any network variable type change is
    ''' already applied when the configuration goes out.
    ''' </summary>
    Protected Overrides Sub SendConfigurationToDevice()

        If Me.m_SignalInterpretationHasChanged Then
            AssignNewTypeFromSignalInterpretation()
        End If

        MyBase.SendConfigurationToDevice()

    End Sub

    ''' <summary>
    ''' boolList holds the types that already fit the new interpretation; allowedTypeList is the
    ''' wider set offered in the selector. If the current format type is in boolList, nothing
    ''' happens. For example, a switch to Thermistor while the variable is SNVT_switch finds no
    ''' match in SNVT_temp_p/SNVT_temp_f, so the selector opens with four temperature and count
    ''' types. Interpretations other than Digital, SetpointOffset and Thermistor leave both lists
    ''' empty and change nothing.
    ''' </summary>
    Private Sub AssignNewTypeFromSignalInterpretation()
        ' Assign to the hardware output resource a new type based
        ' on the selected SignalInterpretation
        Dim boolList As New List(Of String)
        Dim allowedTypeList As New List(Of String)
        Select Case Me.Resource.SignalInterpretation.Value

            Case InputSignalInterpretation.Digital

                'boolType are assigned to SignalType value = 3
                boolList.AddRange(New String() {"SNVT_switch"})

                'counts
                allowedTypeList.AddRange(New String() {"SNVT_switch", "SNVT_count_inc", "SNVT_count_inc_f"})

            Case InputSignalInterpretation.SetpointOffset

                'deltaTemp types are assigned to SignalType value = 6
                boolList.AddRange(New String() {"SNVT_temp_diff_p"})
                allowedTypeList.AddRange(New String() {"SNVT_temp_diff_p", "SNVT_count_inc", "SNVT_count_inc_f"})

            Case InputSignalInterpretation.Thermistor

                'temperature types allowed with thermistor
                boolList.AddRange(New String() {"SNVT_temp_p", "SNVT_temp_f"})
                'counts
                allowedTypeList.AddRange(New String() {"SNVT_temp_p", "SNVT_temp_f", "SNVT_count_inc", "SNVT_count_inc_f"})

        End Select

        ' Count is converted to Boolean, so this is True for any non-empty list.
        If boolList.Count Then

            Dim existingType As String = String.Empty
            ' With no Format, existingType stays empty and can never match the non-empty names in
            ' boolList, so the selector always opens.
            If Me.Resource.Format IsNot Nothing Then existingType = Me.Resource.Format.TypeName
            Dim foundExistingType As Boolean
            For Each bool As String In boolList
                ' String.Equals compares ordinally and case-sensitively, so the names must match
                ' exactly.
                If String.Equals(bool, existingType) = True Then
                    foundExistingType = True
                    Exit For
                End If
            Next

            ' The selector opens preselected on the current type and restricted to
            ' allowedTypeList.
            If Not foundExistingType Then

                Dim typeSelector As New NvTypeSelector()
                typeSelector.CurrentTypeName = existingType
                typeSelector.AllowedTypes = allowedTypeList
                ' Only OK applies a new type. On Cancel the old type stays and the change flag
                ' stays set, so the next send asks again.
                If typeSelector.ShowDialog(Application.MainForm) = DialogResult.OK Then
                    CType(Application.UIPlatform, ShortStackUIPlatform).ChangeNetworkVariableType(Resource, New TypeFormatInfo(typeSelector.SelectedTypeName))
                    ' Digital inputs also get a BooleanFormat as resource format, applied after
                    ' the network variable type change.
                    If Resource.SignalInterpretation.Value = InputSignalInterpretation.Digital Then
                        Resource.ResourceFormat = New BooleanFormat
                    End If
                End If
                typeSelector.Dispose()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Once binding is complete, ranges and units are derived again from the bound SignalType, so
    ''' the editors match the bound values.
    ''' </summary>
    Protected Overrides Sub OnObjectBindingDone()
        MyBase.OnObjectBindingDone()

        Me.OnSignalTypeChanged()
    End Sub

    ''' <summary>
    ''' Dispatches by reference identity of the changed property object. Only SignalInterpretation,
    ''' SignalType and Options react here, and other property changes are ignored by this override.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
        If e.Property Is Resource.SignalInterpretation Then
            OnSignalInterpretationChanged()
        Else
            If e.Property Is Resource.SignalType Then
                OnSignalTypeChanged()
            Else
                If e.Property Is Resource.Options Then
                    OnOptionsChanged(e.NewValue)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' The layout is rebuilt first, then the flag records that the network variable type must be
    ''' checked at the next send.
    ''' </summary>
    Private Sub OnSignalInterpretationChanged()
        DisplayInterfaceForSignalInterpretation()
        Me.m_SignalInterpretationHasChanged = True
    End Sub

    ''' <summary>
    ''' prop is the new Options collection. Index 4 enables the signal low and high limit editors,
    ''' and index 3 enables the minimum and maximum editors. The collection needs at least five
    ''' entries, or the indexer throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub OnOptionsChanged(ByVal prop As ReadOnlyCollection(Of BooleanProperty))
        If prop(4).Value Then
            peSignalLowLimit.Enabled = True
            peSignalHighLimit.Enabled = True
        Else
            peSignalLowLimit.Enabled = False
            peSignalHighLimit.Enabled = False
        End If

        If prop(3).Value Then
            peMinimum.Enabled = True
            peMaximum.Enabled = True
        Else
            peMinimum.Enabled = False
            peMaximum.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' A signal type change only re-derives ranges, units and formats; editor visibility is left as
    ''' it is.
    ''' </summary>
    Private Sub OnSignalTypeChanged()
        ConfigureRangesFromSignalType()
    End Sub

    ''' <summary>
    ''' Keeps an interpretation in the list only if its feature bit is set in m_Features, and
    ''' setting Cancel drops the member. For example, with m_Features holding Digital and Linear,
    ''' Pulse is dropped because m_Features And Pulse is zero. A value with no Case here, such as
    ''' Disconnected, is never cancelled.
    ''' </summary>
    Private Sub OnAddingSignalInterpretation(ByVal sender As Object, ByVal e As Braretix.Network.Win.AddingEnumMemberEventArgs)
        ' NumericValue is a Double, so each enum value is converted with CDbl before the
        ' comparison.
        Select Case e.Item.NumericValue
            Case CDbl(InputSignalInterpretation.Digital)
                If (m_Features And HardwareInputFeatures.Digital) <> HardwareInputFeatures.Digital Then
                    e.Cancel = True
                End If

            Case CDbl(InputSignalInterpretation.TransTable)
                If (m_Features And HardwareInputFeatures.TransTable) <> HardwareInputFeatures.TransTable Then
                    e.Cancel = True
                End If

            Case CDbl(InputSignalInterpretation.Pulse)
                If (m_Features And HardwareInputFeatures.Pulse) <> HardwareInputFeatures.Pulse Then
                    e.Cancel = True
                End If

            Case CDbl(InputSignalInterpretation.TransTable)
                If (m_Features And HardwareInputFeatures.TransTable) <> HardwareInputFeatures.TransTable Then
                    e.Cancel = True
                End If

            Case CDbl(InputSignalInterpretation.SetpointOffset)
                If (m_Features And HardwareInputFeatures.SetpointOffset) <> HardwareInputFeatures.SetpointOffset Then
                    e.Cancel = True
                End If

            Case CDbl(InputSignalInterpretation.Thermistor)
                If (m_Features And HardwareInputFeatures.Thermistor) <> HardwareInputFeatures.Thermistor Then
                    e.Cancel = True
                End If

            Case CDbl(InputSignalInterpretation.Linear)
                If (m_Features And HardwareInputFeatures.Linear) <> HardwareInputFeatures.Linear Then
                    e.Cancel = True
                End If

        End Select
    End Sub


    ''' <summary>
    ''' Two filters apply in sequence. First, the three voltage and current types are dropped when
    ''' their feature bit is missing; other signal types get no feature check. Second, for Digital,
    ''' Pulse, Thermistor and SetpointOffset, every member except the one with numeric value 0 is
    ''' dropped, leaving a single choice.
    ''' </summary>
    Private Sub OnAddingSignalType(ByVal sender As Object, ByVal e As Braretix.Network.Win.AddingEnumMemberEventArgs)
        Select Case e.Item.NumericValue
            Case CDbl(InputSignalType.Voltage0To5Volts)
                If (m_Features And HardwareInputFeatures.Voltage0To5Volts) <> HardwareInputFeatures.Voltage0To5Volts Then
                    e.Cancel = True
                End If
            Case CDbl(InputSignalType.Voltage0To10Volts)
                If (m_Features And HardwareInputFeatures.Voltage0To10Volts) <> HardwareInputFeatures.Voltage0To10Volts Then
                    e.Cancel = True
                End If
            Case CDbl(InputSignalType.Current0To20Milliamps)
                If (m_Features And HardwareInputFeatures.Current0To20Milliamps) <> HardwareInputFeatures.Current0To20Milliamps Then
                    e.Cancel = True
                End If
        End Select

        ' Reads the interpretation at the moment the list is built, so the result depends on the
        ' resource's state when peSignalType enumerates its members.
        If Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.Digital OrElse Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.Pulse OrElse Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.Thermistor OrElse Me.Resource.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
            If e.Item.NumericValue <> 0 Then
                e.Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Layout is suspended on the tab, so the many visibility changes are laid out once at
    ''' ResumeLayout. The steps run in order: panel visibility, the per-interpretation editor setup,
    ''' unit labels, group box resizing, signal type refresh, then hiding group boxes whose children
    ''' are all hidden.
    ''' </summary>
    Private Sub DisplayInterfaceForSignalInterpretation()

        Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me.tabConfiguration)

        ' Disconnected hides the whole settings panel; any other value shows it.
        Select Case Me.Resource.SignalInterpretation.Value
            Case InputSignalInterpretation.Disconnected
                Me.flpSettings.ProgrammerVisible = False
            Case Else
                Me.flpSettings.ProgrammerVisible = True
        End Select

        ' Values without their own Case fall to Case Else and get the disconnected editor setup,
        ' with the panel left visible.
        Select Case Me.Resource.SignalInterpretation.Value

            Case InputSignalInterpretation.Digital
                DisplayInterfaceForDigital()

            Case InputSignalInterpretation.Pulse
                DisplayInterfaceForPulse()

            Case InputSignalInterpretation.TransTable
                DisplayInterfaceForTransTable()

            Case InputSignalInterpretation.TransTable
                DisplayInterfaceForMultiLeVel()

            Case InputSignalInterpretation.SetpointOffset
                DisplayInterfaceForSetpointOffset()

            Case InputSignalInterpretation.Thermistor
                DisplayInterfaceForThermistor()

            Case InputSignalInterpretation.Linear
                DisplayInterfaceForLinear()

            Case Else
                DisplayInterfaceForDisconnected()

        End Select

        ' Units are set after the per-interpretation setup, so the labels reflect the resource
        ' format as it stands at this point.
        ConfigureRangesFromSignalInterpretation()

        'resize group boxes
        For Each c As Control In flpSettings.Controls
            ' Each group box is autosized once to measure its content, then fixed at that width
            ' and 8 pixels less than that height. This way it follows the visibility changes made
            ' above.
            If TypeOf c Is GroupBox Then
                Dim groupBoxControl As GroupBox = CType(c, GroupBox)
                ' Set AutoSize to True
                groupBoxControl.AutoSize = True
                ' then retrieve its size
                Dim grownSize As Size = groupBoxControl.Size
                ' Set AutoSize to False
                groupBoxControl.AutoSize = False
                ' then reduce its size
                groupBoxControl.Size = New Size(grownSize.Width, grownSize.Height - 8)
            End If

        Next

        ' Reloads the signal type editor once the new interpretation's layout is in place.
        peSignalType.RefreshValue()

        ' Display/hide controls/groupboxes based on their content visibility
        ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(Me.flpSettings)

        ' Pairs with the SuspendLayout at the top of this method; a return between them would
        ' leave the tab's layout suspended.
        Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me.tabConfiguration)
    End Sub

#Region " Auto Range Configuration "

    ''' <summary>
    ''' The unit shown for offset, default and the minimum and maximum editors comes from the
    ''' resource format. A DrfFormat gives its units for the project's measurement system, and an
    ''' EngineeringUnitsFormat gives its unit's short name. With neither format, Thermistor and
    ''' SetpointOffset fall back to degrees Celsius for Metric or Fahrenheit otherwise, and other
    ''' interpretations get an empty unit.
    ''' </summary>
    Private Sub ConfigureRangesFromSignalInterpretation()
        Dim selectedSignalInterpretation As InputSignalInterpretation = Me.Resource.SignalInterpretation.Value
        Dim selectedUnit As String = String.Empty

        ' Retrieve current resource units to display
        If TypeOf Me.Resource.ResourceFormat Is DrfFormat Then
            selectedUnit = CType(Me.Resource.ResourceFormat, DrfFormat).GetUnits(Me.Application.ProjectManager.Project.MeasurementSystem)
        ElseIf TypeOf Me.Resource.ResourceFormat Is EngineeringUnitsFormat Then
            selectedUnit = CType(Me.Resource.ResourceFormat, EngineeringUnitsFormat).Units.ShortName
        ElseIf selectedSignalInterpretation = InputSignalInterpretation.Thermistor OrElse selectedSignalInterpretation = InputSignalInterpretation.SetpointOffset Then
            If Me.Application.ProjectManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                selectedUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius).ShortName
            Else
                selectedUnit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit).ShortName
            End If
        End If

        Me.peOffset.CustomUnits = selectedUnit
        Me.peDefault.CustomUnits = selectedUnit
        Me.lblUnits.Text = selectedUnit

        Me.peMinimum.CustomUnits = selectedUnit
        Me.peMaximum.CustomUnits = selectedUnit

    End Sub

    ''' <summary>
    ''' Every signal-side editor gets the range 0 to MaximumValueForSignalType, and the signal
    ''' offset gets the symmetric range around zero. For example, a maximum of 10 gives limits of
    ''' 0..10, an offset range of -10..10, and a label of "[0 - 10]" followed by the unit name.
    ''' </summary>
    Private Sub ConfigureRangesFromSignalType()
        'Groupboxes for SignalType range checking are validated only if limit checking of range is activated (options(4))
        If Me.Resource.Options.Value(4).Value = False Then
            ' Whether the limit editors take part in validation follows option 4, the same flag
            ' that enables them.
            Me.peSignalLowLimit.CausesValidation = False
            Me.peSignalHighLimit.CausesValidation = False
        Else
            Me.peSignalLowLimit.CausesValidation = True
            Me.peSignalHighLimit.CausesValidation = True
        End If

        ' Configure range for Signal low/high limit
        SetUnitAndRange(Me.peSignalHighLimit, 0, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType)
        ' Low and high limits share one range, so their relative order is not enforced by these
        ' ranges.
        SetUnitAndRange(Me.peSignalLowLimit, 0, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType)

        ' Configure range for TransTableX1/X2
        SetRange(Me.peTransTableX1, 0, Me.Resource.MaximumValueForSignalType)
        ' Only the X values of the lookup table are bounded by the signal range; the Y values are
        ' ranged by the per-interpretation layouts.
        SetRange(Me.peTransTableX2, 0, Me.Resource.MaximumValueForSignalType)

        ' Set Signal Range Label
        Me.lblSignalRange.Text = String.Format("[{0:#,0} - {1:#,0}] {2}", 0, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType.Name)

        ' Configure range for Signal Offset
        SetUnitAndRange(Me.peSignalOffset, -Me.Resource.MaximumValueForSignalType, Me.Resource.MaximumValueForSignalType, Me.Resource.UnitForSignalType)

        'Configure format/rounding numeric value for transtable and limits
        Select Case Me.Resource.SignalType.Value
            ' Resistance values are shown as whole numbers with thousands grouping.
            Case InputSignalType.Resistance
                SetRoundingPrecisionOfSignal("#,0")
            ' Voltage and current values are shown with up to four decimals.
            Case InputSignalType.Current0To20Milliamps, InputSignalType.Voltage0To10Volts, InputSignalType.Voltage0To5Volts
                SetRoundingPrecisionOfSignal("#,0.####")
            Case Else
                ' Ignore
        End Select
    End Sub

#End Region

#Region " Display Interface Configuration "


    ''' <summary>
    ''' Pulse reuses the minimum and maximum editors as falling and rising increments. They get the
    ''' full Single range and are always enabled, with no Options check. The out-of-range group box
    ''' is retitled "Configuration", and the other settings groups shown here are hidden.
    ''' </summary>
    Private Sub DisplayInterfaceForPulse()
        'SelectionGB
        Me.peSignalType.ProgrammerVisible = False

        'OutOfRangeFaultGB(show)
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Falling Increment:"
        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMinimum.Enabled = True
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Rising Increment:"
        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue
        Me.peMaximum.Enabled = True

        'OutputConfigurationGB(hide)
        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False

        'SignalConfigurationGB(hide)
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = False

        'OptionGB(hide)
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False

        'FaultManagementGB(hide)
        Me.peOutOfRange.ProgrammerVisible = False
        Me.peSignalFault.ProgrammerVisible = False

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        ' Each layout resets the Y editors' ranges, because SetpointOffset narrows them to one
        ' side of zero.
        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        'Config GroupBox
        ' Hide groupboxes that do not contain visible child controls
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False

        'Show the out of range and its title
        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        ' Other layouts set this title back to "Out Of Range Management", so switching away from
        ' Pulse restores it.
        Me.gbOutOfRangeManagement.Text = "Configuration"

        'Hides Supply Type
        Me.bpeFastPulse.ProgrammerVisible = CBool((m_Features And HardwareInputFeatures.FastPulse) = HardwareInputFeatures.FastPulse)

        Me.gbOutputConditionning.ProgrammerVisible = False

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub
    ''' <summary>
    ''' The translation table layout shows signal type, limits, offsets, the lookup table button and
    ''' the option and fault editors. Minimum and maximum are enabled by option 3, and the signal
    ''' limits by option 4.
    ''' </summary>
    Private Sub DisplayInterfaceForTransTable()
        'Selection(show)
        Me.peSignalType.ProgrammerVisible = True

        'OutOfRangeFaultGB(show)
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue

        ' Reads Options through the generic Properties lookup by name. Index 3 gates the minimum
        ' and maximum editors, as in the other layouts.
        If CType(Me.Resource, AdvancedConfigurableResource).Properties("Options").Value(3).value = False Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        'OutputConfigurationGB(show)
        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = True

        'SignalConfigurationGB(show)
        Me.peSignalOffset.ProgrammerVisible = True
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True
        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If
        Me.peDefaultState.ProgrammerVisible = False
        ' In the layouts shown here, only the translation table and multi-level setups make the
        ' lookup table button visible.
        Me.btnLookupTable.Visible = True

        'OptionGB(show)
        Me.peUseFilter.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = True
        Me.peSmoothCurve.ProgrammerVisible = True
        Me.opOptions.ProgrammerVisible = True

        'FaultManagementGB(show)
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = True

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Show groupboxes
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = True

        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"

        'Supply Type
        Me.bpeFastPulse.ProgrammerVisible = False

        Me.gbOutputConditionning.ProgrammerVisible = True

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub
    ''' <summary>
    ''' Digital keeps only the options group with the reverse action editor. It is the only layout
    ''' here that hides the COV increment.
    ''' </summary>
    Private Sub DisplayInterfaceForDigital()
        'Selection(hide)
        Me.peSignalType.ProgrammerVisible = False

        'OutOfRangeFaultGB(hide)
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False

        'OutputConfigurationGB(hide)
        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False

        'SignalConfigurationGB(hide)
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = False

        'OptionGB(hide)
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = True
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False

        'FaultManagementGB(hide)
        Me.peOutOfRange.ProgrammerVisible = False
        Me.peSignalFault.ProgrammerVisible = False

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        'Config GroupBox
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = False
        Me.peCovIncrement.ProgrammerVisible = False

    End Sub
    ''' <summary>
    ''' The multi-level layout binds the second X and Y editors to lookup table entry 5 and limits
    ''' that X value to 0..350000. RefreshValue reloads both editors because their object query
    ''' changed.
    ''' </summary>
    Private Sub DisplayInterfaceForMultiLeVel()
        'SelectionGB(show)
        Me.peSignalType.ProgrammerVisible = True

        'OutOfRangeFaultGB(hide)
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False

        'OutputConfigurationGB(show)
        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = False

        'SignalConfigurationGB(show)
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True
        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If
        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = True

        'OptionGB(hide)
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False

        'FaultManagementGB(show SignalFault/hide OutOfRange)
        Me.peOutOfRange.ProgrammerVisible = False
        Me.peSignalFault.ProgrammerVisible = True

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        Me.peTransTableX2.MinimumValue = 0
        Me.peTransTableX2.MaximumValue = 350000
        ' String.Format yields "LookupTable/Value/Entries(5)/XValue"; the Y query below follows
        ' the same pattern.
        Me.peTransTableX2.ObjectQuery = String.Format("LookupTable/Value/Entries({0})/XValue", 5)
        Me.peTransTableY2.ObjectQuery = String.Format("LookupTable/Value/Entries({0})/YValue", 5)
        Me.peTransTableX2.RefreshValue()
        Me.peTransTableY2.RefreshValue()

        ' Config group boxes visibility
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.gbOutputConditionning.ProgrammerVisible = True

        ' Show the cov increment
        Me.peCovIncrement.ProgrammerVisible = True

    End Sub
    ''' <summary>
    ''' Setpoint offset confines the minimum to zero or below and the maximum to zero or above. The
    ''' first and second Y values get the same split, and the second X and Y editors are bound to
    ''' entry 3.
    ''' </summary>
    Private Sub DisplayInterfaceForSetpointOffset()
        'SelectionGB(hide)
        Me.peSignalType.ProgrammerVisible = False

        'OutOfRangeFaultGB(show)
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = 0
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peMaximum.MinimumValue = 0
        Me.peMaximum.MaximumValue = Single.MaxValue

        If Me.Resource.Options.Value(3).Value = False Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        'OutputConfigurationGB(show)
        Me.peDefaultState.ProgrammerVisible = False
        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = False

        'SignalConfigurationGB(show)
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True
        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If
        Me.btnLookupTable.Visible = False

        'OptionGB(hide)
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False


        'FaultManagementGB(show)
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = True

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        Me.peTransTableY1.MinimumValue = Single.MinValue
        ' For example, Y1 may be -5 but not 2, while Y2 may be 2 but not -5.
        Me.peTransTableY1.MaximumValue = 0
        Me.peTransTableY2.MinimumValue = 0
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        Me.peTransTableX2.MinimumValue = 0
        Me.peTransTableX2.MaximumValue = 350000
        ' Entry 3 is also the entry that ValidateOrder compares against entry 0 for this
        ' interpretation.
        Me.peTransTableX2.ObjectQuery = "LookupTable/Value/Entries(3)/XValue"
        Me.peTransTableY2.ObjectQuery = "LookupTable/Value/Entries(3)/YValue"
        Me.peTransTableX2.RefreshValue()
        Me.peTransTableY2.RefreshValue()

        'Config GroupBox
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = True
        Me.gbFaultManagement.ProgrammerVisible = True

        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"

        'Supply Type
        Me.bpeFastPulse.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = True

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub
    ''' <summary>
    ''' The thermistor layout shows the thermistor type and signal offset and hides the signal
    ''' limits and the lookup table button. Minimum and maximum follow option 3.
    ''' </summary>
    Private Sub DisplayInterfaceForThermistor()
        'SelectionGB(show)
        Me.peSignalType.ProgrammerVisible = False

        'OutOfRangeFaultGB(show)
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue

        If Me.Resource.Options.Value(3).Value = False Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        'OutputConfigurationGB(show)
        Me.peDefaultState.ProgrammerVisible = False
        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = True

        'SignalConfigurationGB(show)
        Me.peSignalOffset.ProgrammerVisible = True
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.btnLookupTable.Visible = False

        'OptionGB(show)
        Me.peUseFilter.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = True
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = True

        'FaultManagementGB(hide/show)
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = False

        'ThermistorTypeGB(show)
        Me.peThermistorType.ProgrammerVisible = True

        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        'Config GroupBox
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False

        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.bpeFastPulse.ProgrammerVisible = False

        Me.gbOutputConditionning.ProgrammerVisible = True


        ' Show the cov increment
        Me.peCovIncrement.ProgrammerVisible = True

    End Sub
    ''' <summary>
    ''' The linear layout binds the second X and Y editors to lookup entry 1, the entry that
    ''' ValidateOrder uses as the high limit for interpretations other than SetpointOffset. The
    ''' minimum and maximum editors follow option 3, and the signal limits follow option 4.
    ''' </summary>
    Private Sub DisplayInterfaceForLinear()
        'SelectionGB(show)
        Me.peSignalType.ProgrammerVisible = True

        'OutOfRangeFaultGB(show)
        Me.peMinimum.ProgrammerVisible = True
        Me.peMinimum.PropertyName = "Minimum:"
        Me.peMinimum.MinimumValue = Single.MinValue
        Me.peMinimum.MaximumValue = Single.MaxValue
        Me.peMaximum.ProgrammerVisible = True
        Me.peMaximum.PropertyName = "Maximum:"
        Me.peMaximum.MinimumValue = Single.MinValue
        Me.peMaximum.MaximumValue = Single.MaxValue

        If Me.Resource.Options.Value(3).Value = False Then
            Me.peMinimum.Enabled = False
            Me.peMaximum.Enabled = False
        Else
            Me.peMinimum.Enabled = True
            Me.peMaximum.Enabled = True
        End If

        'OutputConfigurationGB(show)
        Me.peDefaultState.ProgrammerVisible = False
        Me.peDefault.ProgrammerVisible = True
        Me.peOffset.ProgrammerVisible = False

        'SignalConfigurationGB(show)
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = True
        Me.peSignalHighLimit.ProgrammerVisible = True
        If Me.Resource.Options.Value(4).Value = False Then
            Me.peSignalLowLimit.Enabled = False
            Me.peSignalHighLimit.Enabled = False
        Else
            Me.peSignalLowLimit.Enabled = True
            Me.peSignalHighLimit.Enabled = True
        End If
        Me.btnLookupTable.Visible = False

        'OptionGB(show)
        Me.peUseFilter.ProgrammerVisible = True
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = True

        'FaultManagementGB(show)
        Me.peOutOfRange.ProgrammerVisible = True
        Me.peSignalFault.ProgrammerVisible = True

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue


        Me.peTransTableX2.MinimumValue = 0
        Me.peTransTableX2.MaximumValue = 350000
        Me.peTransTableX2.ObjectQuery = "LookupTable/Value/Entries(1)/XValue"
        Me.peTransTableY2.ObjectQuery = "LookupTable/Value/Entries(1)/YValue"
        Me.peTransTableX2.RefreshValue()
        Me.peTransTableY2.RefreshValue()

        ' Config GroupBox
        Me.gbSelection.ProgrammerVisible = True
        Me.gbOptions.ProgrammerVisible = True
        Me.gbSignalConfiguration.ProgrammerVisible = True
        Me.gbFaultManagement.ProgrammerVisible = True

        Me.gbOutOfRangeManagement.ProgrammerVisible = True
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"

        'Supply Type
        Me.bpeFastPulse.ProgrammerVisible = False

        Me.gbOutputConditionning.ProgrammerVisible = True


        ' Show the cov increment
        Me.peCovIncrement.ProgrammerVisible = True
    End Sub

    ''' <summary>
    ''' Hides every editor and group box except the COV increment. For Disconnected the caller
    ''' already hides the whole panel, while other unmatched values keep the panel visible.
    ''' </summary>
    Private Sub DisplayInterfaceForDisconnected()
        'SelectionGB(hide)
        Me.peSignalType.ProgrammerVisible = False

        'OutOfRangeFaultGB(hide)
        Me.peMinimum.ProgrammerVisible = False
        Me.peMaximum.ProgrammerVisible = False

        'OutputConfigurationGB(hide)
        Me.peDefault.ProgrammerVisible = False
        Me.peOffset.ProgrammerVisible = False

        'SignalConfigurationGB(hide)
        Me.peSignalOffset.ProgrammerVisible = False
        Me.peSignalLowLimit.ProgrammerVisible = False
        Me.peSignalHighLimit.ProgrammerVisible = False
        Me.peDefaultState.ProgrammerVisible = False
        Me.btnLookupTable.Visible = False

        'OptionGB(hide)
        Me.peUseFilter.ProgrammerVisible = False
        Me.peReverseAction.ProgrammerVisible = False
        Me.peOverride.ProgrammerVisible = False
        Me.peSmoothCurve.ProgrammerVisible = False
        Me.opOptions.ProgrammerVisible = False

        'FaultManagementGB(hide)
        Me.peOutOfRange.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.Text = "Out Of Range Management"
        Me.peSignalFault.ProgrammerVisible = False

        'ThermistorTypeGB(hide)
        Me.peThermistorType.ProgrammerVisible = False

        Me.peTransTableY1.MinimumValue = Single.MinValue
        Me.peTransTableY1.MaximumValue = Single.MaxValue
        Me.peTransTableY2.MinimumValue = Single.MinValue
        Me.peTransTableY2.MaximumValue = Single.MaxValue

        ' Config GroupBox
        Me.gbSelection.ProgrammerVisible = False
        Me.gbOptions.ProgrammerVisible = False
        Me.gbSignalConfiguration.ProgrammerVisible = False
        Me.gbFaultManagement.ProgrammerVisible = False
        Me.gbOutOfRangeManagement.ProgrammerVisible = False
        Me.gbOutputConditionning.ProgrammerVisible = False

        Me.peCovIncrement.ProgrammerVisible = True
    End Sub


#End Region


#Region " Helpers "

    ''' <summary>
    ''' Adds one enum item per known thermistor whose requirements the device platform supports,
    ''' with the thermistor ID as the value. It is called once from Load; a second call would add
    ''' the items again.
    ''' </summary>
    Private Sub LoadThermistorTypes()
        For Each ti As ThermistorInfo In ThermistorManager.Thermistors
            ' Only display thermistor if supported by the device configuration
            If Me.Application.DevicePlatform.SupportsRequirements(ti.Requirements) = True Then
                Me.peThermistorType.CustomEnumItems.Add(New CustomEnumItem(ti.ID, ti.Name, ti.Name))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies the range first, then the units of the bound property, then validates again so the
    ''' current value is rechecked. Units are skipped when nothing is bound yet. A bound property
    ''' that doesn't implement IPropertyWithUnits makes the CType throw InvalidCastException.
    ''' </summary>
    Private Sub SetUnitAndRange(ByVal propertyEditor As NumericPropertyEditor, ByVal minValue As Double, ByVal maxValue As Double, ByVal units As Unit)
        SetRange(propertyEditor, minValue, maxValue)
        ' Set the units
        If propertyEditor.BoundProperty IsNot Nothing Then
            CType(propertyEditor.BoundProperty, IPropertyWithUnits).Units = units
            propertyEditor.PerformValidation()
        End If
    End Sub

    ''' <summary>
    ''' Validation runs right after the new limits. For example, a value of 8 in an editor whose
    ''' maximum drops from 10 to 5 is flagged at once.
    ''' </summary>
    Private Sub SetRange(ByVal propertyEditor As NumericPropertyEditor, ByVal minValue As Double, ByVal maxValue As Double)
        ' Set the range
        propertyEditor.MinimumValue = minValue
        propertyEditor.MaximumValue = maxValue
        propertyEditor.PerformValidation()
    End Sub

    ''' <summary>
    ''' The order check runs before the base validation, so peTransTableX2's custom error is already
    ''' current when the base validates.
    ''' </summary>
    Public Overrides Function PerformValidation() As Boolean

        Me.ValidateOrder()

        Return MyBase.PerformValidation()
    End Function

    ''' <summary>
    ''' Applies one number format to every editor that shows raw signal values: both table X values,
    ''' both limits and the signal offset.
    ''' </summary>
    Private Sub SetRoundingPrecisionOfSignal(ByVal format As String)
        Me.peTransTableX1.NumericFormat = format
        Me.peTransTableX2.NumericFormat = format
        Me.peSignalLowLimit.NumericFormat = format
        Me.peSignalHighLimit.NumericFormat = format
        Me.peSignalOffset.NumericFormat = format
    End Sub

    ''' <summary>
    ''' Compares the X value of lookup entry 0 with entry 3 for SetpointOffset, or with entry 1
    ''' otherwise, and sets an error on the second X editor when they are out of order. For example,
    ''' 8000 against 2000 sets the error, while equal values pass. The table needs enough entries
    ''' for the chosen index, or the indexing fails.
    ''' </summary>
    Private Sub ValidateOrder()

        Dim lowLimit As Single = Me.Resource.LookupTable.Value.Entries(0).XValue.Value
        Dim highLimit As Single
        If Resource.SignalInterpretation.Value = InputSignalInterpretation.SetpointOffset Then
            highLimit = Me.Resource.LookupTable.Value.Entries(3).XValue.Value
        Else
            highLimit = Me.Resource.LookupTable.Value.Entries(1).XValue.Value
        End If

        If lowLimit > highLimit Then
            'Notification
            peTransTableX2.CustomError = "Item value is not set in ascending order"
        Else
            'Reset custom error
            peTransTableX2.CustomError = String.Empty
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Appends the resource's display source name in parentheses to the base title. For example,
    ''' title T with source S becomes "T (S)". With no resource or an empty name, the base title is
    ''' kept.
    ''' </summary>
    Protected Overrides Sub SetWindowTitle()
        MyBase.SetWindowTitle()
        If Me.Resource IsNot Nothing Then
            Dim sourceName As String = Me.Resource.GetSourceNameToDisplay()
            If Not String.IsNullOrEmpty(sourceName) Then
                Me.Text += String.Format(" ({0})", sourceName)
            End If
        End If
    End Sub

End Class

End Namespace
