Imports System.Windows.Forms

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' Represents the base ResourceGridColumn which provides an object to the Viewer, simplifying the view creation
    ''' </summary>
    Public MustInherit Class ResourceGridColumn
        ''' <summary>
        ''' Each instance creates its own DataGridViewColumn, which is added to the grid during
        ''' construction.
        ''' </summary>
        Private m_Name As String

        Private m_Text As String

        Private m_Grid As ResourceViewGrid

        Private m_DataGridColumn As DataGridViewColumn

        Private m_ReadOnly As Boolean

        ''' <summary>
        ''' AutoDisplayWhenAdded and Printable start True. ReadOnly and RefreshOnPropertyChange
        ''' start False.
        ''' </summary>
        Private m_AutoDisplayWhenAdded As Boolean = True

        Private m_RefreshOnPropertyChange As Boolean

        Private m_Printable As Boolean = True

        ''' <summary>
        ''' Gets the value of the column from a resourceWrapper. Implemnetation differs between concrete classes
        ''' </summary>
        Public MustOverride Function GetValue(resourceWrapper As ResourceWrapper) As Object

        ''' <summary>
        ''' Sets the value of the column in the management objects. Implementation differs between concrete classes
        ''' </summary>
        Public MustOverride Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)

        ''' <summary>
        ''' Returns the concrete DataGridViewColumn for the implementation class
        ''' </summary>
        Protected MustOverride Function GetDataGridViewColumn() As DataGridViewColumn

        ''' <summary>
        ''' Get the name of the column
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return Me.m_Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the text of the column
        ''' </summary>
        Public Property Text As String
            Get
                Return Me.m_Text
            End Get
            Set(value As String)
                ' Only the stored text changes; the header keeps the text it was given in the
                ' constructor.
                Me.m_Text = value
            End Set
        End Property

        ''' <summary>
        ''' The grid on which the column is associated
        ''' </summary>
        Public ReadOnly Property Grid As ResourceViewGrid
            Get
                Return Me.m_Grid
            End Get
        End Property

        ''' <summary>
        ''' The underlying DataGridViewColumn object
        ''' </summary>
        Public ReadOnly Property DataGridColumn As DataGridViewColumn
            Get
                Return Me.m_DataGridColumn
            End Get
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return Me.m_ReadOnly
            End Get
            Set(value As Boolean)
                Me.m_ReadOnly = value
                ' Mirrored onto the grid column, so this only works once the base constructor has
                ' created it.
                Me.m_DataGridColumn.ReadOnly = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the index of the column
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                ' Valid after construction, because the constructor has already added the column
                ' to the grid.
                Return Me.m_DataGridColumn.Index
            End Get
        End Property

        ''' <summary>
        ''' Get/set if the column should be refreshed on property change
        ''' </summary>
        Public Property RefreshOnPropertyChange As Boolean
            Get
                Return Me.m_RefreshOnPropertyChange
            End Get
            Set(value As Boolean)
                Me.m_RefreshOnPropertyChange = value
            End Set
        End Property

        Public Property AutoDisplayWhenAdded As Boolean
            Get
                Return Me.m_AutoDisplayWhenAdded
            End Get
            Set(value As Boolean)
                Me.m_AutoDisplayWhenAdded = value
            End Set
        End Property

        Public Property Printable As Boolean
            Get
                Return Me.m_Printable
            End Get
            Set(value As Boolean)
                Me.m_Printable = value
            End Set
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New(name As String, grid As ResourceViewGrid)
            Me.New(name, grid, name)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New(name As String, grid As ResourceViewGrid, text As String)
            Me.m_Name = name
            Me.m_Grid = grid
            Me.m_Text = text
            ' This overridable call runs before any subclass constructor body. Overrides must not
            ' depend on fields that a subclass sets.
            Me.m_DataGridColumn = Me.GetDataGridViewColumn()
            Me.m_DataGridColumn.Name = Me.m_Name
            Me.m_DataGridColumn.HeaderText = Me.m_Text
            ' The back-reference lets grid code map a DataGridViewColumn back to this object.
            Me.m_DataGridColumn.Tag = Me

            ' Constructing a column adds it to the grid, so construction order fixes column order.
            ' Each instance is added exactly once.
            Me.m_Grid.Columns.Add(Me.m_DataGridColumn)
        End Sub

    End Class

End Namespace
