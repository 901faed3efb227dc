' Keeps, for each printable table, a selected flag for the table and one for each of its columns,
' and round-trips that state through a delimited string for storage. A Table serializes as its
' name, a 1/0 flag, then name/flag pairs, all joined by '|'; tables are joined by '/'.
' FromSubreports or FromSingleSubreport build the current set from subreports.
' LoadSelectedFromSettings overlays saved flags onto that set by name. IsTableSelected and
' IsItemSelected answer lookups and treat anything unknown as selected.
Namespace Reports
''' <summary>
''' Helpers used to manage which column and sub-reports will be printed
''' </summary>
''' <remarks></remarks>
Public Class SelectedTableOptions

#Region "Nested types"

    Public Class Table

        Private m_Name As String
        ''' <summary>
        ''' New tables start selected, so tables built from subreports print unless the settings say
        ''' otherwise.
        ''' </summary>
        Private m_IsSelected As Boolean = True

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(ByVal value As Boolean)
                m_IsSelected = value
            End Set
        End Property

        Public ReadOnly Property Columns As List(Of Column)
            Get
                Return m_Columns
            End Get
        End Property
        Private m_Columns As New List(Of Column)

#Region "Constructors"
        ''' <summary>
        ''' Used to create a table object
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Fills the table from a string produced by Serialize.
        ''' </summary>
        Public Sub New(data As String)
            Deserialize(data)
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Converts the current table object to a string in order to store it in a persistent way
        ''' </summary>
        ''' <returns></returns>
        Public Function Serialize() As String
            ' Example: table Axes, selected, with column X selected and Y not, becomes
            ' Axes|1|X|1|Y|0. Names must not contain '|' or '/', or the fields shift when the
            ' string is split again.
            Dim sBuilder As New Text.StringBuilder

            sBuilder.Append(m_Name)
            sBuilder.Append("|")
            sBuilder.Append(IIf(m_IsSelected, "1", "0"))
            sBuilder.Append("|")

            For Each column As Column In m_Columns
                sBuilder.Append(column.Serialize)
                sBuilder.Append("|")
            Next

            ' Removes the trailing separator. The name and flag always add one, so the builder is
            ' never empty here; with no columns the result is Axes|1.
            Return sBuilder.ToString.Remove(sBuilder.Length - 1, 1)

        End Function
        ''' <summary>
        ''' used to fill the table object from a string
        ''' </summary>
        ''' <param name="data"></param>
        Private Sub Deserialize(data As String)
            ' Any parse error is swallowed, keeping whatever was read so far. A string without '|'
            ' keeps its name and the default selected flag, and Nothing yields an empty table.
            Try
                Dim datas As String()
                datas = data.Split("|"c)
                m_Name = datas(0)

                ' Only "1" counts as selected here, although the Column constructor also accepts
                ' "True".
                m_IsSelected = IIf(datas(1) = "1", True, False)

                Dim column As Column

                ' Reads name/flag pairs from index 2. For Axes|1|X|1|Y|0 the length is 6, so i
                ' takes 2 and 4; an unpaired last field is ignored.
                For i As Integer = 2 To datas.Length - 2 Step 2
                    column = New Column(datas(i), datas(i + 1))
                    m_Columns.Add(column)
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Get a column from its name
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        Public Function GetColumn(name As String) As Column
            ' Linear scan; the first column with a matching name wins, and Nothing means no match.
            For Each column As Column In m_Columns
                If column.Name = name Then
                    Return column
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Get a column from its index
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        Public Function GetColumn(index As Integer) As Column
            ' Returns Nothing for an out-of-range index instead of throwing.
            For i As Integer = 0 To m_Columns.Count - 1
                If i = index Then
                    Return m_Columns(i)
                End If
            Next

            Return Nothing
        End Function
#End Region


    End Class

    Public Class Column

        Private m_Name As String
        Private m_IsSelected As Boolean = True

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(ByVal value As Boolean)
                m_IsSelected = value
            End Set
        End Property

        Public Sub New(ByVal name As String, ByVal isSelected As String)
            MyBase.New()

            m_Name = name
            ' Accepts "1", as written by Serialize, and "True", which is what a Boolean True
            ' becomes when passed here as FromSubreports does; anything else is False.
            m_IsSelected = IIf(isSelected = "True" Or isSelected = "1", True, False)
        End Sub

        ''' <summary>
        ''' Writes name|flag; the enclosing Table adds the separator between columns.
        ''' </summary>
        Public Function Serialize() As String
            Dim sBuilder As New Text.StringBuilder

            sBuilder.Append(m_Name)
            sBuilder.Append("|")
            sBuilder.Append(IIf(m_IsSelected, "1", "0"))

            Return sBuilder.ToString
        End Function
    End Class

#End Region

#Region "Attributes"

#End Region

#Region "Properties"
    Public ReadOnly Property Tables As List(Of Table)
        Get
            Return m_Tables
        End Get
    End Property
    Private m_Tables As New List(Of Table)
#End Region

#Region "Constructors"

    Public Sub New(ByVal data As String)
        Deserialize(data)
    End Sub

    Public Sub New()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Transform objects to string
    ''' </summary>
    ''' <returns>String format of another format recognizable by method Deserialize()</returns>
    Public Function Serialize() As String
        ' Each table gets a trailing '/' that is then removed. No tables gives an empty string,
        ' which Deserialize turns back into no tables.
        Dim data As New Text.StringBuilder

        For Each table As Table In m_Tables
            data.Append(table.Serialize)
            data.Append("/")
        Next

        If data.Length > 0 Then
            Return data.ToString.Remove(data.Length - 1, 1)
        Else
            Return String.Empty
        End If
    End Function

    Private Sub Deserialize(ByVal data As String)
        ' Null or empty data leaves the list empty; otherwise each '/'-separated part becomes one
        ' Table, even a blank one.
        If Not String.IsNullOrEmpty(data) Then
            Dim datas As String()
            datas = data.Split("/"c)

            Dim table As Table
            For i As Integer = 0 To datas.Length - 1
                table = New Table(datas(i))
                m_Tables.Add(table)
            Next
        End If
    End Sub

    Public Function GetTable(name As String) As Table
        ' The first match by name wins, so of several tables with equal names only the first is
        ' found here.
        For Each table As Table In m_Tables
            If table.Name = name Then
                Return table
            End If
        Next

        Return Nothing
    End Function

    Public Function GetTable(index As Integer) As Table
        For i As Integer = 0 To m_Tables.Count - 1
            If i = index Then
                Return m_Tables(i)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Verifies if an item is present in the collection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ItemExists(table As String, column As String) As Boolean
        ' Both lookups must succeed; a missing table short-circuits before GetColumn is called.
        Dim t = GetTable(table)

        If t IsNot Nothing AndAlso t.GetColumn(column) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Used to verify if a table exists
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns></returns>
    Public Function TableExists(table As String) As Boolean
        If GetTable(table) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Provide a indicator to check if an item can be selected
    ''' </summary>
    ''' <param name="table"></param>
    ''' <param name="column"></param>
    ''' <returns>Usable as PrintInfo.IsSelected property</returns>
    Public Function IsItemSelected(table As String, column As String) As Boolean
        ' Unknown items count as selected, so columns absent from the stored options print by
        ' default.
        If ItemExists(table, column) Then
            Return GetTable(table).GetColumn(column).IsSelected
        Else
            Return True
        End If
    End Function

    Public Function IsTableSelected(table As String)
        ' Same default as IsItemSelected: a table not in the list counts as selected.
        If TableExists(table) Then
            Return GetTable(table).IsSelected
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Used to create a new SelectedTableOptions object from the current subreports collection
    ''' </summary>
    ''' <param name="subreports"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromSubreports(subreports As [Shared].Collections.PowerList(Of Subreport)) As SelectedTableOptions
        ' Builds one Table per subreport, named by its Title. Only data-grid table subreports get
        ' columns: one for each column index listed in PrintableColumns, named by header text and
        ' selected. Any exception makes the whole result Nothing, so callers must check for it.
        Dim selectedTableOptions As SelectedTableOptions

        selectedTableOptions = New SelectedTableOptions

        Dim table As Table

        Dim column As Column
        Dim currentSubreport As New SubreportDataGridViewTable

        Try
            For i As Integer = 0 To subreports.Count - 1
                table = New Table
                table.Name = subreports(i).Title

                ' Other subreport types still get an entry, with no columns, so their table flag
                ' can be saved and restored.
                If TypeOf (subreports(i)) Is SubreportDataGridViewTable Then
                    currentSubreport = subreports(i)
                    For j As Integer = 0 To currentSubreport.Table.Columns.Count - 1
                        If currentSubreport.PrintableColumns.Contains(j) Then
                            ' True converts to "True" for the String parameter, which the Column
                            ' constructor reads as selected.
                            column = New Column(currentSubreport.Table.Columns(j).HeaderText, True)
                            table.Columns.Add(column)
                        End If
                    Next
                End If

                selectedTableOptions.Tables.Add(table)
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return selectedTableOptions

    End Function

    ''' <summary>
    ''' Same as FromSubreports for one subreport: returns a set with a single table, or Nothing if
    ''' building it throws.
    ''' </summary>
    Public Shared Function FromSingleSubreport(ByVal subreport As Subreport) As SelectedTableOptions
        Dim selectedTableOptions As SelectedTableOptions
        selectedTableOptions = New SelectedTableOptions

        Dim table As Table
        Dim column As Column
        Dim currentSubreport As New SubreportDataGridViewTable

        Try
            table = New Table
            table.Name = subreport.Title

            If TypeOf (subreport) Is SubreportDataGridViewTable Then
                currentSubreport = subreport
                For j As Integer = 0 To currentSubreport.Table.Columns.Count - 1
                    If currentSubreport.PrintableColumns.Contains(j) Then
                        column = New Column(currentSubreport.Table.Columns(j).HeaderText, True)
                        table.Columns.Add(column)
                    End If
                Next
            End If

            selectedTableOptions.Tables.Add(table)
        Catch ex As Exception
            Return Nothing
        End Try
        Return selectedTableOptions
    End Function
    ''' <summary>
    ''' Used to populate a selectedTableOption object from a string which represents a selectedTableOption object
    ''' </summary>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Public Sub LoadSelectedFromSettings(data As String)
        ' Parses the saved string into a separate instance, then copies flags by name onto the
        ' current tables. Current tables absent from the saved data keep their flags, and saved
        ' tables with no current match are dropped.
        Dim selectedTableOptions As New SelectedTableOptions(data)

        For Each table As Table In Tables
            If selectedTableOptions.TableExists(table.Name) Then
                table.IsSelected = selectedTableOptions.GetTable(table.Name).IsSelected

                For Each column As Column In table.Columns
                    ' A current column missing from the saved table is set to selected, through
                    ' IsItemSelected's default.
                    column.IsSelected = selectedTableOptions.IsItemSelected(table.Name, column.Name)
                Next
            End If
        Next
    End Sub
#End Region

#Region "Events"

#End Region

End Class

End Namespace
