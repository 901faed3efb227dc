' Lets the user describe a VAV duct as round or rectangular, computes its cross-section area, and
' writes that area to the flow sensor resource's DuctArea property. On load it builds scalar nodes
' whose units follow the project's measurement system, binds them to the value editors and
' recomputes the area whenever a dimension changes. The shape radio buttons switch which dimension
' editors are shown and also trigger a recalculation. OK checks the visible editors, saves the
' area and closes. Every close, whether by OK, Cancel or otherwise, ends in the FormClosed
' handler, which calls Cancel on DuctArea and detaches the change handlers.
#Region "Imports directives"
Imports Braretix.Gpl.UI.My.Resources

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Win.Lon
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

#End Region

Namespace UIPlatforms.NeuronChip

Public Class VavDuctAreaCalculator

#Region "Private members"

    Private m_UIPlatform As NeuronChipUIPlatform
    Private m_FLowResource As NeuronChipVavFlowSensorResource

    ''' <summary>
    ''' Must be set before the form loads, because the Load handler and CalculateDuctArea read the
    ''' project's measurement system through it.
    ''' </summary>
    Public Property UIPlatform As NeuronChipUIPlatform
        Get
            Return m_UIPlatform
        End Get
        Set(value As NeuronChipUIPlatform)
            m_UIPlatform = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before OK or any close, since btnOK_Click and the FormClosed handler both cast
    ''' and use its DuctArea.
    ''' </summary>
    Public Property FlowResource As NeuronChipVavFlowSensorResource
        Get
            Return m_FLowResource
        End Get
        Set(value As NeuronChipVavFlowSensorResource)
            m_FLowResource = value
        End Set
    End Property

    ''' <summary>
    ''' Dimension nodes are created in the Load handler and are the only ones this class watches for
    ''' changes.
    ''' </summary>
    Private m_DuctWidth As ScalarTreeNode
    Private m_DuctHeigh As ScalarTreeNode

    Private m_DuctDiameter As ScalarTreeNode
    ''' <summary>
    ''' Output only: this class attaches no ValueChanged handler to it, so writing it from
    ''' CalculateDuctArea does not call back into the calculation.
    ''' </summary>
    Private m_DuctArea As ScalarTreeNode

#End Region

#Region "Init"

    Private Sub VavDuctAreaCalculator_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Get custom Si = area unit
        Dim ductLength As New UserNodeInfo()
        Dim ductArea As New UserNodeInfo()

        ductLength.SetSize(2)
        ductArea.SetSize(2)

        ' Metric projects use meters for every length and square meters for the area. Other
        ' projects take lengths in inches but show the area in square feet, which is why
        ' CalculateDuctArea divides by 12 for US projects.
        If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
            ductLength.SetCustomUnits("meters")
            m_DuctDiameter = New ScalarTreeNode(Nothing, ductLength, 0, 408, 1, -2, 0)
            m_DuctHeigh = New ScalarTreeNode(Nothing, ductLength, 0, 408, 1, -2, 0)
            m_DuctWidth = New ScalarTreeNode(Nothing, ductLength, 0, 408, 1, -2, 0)
            ductArea.SetCustomUnits("square meters")
            m_DuctArea = New ScalarTreeNode(Nothing, ductArea, 0, 1311, 1, -2, 0)
        Else
            ductLength.SetCustomUnits("inches")
            m_DuctDiameter = New ScalarTreeNode(Nothing, ductLength, 0, 16083, 1, -2, 0)
            m_DuctHeigh = New ScalarTreeNode(Nothing, ductLength, 0, 16083, 1, -2, 0)
            m_DuctWidth = New ScalarTreeNode(Nothing, ductLength, 0, 16083, 1, -2, 0)
            ductArea.SetCustomUnits("square feet")
            m_DuctArea = New ScalarTreeNode(Nothing, ductArea, 0, 14108, 1, -2, 0)
        End If
        AddHandler CType(m_DuctDiameter, ObjectProperty).ValueChanged, AddressOf OnDuctAreaParameterChanged
        AddHandler CType(m_DuctHeigh, ObjectProperty).ValueChanged, AddressOf OnDuctAreaParameterChanged
        AddHandler CType(m_DuctWidth, ObjectProperty).ValueChanged, AddressOf OnDuctAreaParameterChanged

        veDuctDiameter.ObjectToBind = m_DuctDiameter
        veDuctHeight.ObjectToBind = m_DuctHeigh
        veDuctWidth.ObjectToBind = m_DuctWidth

        veDuctArea.ObjectToBind = m_DuctArea

        ' Starts in round mode, matching rbRound_Click, with only the diameter editor shown. The
        ' area is not computed here, so it stays at its initial node value until a dimension or
        ' the shape changes.
        gbDuctParameters.Name = rbRound.Name
        veDuctHeight.ProgrammerVisible = False
        veDuctWidth.ProgrammerVisible = False
        veDuctDiameter.ProgrammerVisible = True

    End Sub

    Private Sub VavDamperInitialisation_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Runs on every close, including after a successful save in btnOK_Click. Removing the
        ' handlers afterwards keeps the closed form from reacting to later node changes.
        CType(m_FLowResource.DuctArea, ConfigurationProperty).Cancel()
        RemoveHandler CType(m_DuctDiameter, ObjectProperty).ValueChanged, AddressOf OnDuctAreaParameterChanged
        RemoveHandler CType(m_DuctHeigh, ObjectProperty).ValueChanged, AddressOf OnDuctAreaParameterChanged
        RemoveHandler CType(m_DuctWidth, ObjectProperty).ValueChanged, AddressOf OnDuctAreaParameterChanged
    End Sub

#End Region

#Region "Handlers"

    ''' <summary>
    ''' When the radiobutton round is clicked, the gbDuctParameters name must be equal
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub rbRound_Click(sender As Object, e As EventArgs) Handles rbRound.Click
        ' Hidden editors keep their values; CalculateDuctArea simply ignores the dimensions of the
        ' shape that is not selected.
        gbDuctParameters.Name = rbRound.Name
        veDuctHeight.ProgrammerVisible = False
        veDuctWidth.ProgrammerVisible = False
        veDuctDiameter.ProgrammerVisible = True
        CalculateDuctArea()
    End Sub

    ''' <summary>
    ''' When the radiobutton rectangular is clicked, the gbDuctParameters name must be equal
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub rbRectangular_Click(sender As Object, e As EventArgs) Handles rbRectangular.Click
        gbDuctParameters.Name = rbRectangular.Name
        veDuctHeight.ProgrammerVisible = True
        veDuctWidth.ProgrammerVisible = True
        veDuctDiameter.ProgrammerVisible = False
        CalculateDuctArea()
    End Sub

    ''' <summary>
    ''' The duct area is updated when a parameter of the duct area formula is changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnDuctAreaParameterChanged(sender As Object, e As EventArgs)
        CalculateDuctArea()
    End Sub

    ''' <summary>
    ''' Calculates the duct area.
    ''' </summary>
    Private Sub CalculateDuctArea()
        ' rbRound.Checked alone picks the formula, and the rectangular one is used otherwise. CDbl
        ' of a Nothing value yields 0, giving an area of 0. For a US round duct, 12 in / 12 = 1
        ' ft, so the area is PI*1/4 ≈ 0.785 sq ft.
        If rbRound.Checked Then
            Dim duct As Double = CDbl(CType(m_DuctDiameter, ObjectProperty).Value)
            If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = MeasurementSystem.US Then
                duct = duct / 12
            End If
            'Circle formula for round ducts: PI*D²/4
            CType(m_DuctArea, ObjectProperty).Value = Math.PI * Math.Pow(duct, 2) / 4
        Else
            ' For metric, 0.3 m by 0.2 m gives 0.06 square meters. For US, 24 in by 12 in becomes
            ' 2 ft by 1 ft, giving 2 square feet.
            Dim ductHeight As Double = CDbl(CType(m_DuctHeigh, ObjectProperty).Value)
            Dim ductWidth As Double = CDbl(CType(m_DuctWidth, ObjectProperty).Value)
            If m_UIPlatform.Application.ProjectManager.Project.MeasurementSystem = MeasurementSystem.US Then
                ductHeight = ductHeight / 12
                ductWidth = ductWidth / 12
            End If
            CType(m_DuctArea, ObjectProperty).Value = ductHeight * ductWidth
        End If
    End Sub

#End Region

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A diameter in error blocks saving for the round shape.
        If Not (rbRound.Checked AndAlso veDuctDiameter.IsInError) Then
            Cursor = Windows.Forms.Cursors.WaitCursor
            If rbRound.Checked Then
                If veDuctArea.IsInError Then
                    ' These early exits lie outside the Try, so they must restore the cursor
                    ' themselves.
                    Cursor = Windows.Forms.Cursors.Default
                    Exit Sub
                End If
            Else
                If (veDuctHeight.IsInError Or veDuctWidth.IsInError Or veDuctArea.IsInError) Then
                    Cursor = Windows.Forms.Cursors.Default
                    Exit Sub
                End If
            End If

            Try
                ' The stored value is the area editor's value rather than m_DuctArea itself.
                ' Either caught exception leaves the dialog open for correction, and Finally
                ' restores the cursor on every path through the Try.
                CType(m_FLowResource.DuctArea, ConfigurationProperty).Value = veDuctArea.Value
                CType(m_FLowResource.DuctArea, DataEntity).Save()
                Close()
            Catch ex As InvalidConfigurationException
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show(String.Format(UI_Strings.General_ConfigurationErrorOccured, ControlChars.NewLine & ex.Message),
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Marks the result as Cancel before closing; the FormClosed handler then calls Cancel on
        ' DuctArea as on any other close.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class


End Namespace
