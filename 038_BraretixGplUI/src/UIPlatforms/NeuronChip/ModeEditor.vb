' Provides a dialog that edits the mode and value of one Neuron Chip hardware resource. The caller
' fills in the properties before showing it, because the Load handler reads them all. Load checks
' whether the resource is the state output of a floating output. If it is not and a format is
' given, Load builds a separate editable node from the field's value and binds it to veValue;
' otherwise the floating-state editor is shown. On OK, the panel is saved, the edited node is
' copied back into the field and saved, and the resulting value and mode are pushed to the device
' platform.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
    Public Class ModeEditor

#Region "Attributes"

        Private m_Application As GplApplication
        Private m_Field As IModifyValue
        Private m_ResourceFormat As PortFormat
        Private m_ResourceIndex As Integer
        Private m_ResourceType As Type
        Private m_ResourceName As String
        ''' <summary>
        ''' Set only in Load. It picks which editor is shown and which one sizes the form, and it
        ''' stays False unless the field is a hardware output whose floating resource's state output
        ''' has the same index as ResourceIndex.
        ''' </summary>
        Private m_ResourceIsFloatingState As Boolean = False

        ''' <summary>
        ''' Holds a node generated from ResourceFormat, not the field itself. It stays Nothing when
        ''' there is no format or the resource is a floating state, and then OK skips the copy-back.
        ''' </summary>
        Private m_FieldToEdit As TreeNodeBase

#End Region

#Region "Properties"

        Public Property Field() As IModifyValue
            Get
                Return m_Field
            End Get
            Set(ByVal value As IModifyValue)
                m_Field = value
            End Set
        End Property

        Public Property ResourceType() As Type
            Get
                Return m_ResourceType
            End Get
            Set(ByVal value As Type)
                m_ResourceType = value
            End Set
        End Property

        ''' <summary>
        ''' Used twice: Load compares it with the floating state output's index, and OK passes it to
        ''' ModifyResourceMode.
        ''' </summary>
        Public Property ResourceIndex() As Integer
            Get
                Return m_ResourceIndex
            End Get
            Set(ByVal value As Integer)
                m_ResourceIndex = value
            End Set
        End Property

        Public Property ResourceName() As String
            Get
                Return m_ResourceName
            End Get
            Set(ByVal value As String)
                m_ResourceName = value
            End Set
        End Property

        Public Property Application() As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As GplApplication)
                m_Application = value
            End Set
        End Property

        ''' <summary>
        ''' When this is Nothing, veValue is never bound and no copy-back happens on OK.
        ''' </summary>
        Public Property ResourceFormat() As PortFormat
            Get
                Return m_ResourceFormat
            End Get
            Set(ByVal value As PortFormat)
                m_ResourceFormat = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            InitializeComponent()
        End Sub

#End Region

#Region "Events"

        Private Sub ModeEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Initialize the Help Provider
            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

            ' Only hardware outputs can carry a floating resource, so any other field type leaves
            ' the flag False.
            If (Not m_Field Is Nothing) AndAlso (TypeOf m_Field Is NeuronChipHardwareOutput) Then
                Dim floatingOutput As NeuronChipFloatingOutput = DirectCast(m_Field, NeuronChipHardwareOutput).GetFloatingResource
                If Not floatingOutput Is Nothing AndAlso m_ResourceIndex = floatingOutput.GetStateOutput.Index Then
                    m_ResourceIsFloatingState = True
                End If
            End If

            If (Not m_ResourceFormat Is Nothing) AndAlso (Not m_ResourceIsFloatingState) Then
                ' Builds the node from the field's current value so the editor starts from it.
                m_FieldToEdit = NetworkFieldGenerator.GenerateNetworkFieldFromFormat(m_Application, m_Field.Value, m_ResourceFormat)
                veValue.InheritObject = False
                veValue.ObjectQuery = String.Empty

                '10019726 - Enum and length range are always displayed when no units defined in shape
                veValue.UnitsVisible = Not String.IsNullOrEmpty(m_FieldToEdit.Units) AndAlso Not (TypeOf m_FieldToEdit Is EnumTreeNode)
                veValue.RangeVisible = TypeOf m_FieldToEdit Is ILimitedRange

                ' The absolute bounds are given to the editor only when the node exposes a limited
                ' range.
                If TypeOf m_FieldToEdit Is ILimitedRange Then
                    veValue.MaximumValue = DirectCast(m_FieldToEdit, ILimitedRange).AbsoluteMaximum
                    veValue.MinimumValue = DirectCast(m_FieldToEdit, ILimitedRange).AbsoluteMinimum
                End If

                If TypeOf m_FieldToEdit Is EnumTreeNode Then
                    ' Free combo editing is allowed only when the enum node does not validate its
                    ' numeric values.
                    veValue.AllowComboEditing = Not DirectCast(m_FieldToEdit, EnumTreeNode).ValidateNumericValues
                End If

                veValue.ObjectToBind = m_FieldToEdit
            End If

            ' The mode panel binds the original field, unlike veValue, which binds the generated
            ' copy.
            objPanel.ObjectToBind = m_Field

            Text = "Edit Mode and Value" & "  [" & m_ResourceName & "]"

            'Display controls according to the nature of the resource 
            veValue.ProgrammerVisible = Not m_ResourceIsFloatingState
            veFloatingState.ProgrammerVisible = m_ResourceIsFloatingState

            ' The form width follows the visible editor. For example, if its rightmost visible
            ' label ends at 300, the client width becomes 360 and the height is unchanged.
            Dim maxRightBound As Integer = 0
            If m_ResourceIsFloatingState Then
                GetMaximumRightBound(veFloatingState, maxRightBound)
            Else
                GetMaximumRightBound(veValue, maxRightBound)
            End If

            ClientSize = New System.Drawing.Size(maxRightBound + 60, ClientSize.Height)

            'Center the form relatively to the parent
            If Not Me.Owner Is Nothing Then
                ' This centres the dialog on its owner. For example, with owner Left 100 and Width
                ' 800 and dialog Width 400, Left becomes 100 + (800 - 400) / 2 = 300.
                Me.Left = CInt(Me.Owner.Left + (Me.Owner.Width - Me.Width) / 2)
                Me.Top = CInt(Me.Owner.Top + (Me.Owner.Height - Me.Height) / 2)
            End If
        End Sub

        ''' <summary>
        ''' Walks the whole control tree depth-first. Only visible labels, combo boxes and radio
        ''' buttons can raise currentMax, but the walk recurses into every child, and currentMax
        ''' never decreases.
        ''' </summary>
        Private Sub GetMaximumRightBound(ByVal fromControl As Control, ByRef currentMax As Integer)
            For Each ctrl As Control In fromControl.Controls
                Select Case True
                    Case TypeOf ctrl Is Label, TypeOf ctrl Is ComboBox, TypeOf ctrl Is RadioButton
                        If ctrl.Visible AndAlso ctrl.Right > currentMax Then
                            currentMax = ctrl.Right
                        End If
                End Select
                GetMaximumRightBound(ctrl, currentMax)
            Next
        End Sub

        ''' <summary>
        ''' Runs on every close, whether the dialog was closed by OK, by an error path or by the
        ''' user.
        ''' </summary>
        Private Sub ModeEditor_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            objPanel.Cancel()
        End Sub

        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            ' While the panel reports an error, OK does nothing and the dialog stays open.
            If objPanel.IsInError = False Then
                Try
                    objPanel.Save()

                    ' The copy-back is needed only when the editor worked on a separate node; an
                    ' edit made directly on the field needs no transfer.
                    If (Not m_FieldToEdit Is Nothing) AndAlso (Not Object.ReferenceEquals(m_FieldToEdit, m_Field)) Then
                        If TypeOf m_FieldToEdit Is EnumTreeNode Then
                            'The value may be a text in the olf frozen shape or describing the current status of the output (e.g.: "Last value", in the pulse shape)
                            m_Field.Value.Value = DirectCast(m_FieldToEdit, EnumTreeNode).NumericValue
                        Else
                            ' If assigning the typed value throws, the raw value is copied
                            ' instead.
                            Try
                                m_Field.Value.Value = m_FieldToEdit.Value
                            Catch ex As Exception
                                m_Field.Value.RawValue = m_FieldToEdit.RawValue
                            End Try
                        End If
                        If m_Field.Value.OwnerEntity IsNot Nothing Then       'Only save if we do not use the standard value nv editor
                            m_Field.Value.OwnerEntity.Save()
                        Else
                            m_Field.Value.Save()
                            ' Value and mode are saved separately here, because without an owner
                            ' entity there is no single Save that covers both.
                            m_Field.Mode.Save()
                        End If
                    End If

                    ' This converts the saved value to Double and the mode to Boolean. A failed
                    ' conversion falls to the generic handler below, so the dialog stays open.
                    DirectCast(m_Application.DevicePlatform, NeuronChipPlatform).ModifyResourceMode(m_ResourceType, m_ResourceIndex, CDbl(m_Field.Value.Value), CBool(m_Field.Mode.Value))
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Close()
                Catch ex As NetworkException
                    ErrorManager.LogMessage("An error occured while changing the mode and value for the type " & ResourceType.ToString & ". The error was: " & ex.Message, "Network Access", MessageSeverity.Error)
                    Close()
                Catch ex As FieldValueOutOfRangeException
                    MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            End If
        End Sub

#End Region
    End Class
End Namespace
