' Edits a copy of a hardware input's lookup table in a dialog that shows one row per entry: an X
' input editor, plus a Y output editor or, in StateTextMode, a read-only state number. The caller
' sets Resource, the input range, the units and the mode before the form loads. Load clones the
' resource's table, and InitializeScreen sizes the panel from the count of leading nonzero X
' values. AddEntry and RemoveEntry grow and shrink the panel from its end and keep
' m_PanelNumberOfRows, m_InputEditors and m_OutputEditors in step, and each change to an input
' value re-runs ValidateOrder. OK validates, zeroes the entries past the shown rows and copies the
' clone back into the resource; the toolbar resets, resizes, saves or imports the table as XML.
Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Exception
Imports System.Xml
Imports System.Configuration
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports Braretix.Network
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.ObjectModel
Imports Braretix.Gpl.Model.ObjectModel.Calculations
Imports Braretix.Win.Forms

#Region "Imports"
Imports Braretix.Gpl.UI.UIPlatforms
#End Region 'Imports

Namespace UIPlatforms.ShortStack
Partial Public Class LookupTableConfiguration
    Inherits ObjectForm

#Region "Constants"
    ''' <summary>
    ''' Row count used when the stored table has fewer than 2 valid rows. AddEntry adds nothing once
    ''' the panel shows as many rows as the table has entries.
    ''' </summary>
    Private Const PanelDefaultNumberOfRows As Integer = 8
#End Region

#Region "Fields"
    Private m_Resource As ShortStackHardwareInputResource

    Private m_Application As GplApplication

    ''' <summary>
    ''' Rows currently in pepValues. Each row owns three consecutive controls, so the panel holds 3
    ''' * m_PanelNumberOfRows children.
    ''' </summary>
    Private m_PanelNumberOfRows As Integer
    ''' <summary>
    ''' Working clone of the resource's table. The editors bind to it, and the resource changes only
    ''' when OK copies it back.
    ''' </summary>
    Private m_LookupTable As LookupTable
    Private m_InputMinValue As Double
    Private m_InputMaxValue As Double
    Private m_InputUnits As Braretix.Network.Data.Units.Unit
    Private m_LookupTableMode As LookupTableMode = LookupTableMode.NumericMode
    ''' <summary>
    ''' One input editor per shown row, in row order, so index i matches Entries(i). Output editors
    ''' are added only in NumericMode, so m_OutputEditors stays empty in StateTextMode.
    ''' </summary>
    Private m_InputEditors As New List(Of PropertyEditor)
    Private m_OutputEditors As New List(Of PropertyEditor)
#End Region

#Region "Properties"
    Public Property Resource() As ShortStackHardwareInputResource
        Get
            Return m_Resource
        End Get
        Set(ByVal value As ShortStackHardwareInputResource)
            m_Resource = value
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
    ''' Used as the Minimum/Maximum of every input editor and in the range label. It is read during
    ''' Load, so it must be set before the form is shown, as must InputMaxValue, InputUnits and
    ''' LookupTableMode.
    ''' </summary>
    Public Property InputMinValue() As Double
        Get
            Return m_InputMinValue
        End Get
        Set(ByVal value As Double)
            m_InputMinValue = value
        End Set
    End Property

    Public Property InputMaxValue() As Double
        Get
            Return m_InputMaxValue
        End Get
        Set(ByVal value As Double)
            m_InputMaxValue = value
        End Set
    End Property

    Public Property InputUnits() As Braretix.Network.Data.Units.Unit
        Get
            Return m_InputUnits
        End Get
        Set(ByVal value As Braretix.Network.Data.Units.Unit)
            m_InputUnits = value
        End Set
    End Property

    ''' <summary>
    ''' Read by AddEntry, UpdateResource and the row-building code to choose between a numeric Y
    ''' editor and a read-only state box.
    ''' </summary>
    Public Property LookupTableMode() As LookupTableMode
        Get
            Return m_LookupTableMode
        End Get
        Set(value As LookupTableMode)
            m_LookupTableMode = value
        End Set
    End Property
#End Region

#Region "Event Handling"

    ''' <summary>
    ''' Resource must be set before Load. The clone means edits only reach Resource.LookupTable on
    ''' OK, and Cancel leaves it untouched.
    ''' </summary>
    Private Sub LookupTableConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        m_LookupTable = Resource.LookupTable.Value
        m_LookupTable = CType(m_LookupTable.Clone, LookupTable)
        InitializeScreen()

        CustomizablePropertyManager.InvokeMethod("Window", Me, New Object() {})

    End Sub

    ''' <summary>
    ''' Detaches the handlers that AddEntry attached to each row's input editor.
    ''' </summary>
    Private Sub LookupTableConfiguration_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        For i = 0 To m_PanelNumberOfRows - 1
            ' Each row adds three controls in order: label, input editor, output editor (the state
            ' box in StateTextMode). Index i * 3 + 1 is row i's input editor, the one that carries
            ' OnValidation.
            RemoveHandler DirectCast(pepValues.Controls(i * 3 + 1), NumericPropertyEditor).BoundProperty.ValueChanged, AddressOf OnValidation
        Next

    End Sub

    ''' <summary>
    ''' A negative Delta (wheel toward the user) scrolls down by one LargeChange, and a positive one
    ''' scrolls up. AutoScrollPosition takes the positive offset.
    ''' </summary>
    Private Sub mouseWheel_Move(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        If e.Delta < 0 Then
            pepValues.AutoScrollPosition =
                New System.Drawing.Point(0, pepValues.VerticalScroll.Value + pepValues.VerticalScroll.LargeChange)
        Else
            pepValues.AutoScrollPosition =
                New System.Drawing.Point(0, pepValues.VerticalScroll.Value - pepValues.VerticalScroll.LargeChange)
        End If
    End Sub

    ''' <summary>
    ''' Validation runs again here because IsInError may not reflect the latest values.
    ''' UpdateResource must run before CopyTo so that rows removed from the panel are stored as
    ''' zeros.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'validate that trans table is in ascending order

        ValidateOrder()

        If Not IsInError Then
            UpdateResource()
            m_LookupTable.CopyTo(Resource.LookupTable.Value)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub utmActions_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmActions.ToolClick

        Select Case e.Tool.Key
            Case "CreateNewTable"
                CreateNewTable()
            Case "AddSingle"
                AddEntry(1)
            Case "RemoveSingle"
                RemoveEntry(1)
            Case "AddMultiple"
                Dim entryCount As Integer
                ' An entryCount of 0 is treated as no choice made. For example, with 8 rows shown,
                ' entering 12 calls AddEntry(4) and entering 5 calls RemoveEntry(3).
                InputDialog.GetData("Selection of Entry Count", "Enter the total number of entries:", 2, m_LookupTable.Entries.Count, entryCount, m_LookupTable.Entries.Count)
                If entryCount = 0 Then Exit Sub
                If entryCount > m_PanelNumberOfRows Then
                    AddEntry(entryCount - m_PanelNumberOfRows)
                ElseIf entryCount < m_PanelNumberOfRows Then
                    RemoveEntry(m_PanelNumberOfRows - entryCount)
                End If
            Case "SaveToFile"
                SaveFile()
            Case "ImportFromFile"
                ImportFile()
        End Select

    End Sub

#End Region

#Region "Helper Methods"

    Private Sub InitializeScreen()
        If Resource.SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
            Me.Text = "MultiLevel Configuration"
        Else
            Me.Text = "Custom Configuration"
        End If

        ' For example, min 0, max 10000 and units Ohm give "[0 - 10,000] Ohm".
        lbInputsRange.Text = String.Format("[{0:#,0} - {1:#,0}] {2}", m_InputMinValue, m_InputMaxValue, m_InputUnits.Name)

        ' With more than 1 valid row, the panel opens with exactly that many rows. Otherwise it
        ' opens with the default 8, starting from zero rows.
        Dim numberOfValidRows = CalculateNumberOfValidRow()

        If numberOfValidRows > 1 Then
            AddEntry(numberOfValidRows)
        Else
            AddEntry(PanelDefaultNumberOfRows)
        End If

    End Sub

    Private Sub OnValidation(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ValidateOrder()
    End Sub

    ''' <summary>
    ''' Errors sit on the later editor of each out-of-order pair. For example, X values 10, 5, 20
    ''' mark row 2 (editor index 1) and clear row 3. Equal neighbours also count as errors. Editor
    ''' index 1 is cleared first, which needs at least 2 rows; RemoveEntry keeps that minimum.
    ''' </summary>
    Private Sub ValidateOrder()
        ' With fewer than 2 valid rows and every later row shown at zero, no errors are set or
        ' cleared.
        If CalculateNumberOfValidRow() >= 2 OrElse m_LookupTable.Entries.Take(m_PanelNumberOfRows).Skip(1).Any(Function(entry) entry.XValue.Value <> 0) Then

            Dim noe = DirectCast(m_InputEditors(1), NumericPropertyEditor)

            noe.CustomError = String.Empty
            For i = 0 To m_PanelNumberOfRows - 2
                Dim xcurrent = m_LookupTable.Entries(i).XValue.Value
                Dim xnext = m_LookupTable.Entries(i + 1).XValue.Value
                noe = DirectCast(m_InputEditors(i + 1), NumericPropertyEditor)
                If xcurrent >= xnext Then
                    noe.CustomError = "Item value is not set in ascending order"
                Else
                    noe.CustomError = String.Empty
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first entry after entry 0 whose X is zero, so entry 0 may itself be
    ''' zero. For example, X values 0, 10, 20, 0, 0 give 3. With no such zero, it returns the entry
    ''' count.
    ''' </summary>
    Private Function CalculateNumberOfValidRow() As Integer

        For iRow As Integer = 1 To (m_LookupTable.Entries.Count - 1)
            If m_LookupTable.Entries(iRow).XValue.Value = 0 Then
                Return iRow
            End If
        Next

        Return m_LookupTable.Entries.Count

    End Function

    ''' <summary>
    ''' Appends rows after the current last one. Each row adds a label, an input editor and then an
    ''' output editor or state box, in that order, which FormClosed and RemoveEntry rely on.
    ''' </summary>
    Private Sub AddEntry(ByVal quantity As Integer)

        If m_PanelNumberOfRows >= m_LookupTable.Entries.Count Then Exit Sub

        Dim value As Integer

        For i As Integer = 0 To quantity - 1

            m_PanelNumberOfRows += 1
            Dim oneLabel As New Label

            ' A Maximum of 100 is the value RemoveEntry restores when the scrollbar is hidden.
            ' Then the locations are absolute; otherwise the current scroll offset is subtracted
            ' because child locations in a scrolled panel are relative to the visible area.
            value = pepValues.VerticalScroll.Maximum
            If value = 100 Then
                ' Rows are 22 pixels apart. For example, row 3 puts its label at y 49 and its
                ' editors at y 44, or at 19 and 14 when scrolled down by 30.
                oneLabel.Location = New Point(10, 22 * (m_PanelNumberOfRows - 1) + 5)
            Else
                oneLabel.Location = New Point(10, 22 * (m_PanelNumberOfRows - 1) + 5 - pepValues.VerticalScroll.Value)
            End If

            oneLabel.Text = "#  " + m_PanelNumberOfRows.ToString

            oneLabel.Size = New Size(50, 22)

            pepValues.Controls.Add(oneLabel)

            For j As Integer = 0 To 1

                If m_LookupTableMode = LookupTableMode.NumericMode OrElse j = 0 Then
                    Dim oneEditor As New NumericPropertyEditor() With {.UnitsDisplayMode = UnitsDisplayMode.Hidden, _
                                                                       .PropertyNameVisible = False, _
                                                                       .RangeVisible = False}
                    oneEditor.Margin = New Padding(3, 0, 3, 0)
                    oneEditor.Size = New Size(122, 22)
                    oneEditor.AutoValidate = AutoValidate.Inherit
                    If value = 100 Then
                        ' Column j = 0 sits at x 75 and column j = 1 at x 210.
                        oneEditor.Location = New Point(j * 135 + 75, 22 * (m_PanelNumberOfRows - 1))
                    Else
                        oneEditor.Location = New Point(j * 135 + 75, 22 * (m_PanelNumberOfRows - 1) - pepValues.VerticalScroll.Value)
                    End If
                    If j = 0 Then
                        ' Row n binds to Entries(n - 1). For example, row 3 edits
                        ' Entries(2)/XValue.
                        oneEditor.ObjectQuery = String.Format("Entries({0})/XValue", m_PanelNumberOfRows - 1)
                        oneEditor.MinimumValue = m_InputMinValue
                        oneEditor.MaximumValue = m_InputMaxValue
                        pepValues.Controls.Add(oneEditor)
                        m_InputEditors.Add(oneEditor)
                        oneEditor.ObjectToBind = m_LookupTable
                        AddHandler oneEditor.BoundProperty.ValueChanged, AddressOf OnValidation
                    Else
                        oneEditor.ObjectQuery = String.Format("Entries({0})/YValue", m_PanelNumberOfRows - 1)
                        pepValues.Controls.Add(oneEditor)
                        m_OutputEditors.Add(oneEditor)
                        oneEditor.ObjectToBind = m_LookupTable
                    End If
                Else
                    ' In StateTextMode the output column shows the state that OK writes for the row.
                    Dim stateTextBox As New TextBox With {.Margin = New Padding(3, 0, 3, 0), .Size = New Size(122, 22), .ReadOnly = True}
                    If value = 100 Then
                        stateTextBox.Location = New Point(j * 135 + 75, 2 + 22 * (m_PanelNumberOfRows - 1))
                    Else
                        stateTextBox.Location = New Point(j * 135 + 75, 2 + 22 * (m_PanelNumberOfRows - 1) - pepValues.VerticalScroll.Value)
                    End If
                    stateTextBox.Text = m_PanelNumberOfRows.ToString
                    pepValues.Controls.Add(stateTextBox)
                End If
            Next
        Next

        ' Scrolls to the bottom so the newest row is visible.
        pepValues.AutoScrollPosition = New Point(0, pepValues.VerticalScroll.Maximum)

    End Sub

    ''' <summary>
    ''' Removes rows from the end, one per iteration, but never goes below 2 rows; further
    ''' iterations do nothing.
    ''' </summary>
    Private Sub RemoveEntry(ByVal quantity As Integer)

        For i As Integer = 0 To quantity - 1

            If m_PanelNumberOfRows > 2 Then
                Dim removedControl As Control = pepValues.Controls(pepValues.Controls.Count - 1)
                pepValues.Controls.Remove(removedControl)
                removedControl.Dispose()
                ' The check is needed because StateTextMode rows have no output editor in
                ' m_OutputEditors.
                If m_OutputEditors.Count > 0 Then
                    m_OutputEditors.RemoveAt(m_OutputEditors.Count - 1)
                End If
                ' The output editor or state box was just removed, so the last control is now this
                ' row's input editor. Its handler must be detached before that editor is removed,
                ' and the label goes last.
                RemoveHandler DirectCast(pepValues.Controls(pepValues.Controls.Count - 1), NumericPropertyEditor).BoundProperty.ValueChanged, AddressOf OnValidation
                removedControl = pepValues.Controls(pepValues.Controls.Count - 1)
                pepValues.Controls.Remove(removedControl)
                removedControl.Dispose()
                removedControl = pepValues.Controls(pepValues.Controls.Count - 1)
                pepValues.Controls.Remove(removedControl)
                removedControl.Dispose()
                m_InputEditors.RemoveAt(m_InputEditors.Count - 1)
                m_PanelNumberOfRows -= 1
            End If
        Next
        ' When the remaining rows fit without a scrollbar, the scroll values are reset to 0/100/0
        ' so that AddEntry's Maximum = 100 test places new rows without a scroll offset.
        pepValues.AutoScrollPosition = New Point(0, pepValues.VerticalScroll.Maximum)
        If Not pepValues.VerticalScroll.Visible Then
            pepValues.VerticalScroll.Value = 0
            pepValues.VerticalScroll.Maximum = 100
            pepValues.VerticalScroll.Minimum = 0
        End If

    End Sub

    ''' <summary>
    ''' Entries past the shown rows are zeroed, so on the next open CalculateNumberOfValidRow stops
    ''' at the same row count. For example, 5 rows of 16 entries zero entries 5 to 15, and reopening
    ''' gives 5 rows if rows 2 to 5 have nonzero X. In StateTextMode, row i gets Y = i + 1, matching
    ''' its state box.
    ''' </summary>
    Private Sub UpdateResource()

        For index = m_PanelNumberOfRows To m_LookupTable.Entries.Count - 1
            m_LookupTable.Entries(index).XValue.Value = 0
            m_LookupTable.Entries(index).YValue.Value = 0
        Next

        If m_LookupTableMode = LookupTableMode.StateTextMode Then
            For index = 0 To m_PanelNumberOfRows - 1

                m_LookupTable.Entries(index).YValue.Value = index + 1

            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes only the rows shown in the panel, nested as Thermistors, Thermistor, Entries and
    ''' Entry. Any write failure is reported in a message box instead of being raised.
    ''' </summary>
    Private Sub SaveFile()

        If IsInError Then Return

        Using saveFileDialog1 As New SaveFileDialog()
            saveFileDialog1.Title = "Save File As"
            saveFileDialog1.Filter = "Xml Files (*.xml)|*.xml"

            If saveFileDialog1.ShowDialog() = DialogResult.OK Then
                Try
                    Using xmlWriter As New System.Xml.XmlTextWriter(saveFileDialog1.FileName, Nothing)
                        xmlWriter.WriteStartDocument()
                        xmlWriter.Formatting = System.Xml.Formatting.Indented
                        xmlWriter.Indentation = 2
                        xmlWriter.WriteComment("   This file contains information about custom made thermistor types.")

                        Dim fileSelected As String = saveFileDialog1.FileName.Remove(saveFileDialog1.FileName.LastIndexOf("."), (saveFileDialog1.FileName.Length - saveFileDialog1.FileName.LastIndexOf(".")))
                        fileSelected = fileSelected.Substring(fileSelected.LastIndexOf("\") + 1, fileSelected.Length - fileSelected.LastIndexOf("\") - 1)
                        xmlWriter.WriteStartElement("Thermistors")
                        xmlWriter.WriteStartAttribute("culture")
                        xmlWriter.WriteValue("invariant")
                        xmlWriter.WriteEndAttribute()
                        xmlWriter.WriteStartElement("Thermistor")
                        xmlWriter.WriteStartAttribute("name")
                        xmlWriter.WriteValue(fileSelected)
                        xmlWriter.WriteEndAttribute()
                        xmlWriter.WriteStartElement("Entries")
                        xmlWriter.WriteStartAttribute("degrees")
                        xmlWriter.WriteValue("C")
                        xmlWriter.WriteEndAttribute()

                        For i As Integer = 0 To m_PanelNumberOfRows - 1
                            xmlWriter.WriteStartElement("Entry")
                            xmlWriter.WriteStartAttribute("x")
                            ' The invariant "R" format writes 1234.5 as "1234.5". Double.Parse in
                            ' ImportFile reads this round-trip form, so the value reads back intact.
                            xmlWriter.WriteValue(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:R}", m_LookupTable.Entries(i).XValue.Value))
                            xmlWriter.WriteEndAttribute()
                            xmlWriter.WriteStartAttribute("y")
                            xmlWriter.WriteValue(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:R}", m_LookupTable.Entries(i).YValue.Value))
                            xmlWriter.WriteEndAttribute()
                            xmlWriter.WriteEndElement()
                        Next

                        ' These three calls close Entries, Thermistor and Thermistors in that
                        ' order.
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndElement()
                        xmlWriter.WriteEndDocument()
                        xmlWriter.Flush()
                        xmlWriter.Close()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("An error occured while writing the file:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Reads each Entry's x and y into the table entries from index 0. Values written before a
    ''' failed parse stay in the table, and the failure is only shown in a message box.
    ''' </summary>
    Private Sub ImportFile()

        Using importFileDialog1 As New OpenFileDialog()
            importFileDialog1.Title = "Select trans table to import"
            importFileDialog1.Filter = "Xml Files (*.xml)|*.xml"
            If importFileDialog1.ShowDialog() = DialogResult.OK Then
                Try
                    Dim xmlDoc As New System.Xml.XmlDocument()
                    xmlDoc.Load(importFileDialog1.FileName)
                    Dim entryList As System.Xml.XmlNodeList = xmlDoc.SelectNodes("/Thermistors/Thermistor/Entries/Entry")
                    Dim currentCulture = Braretix.Shared.Xml.XmlTools.GetAttributeValue("culture", xmlDoc.SelectSingleNode("Thermistors"), "")
                    ' A culture attribute of "invariant", as SaveFile writes, parses with the
                    ' invariant culture. Any other or missing value falls back to the current
                    ' culture.
                    Dim fileCulture As System.IFormatProvider = If(currentCulture.Equals("invariant", StringComparison.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.CultureInfo.CurrentCulture)
                    Dim countEntries As Integer = entryList.Count
                    For i As Integer = 0 To countEntries - 1
                        m_LookupTable.Entries(i).XValue.Value = Double.Parse(entryList(i).Attributes.GetNamedItem("x").Value, fileCulture)
                        m_LookupTable.Entries(i).YValue.Value = Double.Parse(entryList(i).Attributes.GetNamedItem("y").Value, fileCulture)
                    Next

                    ' Resizes the panel to match the file. RemoveEntry keeps at least 2 rows, so a
                    ' one-entry file still shows 2.
                    If countEntries > m_PanelNumberOfRows Then
                        AddEntry(countEntries - m_PanelNumberOfRows)
                    ElseIf countEntries < m_PanelNumberOfRows Then
                        RemoveEntry(m_PanelNumberOfRows - countEntries)
                    End If

                Catch ex As Exception
                    MessageBox.Show("An error occured while reading the file:" & Environment.NewLine & ex.Message, Gpl.Info.Odm.OdmInfo.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Resets the values of the working clone only. The number of rows shown is unchanged, and
    ''' nothing reaches the resource until OK.
    ''' </summary>
    Private Sub CreateNewTable()

        m_LookupTable.ResetValues()

    End Sub

#End Region

End Class
End Namespace
