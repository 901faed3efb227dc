' Builds a read-only DataGridView column, adds it to the given grid, and turns a row object into
' display text for it. Each subclass picks the concrete column type through GetDataGridViewColumn,
' which the base constructor calls. GetFormattedValue resolves the object query against a row
' object, unwraps ObjectProperty values, and then applies the format string, the enum description,
' or ToString.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.Windows.Forms

Namespace UIPlatforms

    Public MustInherit Class EditorGridColumn

        Private m_Grid As DataGridView
        Private m_ObjectQuery As String
        Private m_Format As String
        Private m_Name As String
        Private m_Text As String

        ' Une fois ajouté à la grille, c'est cet instance de "DataGridViewColumn" 
        ' qu'il faut utiliser pour modifier l'état de la colonne !!
        Private m_DataGridColumn As DataGridViewColumn


        Protected MustOverride Function GetDataGridViewColumn() As DataGridViewColumn


        Public ReadOnly Property ObjectQuery() As String
            Get
                Return m_ObjectQuery
            End Get
        End Property
        Public ReadOnly Property Format() As String
            Get
                Return m_Format
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property
        Public ReadOnly Property Text() As String
            Get
                Return m_Text
            End Get
        End Property
        Protected ReadOnly Property DataGridColumn As DataGridViewColumn
            Get
                Return m_DataGridColumn
            End Get
        End Property


        ''' <summary>
        ''' An empty format sends GetFormattedValue down the unformatted path: enum description or
        ''' ToString.
        ''' </summary>
        Protected Sub New(grid As DataGridView, name As String, text As String, objectQuery As String)
            Me.New(grid, name, text, objectQuery, String.Empty)
        End Sub
        Protected Sub New(grid As DataGridView, name As String, text As String, objectQuery As String, format As String)
            Me.m_ObjectQuery = objectQuery
            Me.m_Format = format

            Me.m_Grid = grid
            Me.m_Name = name
            Me.m_Text = text

            ' This overridable call runs inside the base constructor, before any derived
            ' constructor body or derived field initializer, so an override must not rely on
            ' derived-class state.
            Me.m_DataGridColumn = GetDataGridViewColumn()
            Me.m_DataGridColumn.ReadOnly = True
            Me.m_DataGridColumn.Name = Me.m_Name
            Me.m_DataGridColumn.HeaderText = Me.m_Text
            ' Tagging the grid column with this wrapper lets code that only holds the
            ' DataGridViewColumn get back to its query and format.
            Me.m_DataGridColumn.Tag = Me
            Me.m_Grid.Columns.Add(Me.m_DataGridColumn)
        End Sub

        Public Function GetFormattedValue(fromObject As Object) As String
            ' On accède à la valeur en utilisant la 'query'
            ' S'il s'agit d'une propriété, on récupère sa valeur !
            Dim value As Object = ObjectTools.GetObjectFromQuery(fromObject, Me.m_ObjectQuery)

            ' A query can resolve to an ObjectProperty rather than a raw value, so its Value is
            ' read before formatting.
            If TypeOf (value) Is ObjectProperty Then
                Dim prop As ObjectProperty = CType(value, ObjectProperty)
                value = CType(value, ObjectProperty).Value
                ' For Boolean-typed properties the value is passed through Convert.ToBoolean, so
                ' formatting always receives a real Boolean.
                If prop.ValueType Is GetType(Boolean) Then
                    ' Support du format 'Enable' et 'Disable' dans le cas de Boolean(s)...
                    value = Convert.ToBoolean(value)
                End If
            End If

            If value IsNot Nothing Then
                ' A non-empty format takes priority, even for enums. For example, "{0:N2}" with
                ' 3.5 gives "3.50" or "3,50", depending on the current culture.
                If String.IsNullOrEmpty(Me.m_Format) Then
                    If value.GetType().IsEnum Then
                        ' Pour tout enum, on ajoute se basant sur le 'Display Name'
                        Return EnumTools.GetEnumMemberDescription(value.GetType(), CType(value, [Enum]))
                    Else
                        Return value.ToString()
                    End If
                Else
                    Return String.Format(Me.m_Format, value)
                End If
            Else
                ' When the query yields Nothing, the result is Nothing, not an empty string.
                Return Nothing
            End If
        End Function

    End Class

    Public Class EditorTextGridColumn
        Inherits EditorGridColumn


        Public Sub New(grid As DataGridView, name As String, text As String, objectQuery As String)
            MyBase.New(grid, name, text, objectQuery)
        End Sub
        Public Sub New(grid As DataGridView, name As String, text As String, objectQuery As String, format As String)
            MyBase.New(grid, name, text, objectQuery, format)
        End Sub


        Protected Overrides Function GetDataGridViewColumn() As DataGridViewColumn
            Return New DataGridViewTextBoxColumn()
        End Function

    End Class

End Namespace
