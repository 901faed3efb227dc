' Edits a sixteen-point translation table on a hardware input resource: sixteen input values
' paired with sixteen final values, bound through objPanel. Load collects the 32 editors into two
' ordered lists, then sets the input editors' scaling, format and limits from the resource's
' signal type. OK saves and closes only when the panel reports no error, and every close path ends
' in objPanel.Cancel. The copy and paste menu items move the table through the TransTable
' application setting.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Drf
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound
Imports Braretix.Network.Win.Lon
Imports Braretix.Shared.Resources
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports System.Collections.Generic
Imports System.Drawing

Namespace UIPlatforms.NeuronChip
    Public Class TranstableConfiguration
        Inherits Form

#Region "Members"

        ''' <summary>
        ''' The caller must set this through Resource before showing the form, because Load and
        ''' InitializeScreen read it without a null check.
        ''' </summary>
        Private m_Resource As NeuronChipHardwareInput
        ''' <summary>
        ''' Position i holds the editor for table row i, and m_Final follows the same rule; both
        ''' lists are filled in Load.
        ''' </summary>
        Private m_Inputs As List(Of Braretix.Network.Win.Lon.ValueEditor) = New List(Of Braretix.Network.Win.Lon.ValueEditor)
        Private m_Final As List(Of Braretix.Network.Win.Lon.ValueEditor) = New List(Of Braretix.Network.Win.Lon.ValueEditor)

#End Region

#Region "Properties"

        Public Property Resource As NeuronChipHardwareInput
            Get
                Return m_Resource
            End Get
            Set(ByVal Value As NeuronChipHardwareInput)
                m_Resource = Value
            End Set
        End Property

#End Region

#Region "Event Handlers"

        Private Sub TranstableConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            ' Initialize help file namespace and keywords
            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
            objPanel.ObjectToBind = m_Resource

            ' The order of adding fixes the row index, so veInputN must land at index N.
            m_Inputs.Add(veInput0)
            m_Inputs.Add(veInput1)
            m_Inputs.Add(veInput2)
            m_Inputs.Add(veInput3)
            m_Inputs.Add(veInput4)
            m_Inputs.Add(veInput5)
            m_Inputs.Add(veInput6)
            m_Inputs.Add(veInput7)
            m_Inputs.Add(veInput8)
            m_Inputs.Add(veInput9)
            m_Inputs.Add(veInput10)
            m_Inputs.Add(veInput11)
            m_Inputs.Add(veInput12)
            m_Inputs.Add(veInput13)
            m_Inputs.Add(veInput14)
            m_Inputs.Add(veInput15)

            m_Final.Add(veFinal0)
            m_Final.Add(veFinal1)
            m_Final.Add(veFinal2)
            m_Final.Add(veFinal3)
            m_Final.Add(veFinal4)
            m_Final.Add(veFinal5)
            m_Final.Add(veFinal6)
            m_Final.Add(veFinal7)
            m_Final.Add(veFinal8)
            m_Final.Add(veFinal9)
            m_Final.Add(veFinal10)
            m_Final.Add(veFinal11)
            m_Final.Add(veFinal12)
            m_Final.Add(veFinal13)
            m_Final.Add(veFinal14)
            m_Final.Add(veFinal15)

            ' This must follow the list filling, since InitializeScreen indexes m_Inputs from 0 to
            ' 15.
            InitializeScreen()
        End Sub

        Private Sub InitializeScreen()
            ' The first raw byte of SignalType selects resistance (0), voltage (1) or current (2);
            ' any other value leaves the label and the editors as the designer set them.
            Select Case m_Resource.SignalType.RawValue(0)
                Case 0
                    lbInputsRange.Text = "[0 - 650 kOhms]"
                Case 1
                    lbInputsRange.Text = "[0 - 10 Volts]"
                Case 2
                    lbInputsRange.Text = "[4 - 20 milliAmps]"
            End Select

            ' Only the input editors get signal-dependent ranges; the final editors keep their
            ' designer settings.
            For i As Integer = 0 To 15
                Select Case m_Resource.SignalType.RawValue(0)
                    Case 0
                        ' Resistance uses a scaling of 0.001 with limits 0 to 650, while voltage
                        ' and current use 0.01 with limits 0 to 10 and 0 to 20; all show at most
                        ' two decimals.
                        Me.SetRangesForEditor(m_Inputs(i), 1 / 1000, "0.##", 0, 650)
                    Case 1
                        Me.SetRangesForEditor(m_Inputs(i), 1 / 100, "0.##", 0, 10)
                    Case 2
                        Me.SetRangesForEditor(m_Inputs(i), 1 / 100, "0.##", 0, 20)
                End Select
            Next
        End Sub

        Private Sub SetRangesForEditor(ByVal editor As Braretix.Network.Win.Lon.ValueEditor, scaling As Double, format As String, minValue As Integer, maxValue As Integer)
            editor.NumericScaling = scaling
            editor.NumericFormat = format
            editor.MinimumValue = minValue
            editor.MaximumValue = maxValue
        End Sub

        ''' <summary>
        ''' This runs after OK as well as after Cancel or the window's close button, so Cancel
        ''' always follows a Save.
        ''' </summary>
        Private Sub TranstableConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            objPanel.Cancel()
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            ' When the panel is in error, the click does nothing and the dialog stays open with no
            ' message.
            If Not objPanel.IsInError Then
                Try
                    'Save and Close
                    m_Resource.Save()
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Close()
                Catch ex As InvalidConfigurationException
                    MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            objPanel.Cancel()
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        End Sub

        'In order to save the table, all the values are stored in the settings.
        'It will be a string of 0|1|2|3|4|...|0|1|2|3|4|...
        Private Sub CopyTableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyTableToolStripMenuItem.Click
            ' Each value is followed by "|", and one NewLine divides the rows, so input values 1,
            ' 2 give "1|2|" before the break.
            Dim table As String = String.Empty

            For Each input As UnboundConfigurationPropertyElement In m_Resource.InputValues.Elements
                table += input.Value & "|"
            Next
            table += System.Environment.NewLine

            For Each final As UnboundConfigurationPropertyElement In m_Resource.FinalValues.Elements
                table += final.Value & "|"
            Next

            ' Each copy replaces the previously stored table.
            My.Settings.TransTable = table
        End Sub

        Private Sub PasteTableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteTableToolStripMenuItem.Click
            ' RemoveEmptyEntries drops blank segments, and the table is used only when exactly two
            ' rows remain.
            Dim textSplit() As String = My.Settings.TransTable.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            If textSplit.Length = 2 Then
                ' The trailing "|" leaves an empty last piece that RemoveEmptyEntries removes, so
                ' sixteen stored values yield sixteen entries; an empty value inside a row would
                ' also vanish and shift the count.
                Dim inputs() As String = textSplit(0).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim finals() As String = textSplit(1).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
                ' A row count other than sixteen makes the paste do nothing, with no message.
                If inputs.Length = 16 AndAlso finals.Length = 16 Then
                    For i As Integer = 0 To 15
                        ' Each cell is set on its own, so an out-of-range value is logged as a
                        ' warning with its 1-based position, that element keeps its old value, and
                        ' the remaining cells are still pasted.
                        Try
                            m_Resource.InputValues.Elements(i).Value = inputs(i)
                        Catch ex As FieldValueOutOfRangeException
                            ErrorManager.LogMessage(
                                String.Format(My.Resources.UI_Strings.TranstableConfiguration_PasteTableToolStripMenuItem_Click_CannotPasteInput, i + 1, inputs(i)),
                                "Value out of range",
                                MessageSeverity.Warning)
                        End Try
                    Next
                    ' Final values are applied only after all sixteen inputs have been attempted.
                    For i As Integer = 0 To 15
                        Try
                            m_Resource.FinalValues.Elements(i).Value = finals(i)
                        Catch ex As FieldValueOutOfRangeException
                            ErrorManager.LogMessage(
                                String.Format(My.Resources.UI_Strings.TranstableConfiguration_PasteTableToolStripMenuItem_Click_CannotPasteValue, i + 1, finals(i)),
                                "Value out of range",
                                MessageSeverity.Warning)
                        End Try
                    Next
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
