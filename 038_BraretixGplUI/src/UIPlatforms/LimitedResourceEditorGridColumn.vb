Imports Braretix.Shared.Tools
Namespace UIPlatforms
''' <summary>
''' Describes one grid column: the value is read from the resource by ObjectQuery and optionally
''' formatted. Constructing it adds a matching read-only DataGridViewColumn to the grid.
''' </summary>
Public MustInherit Class LimitedResourceEditorGridColumn
    Private m_Grid As GridViewLimitedResourceEditor
    Private m_ObjectQuery As String
    Private m_Format As String
    Private m_Name As String
    Private m_Text As String
    Private m_DataGridColumn As DataGridViewColumn

    ''' <summary>
    ''' Object query which define the value from the resource object : ObjectTools.GetObjectFromQuery(resourceObject,ObjectQuery)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ObjectQuery() As String
        Get
            Return Me.m_ObjectQuery
        End Get
    End Property
    ''' <summary>
    ''' Format of the defined value string.F ormat is :  string.Format(format, value)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Format() As String
        Get
            Return Me.m_Format
        End Get
    End Property
    ''' <summary>
    ''' Return the name of the column in the grid
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return Me.m_Name
        End Get
    End Property
    ''' <summary>
    ''' Return the text displayed in the grid column's header
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Text() As String
        Get
            Return Me.m_Text
        End Get
    End Property

    Protected ReadOnly Property DataGridColumn() As DataGridViewColumn
        Get
            Return Me.m_DataGridColumn
        End Get

    End Property
    ''' <summary>
    ''' Get specific DataGridViewColumn
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected MustOverride Function GetDataGridViewColumn() As DataGridViewColumn


    ''' <summary>
    ''' Constructor without format
    ''' </summary>
    ''' <param name="grid">Grid containing the column</param>
    ''' <param name="objectQuery">Query which define the value to get from the resource object : ObjectTools.GetObjectFromQuery(resourceObject, objectQuery)</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal grid As GridViewLimitedResourceEditor, ByVal name As String, ByVal text As String, ByVal objectQuery As String)
        Me.New(grid, name, text, objectQuery, String.Empty)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="grid">Grid containing the column</param>
    ''' <param name="objectQuery">Query which define the value to get from the resource object : ObjectTools.GetObjectFromQuery(resourceObject, objectQuery)</param>
    ''' <param name="format">A format string : string.Format(format, value)</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal grid As GridViewLimitedResourceEditor, ByVal name As String, ByVal text As String, ByVal objectQuery As String, ByVal format As String)
        Me.m_ObjectQuery = objectQuery
        Me.m_Format = format
        Me.m_Grid = grid
        Me.m_Name = name
        Me.m_Text = text
        ' Called from the base constructor before a subclass constructor body runs, so an override
        ' must build the column without relying on subclass fields.
        Me.m_DataGridColumn = Me.GetDataGridViewColumn()
        Me.m_DataGridColumn.ReadOnly = True
        Me.m_DataGridColumn.Name = Me.m_Name
        Me.m_DataGridColumn.HeaderText = Me.m_Text
        ' The Tag lets code holding only the DataGridViewColumn find this specification.
        Me.m_DataGridColumn.Tag = Me
        Me.m_Grid.Columns.Add(Me.m_DataGridColumn)
    End Sub

    ''' <summary>
    ''' Return a formatted string "value" of column computed on a specific object : instance
    ''' </summary>
    ''' <param name="fromObject">Object instance on which we get the column's value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFormattedValue(ByVal fromObject As Object) As String
        Dim resultValue As Object = ObjectTools.GetObjectFromQuery(fromObject, Me.m_ObjectQuery)
        ' An ObjectProperty is replaced by its Value. Boolean-typed values go through
        ' Convert.ToBoolean, which turns a Nothing value into False, so that cell shows "False"
        ' instead of staying empty.
        If TypeOf resultValue Is Braretix.Shared.Properties.ObjectProperty Then
            Dim modelProperty As Braretix.Shared.Properties.ObjectProperty = resultValue
            resultValue = CType(resultValue, Braretix.Shared.Properties.ObjectProperty).Value
            If modelProperty.ValueType Is GetType(Boolean) Then
                resultValue = Convert.ToBoolean(resultValue)
            End If
        End If
        ' A missing value leaves the cell empty.
        If resultValue Is Nothing Then
            Return Nothing
        End If
        If String.IsNullOrEmpty(Me.m_Format) Then
            ' With no format, enum values show their member description instead of the member
            ' name.
            If resultValue.GetType().IsEnum Then
                Return EnumTools.GetEnumMemberDescription(resultValue.GetType(), resultValue)
            End If
            Return resultValue.ToString()
        Else
            ' The value is argument 0, so a format of "{0:X2}" turns 10 into "0A".
            Return String.Format(Me.m_Format, resultValue)
        End If


    End Function
End Class
End Namespace
