' Dialog that edits a clone of an input resource's lookup table of X/Y entries, one row per entry,
' in the pepValues panel. The caller sets Resource, the input range, the units and the mode before
' the form loads. Load then clones the table and lays out the rows. Each row holds a label, an
' input editor bound to XValue, and either an output editor bound to YValue or, in state-text
' mode, a read-only box with the state name. Edits to inputs re-run the ascending-order check, and
' OK zeroes unused entries and copies the clone back into the resource. m_PanelNumberOfRows and
' the editor lists must stay in step with the panel's controls, which come three per row.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports System.IO
Imports System.Xml
Imports Braretix.Gpl.Info


Public Class BacnetIPLookupTableConfiguration
    ''' <summary>
    ''' Row count laid out when, in numeric mode, the table has no more than one valid row.
    ''' </summary>
    Private Const m_PanelDefaultNumberOfRows As Integer = 8

    ''' <summary>
    ''' Read in Load, where its LookupTable is dereferenced, so it must be set before the form
    ''' loads.
    ''' </summary>
    Private m_Resource As Model.Configuration.IP.BacnetIPHardwareInputResource
    Private m_Application As Gpl.UI.GplApplication
    ''' <summary>
    ''' Rows currently laid out. Each row adds a label, an input editor and an output control in
    ''' that order, so row i owns panel controls 3i, 3i+1 and 3i+2. It is also the count of entries
    ''' validated, saved and kept on OK.
    ''' </summary>
    Private m_PanelNumberOfRows As Integer
    ''' <summary>
    ''' Working clone that every editor binds to; the resource only receives it in btnOK_Click, so
    ''' Cancel drops all edits.
    ''' </summary>
    Private m_LookupTable As BacnetIPLookupTable
    ''' <summary>
    ''' Range given to every input editor and shown in the range label; InitializeScreen reads it
    ''' during Load, so it must be set first.
    ''' </summary>
    Private m_InputMinValue As Double
    Private m_InputMaxValue As Double
    Private m_InputUnits As Braretix.Network.Data.Units.Unit
    Private m_LookupTableMode As BacnetIPLookupTableMode = BacnetIPLookupTableMode.NumericMode
    ''' <summary>
    ''' Item i is row i's XValue editor, and ValidateOrder indexes it by row. m_OutputEditors stays
    ''' empty in state-text mode, where rows get a TextBox instead.
    ''' </summary>
    Private m_InputEditors As New List(Of PropertyEditor)
    Private m_OutputEditors As New List(Of PropertyEditor)

#Region "Property"

    Public Property Resource As Model.Configuration.IP.BacnetIPHardwareInputResource
        Get
            Return m_Resource
        End Get
        Set(value As Model.Configuration.IP.BacnetIPHardwareInputResource)
            m_Resource = value
        End Set
    End Property

    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Property InputMinValue As Double
        Get
            Return m_InputMinValue
        End Get
        Set(value As Double)
            m_InputMinValue = value
        End Set
    End Property

    Public Property InputMaxValue As Double
        Get
            Return m_InputMaxValue
        End Get
        Set(value As Double)
            m_InputMaxValue = value
        End Set
    End Property

    Public Property InputUnits As Unit
        Get
            Return m_InputUnits
        End Get
        Set(value As Unit)
            m_InputUnits = value
        End Set
    End Property

    Public Property LookupTableMode As BacnetIPLookupTableMode
        Get
            Return m_LookupTableMode
        End Get
        Set(value As BacnetIPLookupTableMode)
            m_LookupTableMode = value
        End Set
    End Property

#End Region

#Region "Events"

    Private Sub LookupTableConfiguration_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        ' Create a new BacnetIPLookupTable object that contains a copy of the ones in  the resource
        m_LookupTable = CType(m_Resource.LookupTable.Value, BacnetIPLookupTable)
        ' InitializeScreen must follow the clone, because the editors it creates bind to
        ' m_LookupTable.
        m_LookupTable = CType(m_LookupTable.Clone, BacnetIPLookupTable)
        InitializeScreen()
        CustomizablePropertyManager.InvokeMethod("Window", Me)
    End Sub

    Private Sub LookupTableConfiguration_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Relies on the three-controls-per-row layout, so row i's input editor is control 3i+1;
        ' this drops the ValueChanged subscriptions added in AddEntry.
        Dim maxI As Integer = m_PanelNumberOfRows - 1
        ' Unhook the validation handlers of the input editors
        For i As Integer = 0 To maxI Step 1
            RemoveHandler CType(pepValues.Controls.Item((i * 3) + 1), NumericPropertyEditor).BoundProperty.ValueChanged, AddressOf OnValidation
        Next

    End Sub

    Private Sub mouseWheel_Move(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Check if mouse wheel value is positive or negative
        If Math.Sign(e.Delta) < 0 Then
            pepValues.AutoScrollPosition = New Point(0, pepValues.VerticalScroll.Value + pepValues.VerticalScroll.LargeChange)
        Else
            pepValues.AutoScrollPosition = New Point(0, pepValues.VerticalScroll.Value - pepValues.VerticalScroll.LargeChange)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Update LookupTable 
        ValidateOrder()
        If IsInError = False Then
            ' Runs before CopyTo so the entries past the shown rows are already zero in what the
            ' resource receives.
            UpdateResource()
            m_LookupTable.CopyTo(Me.Resource.LookupTable.Value)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only the clone was edited, so closing here leaves the resource as it was.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub utmActions_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmActions.ToolClick
        Dim newNumber As Integer

        Select Case e.Tool.Key

            Case "CreateNewTable"
                CreateNewTable()

            Case "AddSingle"
                AddEntry(1)

            Case "RemoveSingle"
                RemoveEntry(1)

            Case "AddMultiple"
                ' The requested total row count comes back in newNumber; a result of 0 leaves the
                ' rows alone. For example, with 8 rows shown, entering 12 calls AddEntry(4) and
                ' entering 5 calls RemoveEntry(3).
                InputDialog.GetData(Of Integer)("Selection of Entry Count", "Enter the total number of entries:", 2, m_LookupTable.Entries.Value.Count, newNumber, m_LookupTable.Entries.Value.Count)
                If newNumber = 0 Then
                    Exit Sub
                ElseIf newNumber > m_PanelNumberOfRows Then
                    Dim NumberOfEntries As Integer = newNumber - m_PanelNumberOfRows
                    AddEntry(NumberOfEntries)
                ElseIf newNumber < m_PanelNumberOfRows Then
                    Dim NumberOfEntries As Integer = m_PanelNumberOfRows - newNumber
                    RemoveEntry(NumberOfEntries)
                End If
            Case "SaveToFile"
                SaveFile()
            Case "ImportFromFile"
                ImportFile()
        End Select
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets the title and range label, then builds the first rows. State-text mode gets one row per
    ''' state of the resource format, and other modes get one per valid entry, or 8 when there is at
    ''' most one. Either count is capped at 32.
    ''' </summary>
    Private Sub InitializeScreen()

        ' We are no longer allowing you to edit the state text so we use this instead and no longer use the table
        If Resource.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel Then
            Me.Text = "MultiLevel Configuration"
        Else
            Me.Text = "Custom Configuration"
        End If

        ' With min 0 and max 1000 under en-US this reads "[0 - 1,000] " followed by the unit name.
        lbInputsRange.Text = String.Format("[{0:#,0} - {1:#,0}] {2}", m_InputMinValue, m_InputMaxValue, m_InputUnits.Name)
        Dim Quantity As Integer = CalculateNumberOfValidRow()

        If m_LookupTableMode = BacnetIPLookupTableMode.StateTextMode Then
            utmActions.Visible = False
            If Resource.ResourceFormat IsNot Nothing Then
                Quantity = EnumStatesHelper.GetStatesFromFormat(Resource.ResourceFormat, Resource.Project).Count
            Else
                ' Without a format no rows are built, and m_PanelNumberOfRows stays 0.
                Exit Sub
            End If
        End If

        If Quantity > 32 Then
            Quantity = 32
        End If

        If m_LookupTableMode = BacnetIPLookupTableMode.StateTextMode Then
            AddEntry(Quantity)
            ' Checks order at once in state-text mode, so loaded values out of order show their
            ' errors before any edit.
            ValidateOrder()

        ElseIf Quantity > 1 Then
            AddEntry(Quantity)

        Else
            AddEntry(m_PanelDefaultNumberOfRows)

        End If

    End Sub

    ''' <summary>
    ''' Subscribed to each input editor's bound XValue, so every edit rechecks the whole column.
    ''' </summary>
    Private Sub OnValidation(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ValidateOrder()
    End Sub

    ''' <summary>
    ''' Sets an error on each input editor whose X is not strictly greater than the X of the row
    ''' above. The first row's editor is never flagged.
    ''' </summary>
    Private Sub ValidateOrder()
        Dim li_Editor As NumericPropertyEditor

        Dim iValidRows As Integer = CalculateNumberOfValidRow()

        If m_LookupTableMode = BacnetIPLookupTableMode.StateTextMode Then
            If Resource.ResourceFormat IsNot Nothing Then
                iValidRows = EnumStatesHelper.GetStatesFromFormat(Resource.ResourceFormat, Resource.Project).Count
            Else
                iValidRows = 0
            End If
        End If

        ' With fewer than two used rows and every later row shown at zero the editors' errors are
        ' left as they are.
        If iValidRows >= 2 OrElse m_LookupTable.Entries.Value.Take(m_PanelNumberOfRows).Skip(1).Any(Function(entry) entry.XValue.Value <> 0) Then
            li_Editor = CType(m_InputEditors.Item(1), NumericPropertyEditor)
            li_Editor.CustomError = String.Empty

            ' Only neighbouring pairs among the shown rows are compared. For X = 10, 20, 15, row
            ' 2's editor is cleared and row 3's editor gets the error.
            Dim maxI As Integer = m_PanelNumberOfRows - 2
            For i As Integer = 0 To maxI Step 1
                Dim v1 As Double = m_LookupTable.Entries.Value.Item(i).XValue.Value
                Dim v2 As Double = m_LookupTable.Entries.Value.Item(i + 1).XValue.Value

                li_Editor = CType(m_InputEditors.Item(i + 1), NumericPropertyEditor)
                If v1 >= v2 Then
                    li_Editor.CustomError = "Item value is not set in ascending order"
                Else
                    li_Editor.CustomError = String.Empty
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts the leading used entries: the scan starts at index 1 and stops at the first X exactly
    ''' 0, returning that index. For X = 5, 10, 0, 0 it returns 2. Index 0 is never tested, so a
    ''' first X of 0 still counts. With no zero it returns the full count, and in state-text mode
    ''' with a multi-level format it returns the number of states.
    ''' </summary>
    Private Function CalculateNumberOfValidRow() As Integer
        Dim iValidRows As Integer
        Dim isMultiLevelWithFormat As Boolean = Resource.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.MultiLevel AndAlso Resource.ResourceFormat IsNot Nothing
        If m_LookupTableMode = BacnetIPLookupTableMode.StateTextMode AndAlso isMultiLevelWithFormat Then
            iValidRows = EnumStatesHelper.GetStatesFromFormat(Resource.ResourceFormat, Resource.Project).Count
        Else
            For i As Integer = 1 To m_LookupTable.Entries.Value.Count - 1
                If m_LookupTable.Entries.Value.Item(i).XValue.Value = 0F Then
                    iValidRows = i
                    Return iValidRows
                End If
            Next
            iValidRows = m_LookupTable.Entries.Value.Count
        End If

        Return iValidRows
    End Function

    Private Sub AddEntry(ByVal quantity As Integer)
        ' Checked once before the loop, not per added row.
        If m_PanelNumberOfRows >= m_LookupTable.Entries.Value.Count Then
            Exit Sub
        End If

        For i As Integer = 0 To quantity - 1
            Dim index As Label
            Dim scrollMaximum As Integer

            ' Incremented first, so the row being built is number m_PanelNumberOfRows and its
            ' zero-based index is one less.
            m_PanelNumberOfRows += 1

            'Add entry number
            index = New Label
            scrollMaximum = pepValues.VerticalScroll.Maximum
            ' 100 is the default scroll maximum, which RemoveEntry restores when the bar hides,
            ' and it is taken as "not scrolled". Otherwise the scroll value is subtracted, because
            ' child positions in an auto-scrolled panel are relative to the visible area. Row 3
            ' with scroll value 30 puts the label at 44 + 5 - 30 = 19.
            If scrollMaximum = 100 Then
                index.Location = New Point(10, 22 * (m_PanelNumberOfRows - 1) + 5)
            Else
                index.Location = New Point(10, 22 * (m_PanelNumberOfRows - 1) + 5 - pepValues.VerticalScroll.Value)
            End If
            index.Text = "#  " & m_PanelNumberOfRows.ToString
            index.Size = New Size(50, 22)
            Me.pepValues.Controls.Add(index)

            ' j = 0 builds the input column at x = 75, and j = 1 builds the output column 135
            ' further right, at x = 210.
            For j As Integer = 0 To 1
                ' Either if we are in normal mode or in the input column
                If Me.LookupTableMode = BacnetIPLookupTableMode.NumericMode OrElse j = 0 Then
                    ' Add a numeric property editor
                    Dim li_Editor As NumericPropertyEditor = New NumericPropertyEditor
                    li_Editor.UnitsDisplayMode = UnitsDisplayMode.Hidden
                    li_Editor.PropertyNameVisible = False
                    li_Editor.RangeVisible = False
                    li_Editor.Margin = New Padding(3, 0, 3, 0)
                    li_Editor.Size = New Size(122, 22)
                    li_Editor.AutoValidate = AutoValidate.Inherit

                    If scrollMaximum = 100 Then
                        li_Editor.Location = New Point(j * 135 + 75, 22 * (m_PanelNumberOfRows - 1))
                    Else
                        li_Editor.Location = New Point(j * 135 + 75, 22 * (m_PanelNumberOfRows - 1) - pepValues.VerticalScroll.Value)
                    End If

                    If j = 0 Then
                        ' The second column contains the input editors
                        li_Editor.ObjectQuery = String.Format("Entries/Value({0})/XValue", m_PanelNumberOfRows - 1)
                        li_Editor.MinimumValue = m_InputMinValue
                        li_Editor.MaximumValue = m_InputMaxValue
                        Me.pepValues.Controls.Add(li_Editor)
                        m_InputEditors.Add(li_Editor)

                        li_Editor.ObjectToBind = m_LookupTable
                        ' Hooked after binding, since BoundProperty belongs to the bound object.
                        ' RemoveEntry and FormClosed unhook it.
                        AddHandler li_Editor.BoundProperty.ValueChanged, AddressOf OnValidation
                    Else
                        ' The third column contains the output editors
                        li_Editor.ObjectQuery = String.Format("Entries/Value({0})/YValue", m_PanelNumberOfRows - 1)
                        Me.pepValues.Controls.Add(li_Editor)
                        m_OutputEditors.Add(li_Editor)

                        li_Editor.ObjectToBind = m_LookupTable
                    End If
                Else
                    If m_LookupTableMode = BacnetIPLookupTableMode.StateTextMode AndAlso j = 1 Then
                        ' Add a read-only text box for state text mode
                        Dim li_Editor As New TextBox()

                        li_Editor.Margin = New Padding(3, 0, 3, 0)
                        li_Editor.Size = New Size(122, 22)
                        If scrollMaximum = 100 Then
                            li_Editor.Location = New Point(j * 135 + 75, 2 + 22 * (m_PanelNumberOfRows - 1))
                        Else
                            li_Editor.Location = New Point(j * 135 + 75, 2 + 22 * (m_PanelNumberOfRows - 1) - pepValues.VerticalScroll.Value)
                        End If

                        Dim l_StateName As String = String.Empty
                        If Resource.ResourceFormat IsNot Nothing Then
                            Dim lStates As List(Of String) = EnumStatesHelper.GetStatesFromFormat(Resource.ResourceFormat, Resource.Project)
                            Dim lIndex As Integer = m_PanelNumberOfRows - 1
                            ' Rows past the end of the state list get an empty name.
                            If lIndex >= 0 AndAlso lIndex < lStates.Count Then
                                l_StateName = lStates(lIndex)
                            End If
                        End If
                        li_Editor.Text = l_StateName
                        li_Editor.ReadOnly = True

                        Me.pepValues.Controls.Add(li_Editor)
                    End If
                End If
            Next
        Next

        ' Scrolls to the bottom so the rows just added are in view.
        pepValues.AutoScrollPosition = New Point(0, pepValues.VerticalScroll.Maximum)

    End Sub

    ''' <summary>
    ''' Removes rows from the end but never goes below two rows; the extra requests do nothing.
    ''' Controls leave in the reverse of AddEntry's order: output control, input editor, then label.
    ''' </summary>
    Private Sub RemoveEntry(ByVal quantity As Integer)
        For i As Integer = 0 To quantity - 1
            If m_PanelNumberOfRows > 2 Then
                RemoveLastValueControl()
                ' Guarded because state-text mode has no output editors to pop.
                If m_OutputEditors.Count > 0 Then
                    m_OutputEditors.RemoveAt(m_OutputEditors.Count - 1)
                End If

                ' With the output control gone, the last control is the input editor, and it is
                ' unhooked before being disposed.
                RemoveHandler CType(pepValues.Controls(pepValues.Controls.Count - 1), NumericPropertyEditor).BoundProperty.ValueChanged, AddressOf OnValidation

                RemoveLastValueControl()
                RemoveLastValueControl()
                m_InputEditors.RemoveAt(m_InputEditors.Count - 1)

                m_PanelNumberOfRows -= 1
            End If
        Next

        pepValues.AutoScrollPosition = New Point(0, pepValues.VerticalScroll.Maximum)
        ' Restoring 0/100 makes AddEntry's scrollMaximum = 100 test place new rows without a
        ' scroll offset.
        If pepValues.VerticalScroll.Visible = False Then
            pepValues.VerticalScroll.Value = 0
            pepValues.VerticalScroll.Maximum = 100
            pepValues.VerticalScroll.Minimum = 0
        End If
    End Sub

    ''' <summary>
    ''' Removes the last control of the values panel and disposes it.
    ''' </summary>
    Private Sub RemoveLastValueControl()
        ' Removal only detaches the control, so it is disposed explicitly.
        Dim removedControl As Control = pepValues.Controls(pepValues.Controls.Count - 1)
        pepValues.Controls.Remove(removedControl)
        removedControl.Dispose()
    End Sub

    ''' <summary>
    ''' Zeroing entries past the shown rows lets CalculateNumberOfValidRow stop at
    ''' m_PanelNumberOfRows on the next open when the shown X values are nonzero. For example,
    ''' keeping 5 rows zeroes entry 5, and 5 rows come back.
    ''' </summary>
    Private Sub UpdateResource()
        'set unused entries to 0
        For i As Integer = m_PanelNumberOfRows To m_LookupTable.Entries.Value.Count - 1
            m_LookupTable.Entries.Value.Item(i).XValue.Value = 0F
            m_LookupTable.Entries.Value.Item(i).YValue.Value = 0F
        Next

        If Me.LookupTableMode = BacnetIPLookupTableMode.StateTextMode Then
            For i As Integer = 0 To m_PanelNumberOfRows - 1
                ' In state-text mode Y becomes the one-based state number, so row 0 gets 1 and row
                ' 1 gets 2.
                m_LookupTable.Entries.Value.Item(i).YValue.Value = i + 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the shown rows as XML, and writes nothing while the form reports an error.
    ''' </summary>
    Private Sub SaveFile()
        If IsInError = False Then
            Using sfd As New SaveFileDialog

                sfd.Title = "Save File As"
                sfd.Filter = "Xml Files (*.xml)|*.xml"
                If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Try
                        Using xmlW As New XmlTextWriter(sfd.FileName, Nothing)
                            With xmlW
                                .WriteStartDocument()
                                .Formatting = Formatting.Indented
                                .Indentation = 2
                                .WriteComment("   This file contains information about custom made thermistor types.")


                                ' Take File Name as name
                                Dim sConfigName As String = sfd.FileName
                                ' "C:\cfg\probe.xml" first loses ".xml", then its directory part,
                                ' leaving "probe" as the name attribute.
                                sConfigName = sConfigName.Remove(sConfigName.LastIndexOf("."), sConfigName.Length - sConfigName.LastIndexOf("."))
                                sConfigName = sConfigName.Substring(sConfigName.LastIndexOf("\") + 1, sConfigName.Length - sConfigName.LastIndexOf("\") - 1)

                                .WriteStartElement("Thermistors")

                                .WriteStartElement("Thermistor")
                                .WriteStartAttribute("name")
                                .WriteValue(sConfigName)
                                .WriteEndAttribute()

                                .WriteStartElement("Entries")
                                .WriteStartAttribute("degrees")
                                .WriteValue("C")
                                .WriteEndAttribute()

                                ' Only shown rows are written; hidden entries are left out.
                                For i As Integer = 0 To m_PanelNumberOfRows - 1
                                    .WriteStartElement("Entry")
                                    .WriteStartAttribute("x")
                                    ' Round-trip form in the current culture, so 1234.5 is
                                    ' written as "1234.5" under en-US.
                                    .WriteValue(String.Format("{0:R}", m_LookupTable.Entries.Value.Item(i).XValue.Value))
                                    .WriteEndAttribute()
                                    .WriteStartAttribute("y")
                                    .WriteValue(String.Format("{0:R}", m_LookupTable.Entries.Value.Item(i).YValue.Value))
                                    .WriteEndAttribute()
                                    .WriteEndElement()
                                Next

                                .WriteEndElement()  'Entries
                                .WriteEndElement()  'Thermistor
                                .WriteEndElement()  'Thermistors

                                .WriteEndDocument()
                                .Flush()
                                .Close()
                            End With
                        End Using
                    Catch ex As Exception
                        ' Any exception while writing ends up here. The table is not changed by
                        ' saving.
                        MessageBox.Show("An error occured while writing the file:" & System.Environment.NewLine & ex.Message,
                                    ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Loads Entry x/y pairs from an XML file in SaveFile's layout into the clone by index, then
    ''' resizes the rows to the file's entry count.
    ''' </summary>
    Private Sub ImportFile()
        Using ofd As New OpenFileDialog
            ofd.Title = "Select trans table to import"
            ofd.Filter = "Xml Files (*.xml)|*.xml"
            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim xmlDoc As XmlDocument

                xmlDoc = New XmlDocument
                Try
                    ' With no resolver, external DTDs and entities named in the file are not
                    ' fetched.
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(ofd.FileName)
                    ' Only Entry elements on this path are read; the name and degrees attributes
                    ' are ignored.
                    Dim EntryList As XmlNodeList = xmlDoc.SelectNodes("/Thermistors/Thermistor/Entries/Entry")
                    ' Update new values
                    ' Already existing values will be overwritten, new values will be added
                    Dim newCount As Integer = EntryList.Count
                    For i As Integer = 0 To newCount - 1
                        ' CDbl parses in the current culture, matching the current-culture R
                        ' format SaveFile writes. A missing attribute makes GetNamedItem return
                        ' Nothing and throw into the Catch, as does a file with more entries than
                        ' the table holds. Entries already copied stay written in both cases.
                        m_LookupTable.Entries.Value.Item(i).XValue.Value = CDbl(EntryList.Item(i).Attributes.GetNamedItem("x").Value)
                        m_LookupTable.Entries.Value.Item(i).YValue.Value = CDbl(EntryList.Item(i).Attributes.GetNamedItem("y").Value)
                    Next

                    ' A file with 6 entries and 8 shown rows calls RemoveEntry(2). An empty file
                    ' trims to the two-row minimum.
                    If newCount > m_PanelNumberOfRows Then
                        Dim numberOfEntries As Integer = newCount - m_PanelNumberOfRows
                        AddEntry(numberOfEntries)

                    ElseIf newCount < m_PanelNumberOfRows Then
                        Dim numberOfEntries As Integer = (m_PanelNumberOfRows - newCount)
                        RemoveEntry(numberOfEntries)
                    End If


                Catch ex As Exception
                    MessageBox.Show("An error occured while reading the file:" & System.Environment.NewLine & ex.Message,
                                    Braretix.Gpl.Info.Odm.OdmInfo.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    Private Sub CreateNewTable()
        ' Only the clone is reset; the resource changes only on OK, and the row count stays as it
        ' is.
        m_LookupTable.ResetValues()
    End Sub

#End Region

End Class
