' A dialog for editing a BACnet hardware input's lookup table, working on a clone of the
' resource's table that is copied back only when OK passes validation. Each table row appears in
' the scrolling panel pepValues as three controls added in a fixed order: a row label, an X editor
' and either a Y editor or, in state text mode, a read-only enumeration text box. AddEntry and
' RemoveEntry grow and shrink that panel and keep m_PanelNumberOfRows and the editor lists in step
' with it. Every X editor's ValueChanged calls ValidateOrder, which flags rows whose X value does
' not strictly ascend. The toolbar can also reset the table, change the row count, and save or
' load the rows as an XML file.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Units
Imports System.Globalization
Imports System.Xml
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Strings
Imports Braretix.Shared.Xml
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Win
Imports Braretix.Win.Forms

Namespace UIPlatforms.Bacnet
Public Class LookupTableConfiguration
    Inherits Network.Win.ObjectForm

#Region " State Variables "

    ''' <summary>
    ''' Row count shown when the table gives fewer than two valid rows in numeric mode.
    ''' </summary>
    Const m_PanelDefaultNumberOfRows As Integer = 8
    Private m_Resource As BacnetHardwareInputResource
    Private m_Application As GplApplication
    ''' <summary>
    ''' Number of rows currently in pepValues; index i of the table is shown in row i, and entries
    ''' at or beyond this count are zeroed by UpdateResource on OK.
    ''' </summary>
    Private m_PanelNumberOfRows As Integer
    ''' <summary>
    ''' Working clone of Resource's table that all editors bind to; the resource's own table is
    ''' untouched until OK.
    ''' </summary>
    Private m_LookupTable As LookupTable
    Private m_InputMinValue As Double
    Private m_InputMaxValue As Double
    Private m_InputUnits As Unit
    Private m_LookupTableMode As LookupTableMode = LookupTableMode.NumericMode
    ''' <summary>
    ''' X editors in row order, so index i belongs to table entry i; the Y editors list stays empty
    ''' in state text mode.
    ''' </summary>
    Private m_InputEditors As List(Of PropertyEditor) = New List(Of PropertyEditor)
    Private m_OutputEditors As List(Of PropertyEditor) = New List(Of PropertyEditor)
#End Region

#Region " Properties "

    ''' <summary>
    ''' Must be set before the form loads, because Load reads its LookupTable and InitializeScreen
    ''' reads its signal interpretation and enumeration.
    ''' </summary>
    Public Property Resource() As Model.Configuration.Bacnet.BacnetHardwareInputResource
        Get
            Return m_Resource
        End Get
        Set(ByVal Value As Model.Configuration.Bacnet.BacnetHardwareInputResource)
            m_Resource = Value
        End Set
    End Property

    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(ByVal Value As GplApplication)
            Me.m_Application = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by InitializeScreen for the range label and by AddEntry as each X editor's allowed
    ''' range, so it must be set before the form loads.
    ''' </summary>
    Property InputMinValue() As Double
        Get
            Return m_InputMinValue
        End Get
        Set(ByVal Value As Double)
            m_InputMinValue = Value
        End Set
    End Property

    Property InputMaxValue() As Double
        Get
            Return m_InputMaxValue
        End Get
        Set(ByVal Value As Double)
            m_InputMaxValue = Value

        End Set
    End Property
    Property InputUnits() As Unit
        Get
            Return m_InputUnits
        End Get
        Set(ByVal Value As Unit)
            m_InputUnits = Value
        End Set
    End Property

    Public Property LookupTableMode() As LookupTableMode
        Get
            Return m_LookupTableMode
        End Get
        Set(ByVal Value As LookupTableMode)
            m_LookupTableMode = Value
        End Set
    End Property

#End Region

#Region " Form Events "
    ''' <summary>
    ''' Cloning first, then building rows, makes every editor bind to the clone, so Cancel discards
    ''' all edits.
    ''' </summary>
    Private Sub LookupTableConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        m_LookupTable = Resource.LookupTable.Value
        m_LookupTable = CType(m_LookupTable.Clone(), LookupTable)

        'Updates screen with the custom information
        InitializeScreen()
        CustomizablePropertyManager.InvokeMethod("Window", Me, New Object() {})
    End Sub

    ''' <summary>
    ''' Control i*3+1 is row i's X editor, because AddEntry adds label, X editor and third control
    ''' in that order for every row.
    ''' </summary>
    Private Sub LookupTableConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        For i As Integer = 0 To m_PanelNumberOfRows - 1
            RemoveHandler CType(pepValues.Controls(i * 3 + 1), NumericPropertyEditor).BoundProperty.ValueChanged, AddressOf OnValidation
        Next
    End Sub

    ''' <summary>
    ''' Each wheel notch scrolls the panel one LargeChange, down for a negative delta and up
    ''' otherwise.
    ''' </summary>
    Private Sub mouseWheel_Move(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If e.Delta < 0 Then
            pepValues.AutoScrollPosition = New Point(0, Me.pepValues.VerticalScroll.Value + Me.pepValues.VerticalScroll.LargeChange)
        Else
            pepValues.AutoScrollPosition = New Point(0, Me.pepValues.VerticalScroll.Value - Me.pepValues.VerticalScroll.LargeChange)
        End If
    End Sub

    ''' <summary>
    ''' Order is rechecked before the error test, so a form still showing stale errors is judged on
    ''' current values.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ValidateOrder()
        If Not Me.IsInError Then
            'Updates resource with the custom information
            UpdateResource()
            ' UpdateResource must run before the copy so hidden rows reach the resource as zeros
            ' and state text Y values are numbered.
            m_LookupTable.CopyTo(CType(Resource.LookupTable.Value, LookupTable))
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "Toolbar Events Handling"
    ''' <summary>
    ''' Keys match the toolbar tools' keys; an unknown key does nothing.
    ''' </summary>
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
                InputDialog.GetData("Selection of Entry Count", "Enter the total number of entries:", 2, m_LookupTable.Entries.Count, entryCount, m_LookupTable.Entries.Count)
                ' A zero count means no change; otherwise rows are added or removed until the
                ' panel shows entryCount rows.
                If entryCount <> 0 Then
                    If entryCount > m_PanelNumberOfRows Then
                        AddEntry(entryCount - m_PanelNumberOfRows)
                    ElseIf entryCount < m_PanelNumberOfRows Then
                        RemoveEntry(m_PanelNumberOfRows - entryCount)
                    End If
                End If
            Case "SaveToFile"
                SaveFile()
            Case "ImportFromFile"
                ImportFile()
        End Select
    End Sub
#End Region

#Region "Panel handling and Creation routine"
    Private Sub InitializeScreen()
        If Resource.SignalInterpretation.Value = InputSignalInterpretation.MultiLevel Then
            Me.Text = "MultiLevel Configuration"
        Else
            Me.Text = "Custom Configuration"
        End If

        'Updates screen with the custom information        
        lbInputsRange.Text = String.Format("[{0:#,0} - {1:#,0}] {2}", m_InputMinValue, m_InputMaxValue, m_InputUnits.Name)

        ' Example of the range label: minimum 0, maximum 10000 and a unit named degC show as "[0 -
        ' 10,000] degC".
        Dim numberOfValidRow As Integer = CalculateNumberOfValidRow()

        ' State text mode shows one row per enumeration member and hides the toolbar, so the row
        ' count cannot change; without an enumeration no rows are built at all.
        If (m_LookupTableMode = LookupTableMode.StateTextMode) Then
            utmActions.Visible = False
            If Resource.Enumeration IsNot Nothing Then
                numberOfValidRow = Resource.Enumeration.Members.Count
            Else
                Return
            End If
        End If
        Dim numberOfrows As Integer = numberOfValidRow

        ' At most 32 rows are built at start, even when more entries are valid.
        If (numberOfrows > 32) Then
            numberOfrows = 32
        End If
        If (m_LookupTableMode = LookupTableMode.StateTextMode) Then
            AddEntry(numberOfrows)
            ValidateOrder()
        Else
            ' A table with one or no valid rows in numeric mode opens with the default eight rows
            ' instead.
            If (numberOfrows > 1) Then
                AddEntry(numberOfrows)
            Else
                AddEntry(m_PanelDefaultNumberOfRows)
            End If
        End If
    End Sub

    Private Sub OnValidation(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ValidateOrder()
    End Sub

    ''' <summary>
    ''' Revalidates all input numeric editors to ensure they are in correct order
    ''' </summary>
    Private Sub ValidateOrder()
        ' With fewer than two valid rows and every later row shown at zero there is nothing to
        ' compare.
        If CalculateNumberOfValidRow() >= 2 OrElse m_LookupTable.Entries.Take(m_PanelNumberOfRows).Skip(1).Any(Function(entry) entry.XValue.Value <> 0) Then
            ' Reached with two or more valid rows, or when any shown entry after the first has a
            ' nonzero X value.
            Dim editor1 As NumericPropertyEditor
            Dim editor2 As NumericPropertyEditor

            ' The second row's error is cleared up front; the loop below then sets or clears it
            ' again, along with every later row's.
            editor1 = CType(m_InputEditors(1), NumericPropertyEditor)
            editor1.CustomError = String.Empty
            ' Each row is compared with the one above, and only the lower row is flagged. Example:
            ' X values 10, 20, 20, 30 leave rows 1, 2 and 4 clear and flag row 3.
            For i As Integer = 0 To m_PanelNumberOfRows - 2
                Dim value1 As Double = m_LookupTable.Entries(i).XValue.Value
                Dim value2 As Double = m_LookupTable.Entries(i + 1).XValue.Value
                editor2 = CType(m_InputEditors(i + 1), NumericPropertyEditor)

                If (value1 >= value2) Then
                    editor2.CustomError = "Item value is not set in ascending order"
                Else
                    editor2.CustomError = String.Empty
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts the leading rows that hold data: in state text mode with an active enumeration it is
    ''' the member count, otherwise the index of the first zero X after the first entry.
    ''' </summary>
    Private Function CalculateNumberOfValidRow() As Integer
        If (m_LookupTableMode = LookupTableMode.StateTextMode) Then
            If Resource.IsEnumActive = True Then
                Return Resource.Enumeration.Members.Count
            End If
        End If

        ' Index 0 is skipped so the first X may be zero. Example: X values 0, 5, 12, 0, 0 give 3;
        ' no later zero gives the full entry count, and an empty table gives 0.
        For i As Integer = 1 To m_LookupTable.Entries.Count - 1
            If m_LookupTable.Entries(i).XValue.Value = 0 Then
                Return i
            End If
        Next

        Return m_LookupTable.Entries.Count
    End Function

    ''' <summary>
    ''' Appends quantity rows below the existing ones, each bound to the table entry at its row
    ''' index.
    ''' </summary>
    Private Sub AddEntry(ByVal quantity As Integer)
        ' The bound against the table size is checked once here, before any rows are added.
        If m_PanelNumberOfRows >= m_LookupTable.Entries.Count Then
            Exit Sub
        End If

        Dim scrollval As Integer
        For i As Integer = 0 To quantity - 1
            m_PanelNumberOfRows += 1
            Dim labelCount As New Label
            scrollval = pepValues.VerticalScroll.Maximum
            ' A maximum of 100 is the state RemoveEntry restores when the scrollbar is hidden, so
            ' no scroll offset applies; otherwise the current scroll value is subtracted, because
            ' locations are measured from the visible top. Example: row 3 gets its label at y 49
            ' and editors at y 44 before the offset.
            If scrollval = 100 Then
                labelCount.Location = New Point(10, 22 * (m_PanelNumberOfRows - 1) + 5)
            Else
                labelCount.Location = New Point(10, 22 * (m_PanelNumberOfRows - 1) + 5 - pepValues.VerticalScroll.Value)
            End If
            labelCount.Text = "#  " + m_PanelNumberOfRows.ToString
            labelCount.Size = New Size(50, 22)
            pepValues.Controls.Add(labelCount)
            For j = 0 To 1
                If (m_LookupTableMode = LookupTableMode.NumericMode) OrElse (j = 0) Then
                    Dim inputEditor As New NumericPropertyEditor
                    inputEditor.UnitsDisplayMode = UnitsDisplayMode.ShortName
                    inputEditor.PropertyNameVisible = False
                    inputEditor.RangeVisible = False
                    inputEditor.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
                    inputEditor.Size = New System.Drawing.Size(122, 22)
                    inputEditor.AutoValidate = System.Windows.Forms.AutoValidate.Inherit
                    If scrollval = 100 Then
                        inputEditor.Location = New Point(j * 135 + 75, 22 * (m_PanelNumberOfRows - 1))
                    Else
                        inputEditor.Location = New Point(j * 135 + 75, 22 * (m_PanelNumberOfRows - 1) - pepValues.VerticalScroll.Value)
                    End If
                    ' The X editor goes at x 75 and the Y editor or text box at x 210; adding the
                    ' X editor before the third control keeps the i*3+1 index used elsewhere.
                    If (j = 0) Then
                        inputEditor.ObjectQuery = String.Format("Entries({0})/XValue", m_PanelNumberOfRows - 1)
                        inputEditor.MinimumValue = m_InputMinValue
                        inputEditor.MaximumValue = m_InputMaxValue
                        pepValues.Controls.Add(inputEditor)
                        m_InputEditors.Add(inputEditor)

                        inputEditor.ObjectToBind = m_LookupTable

                        ' Every edit to this row's X value reruns the ascending-order check over
                        ' all rows.
                        AddHandler inputEditor.BoundProperty.ValueChanged, AddressOf OnValidation
                    Else
                        inputEditor.ObjectQuery = String.Format("Entries({0})/YValue", m_PanelNumberOfRows - 1)
                        pepValues.Controls.Add(inputEditor)
                        m_OutputEditors.Add(inputEditor)

                        inputEditor.ObjectToBind = m_LookupTable
                    End If
                ElseIf (m_LookupTableMode = LookupTableMode.StateTextMode) AndAlso (j = 1) Then
                    Dim stateTextBox As New TextBox
                    stateTextBox.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
                    stateTextBox.Size = New System.Drawing.Size(122, 22)
                    If scrollval = 100 Then
                        stateTextBox.Location = New Point(j * 135 + 75, 2 + 22 * (m_PanelNumberOfRows - 1))
                    Else
                        stateTextBox.Location = New Point(j * 135 + 75, 2 + 22 * (m_PanelNumberOfRows - 1) - pepValues.VerticalScroll.Value)
                    End If
                    stateTextBox.Text = Resource.Enumeration.Members(m_PanelNumberOfRows - 1).TextValue
                    stateTextBox.ReadOnly = True
                    pepValues.Controls.Add(stateTextBox)
                End If
            Next
        Next
        ' Scrolls to the bottom so the newest row is visible.
        pepValues.AutoScrollPosition = New Point(0, Me.pepValues.VerticalScroll.Maximum)
    End Sub

    ''' <summary>
    ''' Removes rows from the bottom but never goes below two rows; extra removals beyond that do
    ''' nothing.
    ''' </summary>
    Private Sub RemoveEntry(ByVal quantity As Integer)
        For i As Integer = 0 To quantity - 1
            If m_PanelNumberOfRows > 2 Then
                ' Controls are removed from the end in reverse of AddEntry's order: third control,
                ' then X editor, then label.
                Dim removedControl As System.Windows.Forms.Control = pepValues.Controls.Item(pepValues.Controls.Count - 1)
                pepValues.Controls.Remove(removedControl)
                removedControl.Dispose()
                ' Guarded because state text mode rows have a text box and no entry in the Y
                ' editor list.
                If m_OutputEditors.Count > 0 Then
                    m_OutputEditors.RemoveAt(m_OutputEditors.Count - 1)
                End If
                ' After the third control goes, the last control is the row's X editor, so its
                ' handler is unhooked before it is disposed.
                RemoveHandler CType(pepValues.Controls(pepValues.Controls.Count - 1), NumericPropertyEditor).BoundProperty.ValueChanged, AddressOf OnValidation
                removedControl = pepValues.Controls.Item(pepValues.Controls.Count - 1)
                pepValues.Controls.Remove(removedControl)
                removedControl.Dispose()
                removedControl = pepValues.Controls.Item(pepValues.Controls.Count - 1)
                pepValues.Controls.Remove(removedControl)
                removedControl.Dispose()
                m_InputEditors.RemoveAt(m_InputEditors.Count - 1)
                m_PanelNumberOfRows -= 1
            End If
        Next
        pepValues.AutoScrollPosition = New Point(0, Me.pepValues.VerticalScroll.Maximum)

        ' When the rows fit without scrolling, the scroll state is reset so AddEntry sees a
        ' maximum of 100 and lays out new rows with no offset.
        If pepValues.VerticalScroll.Visible = False Then
            Me.pepValues.VerticalScroll.Value = 0
            Me.pepValues.VerticalScroll.Maximum = 100
            Me.pepValues.VerticalScroll.Minimum = 0
        End If
    End Sub

    ''' <summary>
    ''' Zeroing entries past the shown rows makes CalculateNumberOfValidRow stop at the first hidden
    ''' row next time. Example: ten entries with four rows shown zero entries 4 to 9.
    ''' </summary>
    Private Sub UpdateResource()
        For i = m_PanelNumberOfRows To m_LookupTable.Entries.Count - 1
            m_LookupTable.Entries(i).XValue.Value = 0
            m_LookupTable.Entries(i).YValue.Value = 0
        Next
        ' In state text mode, row i's Y value becomes i + 1, numbering the enumeration states from
        ' one.
        If m_LookupTableMode = LookupTableMode.StateTextMode Then
            For i = 0 To m_PanelNumberOfRows - 1
                m_LookupTable.Entries(i).YValue.Value = i + 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while any editor shows an error, so only valid data is written.
    ''' </summary>
    Private Sub SaveFile()
        If Not IsInError() Then
            Using fDlg As New SaveFileDialog()
                fDlg.Title = "Save File As"
                fDlg.Filter = "Xml Files (*.xml)|*.xml"
                If fDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Try
                        Using XMLWriter As XmlTextWriter = New XmlTextWriter(fDlg.FileName, Nothing)
                            XMLWriter.WriteStartDocument()
                            XMLWriter.Formatting = System.Xml.Formatting.Indented
                            XMLWriter.Indentation = 2

                            XMLWriter.WriteComment("   This file contains information about custom made thermistor types.")

                            'creates the thermistor name based on the file save dialogbox info
                            Dim tempString As String = fDlg.FileName
                            ' The thermistor name is the file name without folder or extension.
                            ' Example: C:\Tables\probe.xml gives "probe".
                            tempString = tempString.Remove(tempString.LastIndexOf("."), tempString.Length - tempString.LastIndexOf("."))
                            tempString = tempString.Substring(tempString.LastIndexOf("\") + 1, tempString.Length - tempString.LastIndexOf("\") - 1)

                            'Thermistors Object creation
                            XMLWriter.WriteStartElement("Thermistors")
                            XMLWriter.WriteStartAttribute("culture")
                            XMLWriter.WriteValue("invariant")
                            XMLWriter.WriteEndAttribute()

                            'Thermistor creation Object
                            XMLWriter.WriteStartElement("Thermistor")
                            XMLWriter.WriteStartAttribute("name")
                            XMLWriter.WriteValue(tempString)
                            XMLWriter.WriteEndAttribute()

                            'Entries creation
                            XMLWriter.WriteStartElement("Entries")
                            XMLWriter.WriteStartAttribute("degrees")
                            XMLWriter.WriteValue("C")
                            XMLWriter.WriteEndAttribute()

                            'Entries Object individual creation
                            For i As Integer = 0 To m_PanelNumberOfRows - 1
                                XMLWriter.WriteStartElement("Entry")
                                XMLWriter.WriteStartAttribute("x")
                                ' Written with the invariant culture in round-trip form. Example:
                                ' 1234.5 becomes "1234.5", which Double.Parse reads back intact.
                                XMLWriter.WriteValue(String.Format(CultureInfo.InvariantCulture, "{0:R}", m_LookupTable.Entries(i).XValue.Value))
                                XMLWriter.WriteEndAttribute()
                                XMLWriter.WriteStartAttribute("y")
                                XMLWriter.WriteValue(String.Format(CultureInfo.InvariantCulture, "{0:R}", m_LookupTable.Entries(i).YValue.Value))
                                XMLWriter.WriteEndAttribute()
                                XMLWriter.WriteEndElement()
                            Next
                            ' The three end calls close Entries, Thermistor and Thermistors in
                            ' that order.
                            XMLWriter.WriteEndElement()
                            XMLWriter.WriteEndElement()
                            XMLWriter.WriteEndElement()

                            XMLWriter.WriteEndDocument()
                            XMLWriter.Flush()
                            XMLWriter.Close()
                        End Using
                    Catch ex As Exception
                        ' Write failures are only reported; the table and rows stay as they were.
                        MessageBox.Show("An error occured while writing the file:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Loads x and y values by position into the working table, then resizes the panel to the
    ''' number of Entry elements read.
    ''' </summary>
    Private Sub ImportFile()
        Using fDlg As New OpenFileDialog()
            fDlg.Title = "Select trans table to import"
            fDlg.Filter = "Xml Files (*.xml)|*.xml"
            If fDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Try
                    Dim xmlDoc As New XmlDocument()
                    xmlDoc.Load(fDlg.FileName)
                    Dim entries As XmlNodeList = xmlDoc.SelectNodes("/Thermistors/Thermistor/Entries/Entry")
                    ' Files marked culture="invariant" are parsed with the invariant culture, as
                    ' SaveFile writes them; any other or missing value falls back to the current
                    ' culture.
                    Dim provider As IFormatProvider = If(XmlTools.GetAttributeValue("culture", xmlDoc.SelectSingleNode("Thermistors"), "").Equals("invariant", StringComparison.InvariantCulture), CultureInfo.InvariantCulture, CultureInfo.CurrentCulture)
                    Dim entriesCount As Integer = entries.Count
                    ' Values are assigned one entry at a time, so a parse error partway through
                    ' keeps the entries already read before the message is shown.
                    For i As Integer = 0 To entriesCount - 1
                        m_LookupTable.Entries(i).XValue.Value = Double.Parse(entries(i).Attributes.GetNamedItem("x").Value, provider)
                        m_LookupTable.Entries(i).YValue.Value = Double.Parse(entries(i).Attributes.GetNamedItem("y").Value, provider)
                    Next
                    ' Entries beyond the file's count keep their old values here; they are zeroed
                    ' on OK only if they fall outside the shown rows.
                    If entriesCount > m_PanelNumberOfRows Then
                        AddEntry(entriesCount - m_PanelNumberOfRows)
                    ElseIf entriesCount < m_PanelNumberOfRows Then
                        RemoveEntry(m_PanelNumberOfRows - entriesCount)
                    End If
                Catch ex As Exception
                    MessageBox.Show("An error occured while reading the file:" & Environment.NewLine & ex.Message, Info.Odm.OdmInfo.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Resets the working table's values; the number of shown rows stays the same.
    ''' </summary>
    Private Sub CreateNewTable()
        m_LookupTable.ResetValues()
    End Sub
#End Region


End Class
End Namespace
