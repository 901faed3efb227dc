Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ResourceViewers

    ''' <remarks>
    ''' Grid column displaying a boolean from the current device with a checkbox
    ''' </remarks>
    Public Class CheckBoxDataBoundGridColumn
        Inherits CheckBoxGridColumn

        Private m_ObjectQuery As String

        ''' <summary>
        ''' By default the query runs against the resource itself, not against the wrapper.
        ''' </summary>
        Private m_DataBoundType As DataBoundQueryType = DataBoundQueryType.UseResource

        ''' <summary>
        ''' Get/set the object query
        ''' </summary>
        Public Property ObjectQuery As String
            Get
                Return m_ObjectQuery
            End Get
            Set(value As String)
                m_ObjectQuery = value
            End Set
        End Property

        ''' <summary>
        ''' Get/set the data bound type
        ''' </summary>
        Public Property DataBoundType As DataBoundQueryType
            Get
                Return m_DataBoundType
            End Get
            Set(value As DataBoundQueryType)
                m_DataBoundType = value
            End Set
        End Property

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String)
            Me.New(name, grid, objectQuery, name)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String)
            MyBase.New(name, grid, text)
            Me.m_ObjectQuery = objectQuery
            ' Read-only by default. Callers must clear ReadOnly before the grid can write through
            ' SetValue.
            MyBase.ReadOnly = True
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            Dim o As Object
            If (Me.DataBoundType = DataBoundQueryType.UseResourceWrapper) Then
                o = ObjectTools.GetObjectFromQuery(resourceWrapper, Me.m_ObjectQuery, False)
            Else
                o = ObjectTools.GetObjectFromQuery(resourceWrapper.Resource, Me.m_ObjectQuery, False)
            End If

            If TypeOf o Is ObjectProperty Then
                o = CType(o, ObjectProperty).Value
            End If

            ' Null leaves the box unchecked. Only text that parses as a Boolean checks it, so a
            ' numeric 1 stays unchecked here, unlike in BooleanDataBoundGridColumn.
            If o Is Nothing Then
                Return False
            End If

            Dim value As Boolean = False
            Boolean.TryParse(o.ToString, value)

            Return value
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)
            ' Writes query the same target as reads, according to DataBoundType.
            Dim o As Object = ObjectTools.GetObjectFromQuery(If(Me.DataBoundType = DataBoundQueryType.UseResourceWrapper, CObj(resourceWrapper), resourceWrapper.Resource), Me.m_ObjectQuery, False)

            ' If the query does not yield an ObjectProperty, nothing is written.
            If Not TypeOf (o) Is ObjectProperty Then
                Return
            End If

            ' Null and unparseable values are both stored as False.
            If value Is Nothing Then
                CType(o, ObjectProperty).Value = False
            Else
                Dim parsedValue As Boolean = False
                Boolean.TryParse(value.ToString, parsedValue)
                CType(o, ObjectProperty).Value = parsedValue
            End If
        End Sub

    End Class

End Namespace
