Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data

Namespace UIPlatforms.ResourceViewers

    ''' <remarks>
    ''' Grid column displaying a text from the current device
    ''' Column is readonly
    ''' </remarks>
    Public Class TextDataBoundGridColumn
        Inherits TextGridColumn

        Private m_ObjectQuery As String

        Private m_DataBoundType As DataBoundQueryType = DataBoundQueryType.UseResource

        ''' <summary>
        ''' When False, any exception from evaluating the query is swallowed and TextOnInvalidQuery
        ''' is shown instead.
        ''' </summary>
        Private m_ThrowOnInvalidQuery As Boolean

        ''' <summary>
        ''' Stays Nothing unless the seven-argument constructor sets it.
        ''' </summary>
        Private m_TextOnInvalidQuery As String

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

        Public Property ThrowOnInvalidQuery As Boolean
            Get
                Return Me.m_ThrowOnInvalidQuery
            End Get
            Set(value As Boolean)
                Me.m_ThrowOnInvalidQuery = value
            End Set
        End Property

        Public Property TextOnInvalidQuery As String
            Get
                Return Me.m_TextOnInvalidQuery
            End Get
            Set(value As String)
                Me.m_TextOnInvalidQuery = value
            End Set
        End Property

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String)
            ' The name doubles as the header text.
            Me.New(name, grid, objectQuery, name)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String)
            Me.New(name, grid, objectQuery, text, DataBoundQueryType.UseResource)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, queryMode As DataBoundQueryType)
            MyBase.New(name, grid, text)

            Me.m_ObjectQuery = objectQuery

            'this will automatically update the column
            MyBase.RefreshOnPropertyChange = True
            'let's ensure that the data bound column will not be edited
            MyBase.ReadOnly = True

            ' ReadOnly can only be set after MyBase.New, because its setter writes to the grid
            ' column that the base constructor creates.
            DataBoundType = queryMode
        End Sub


        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, queryMode As DataBoundQueryType, throwOnInvalidQuery As Boolean, textOnInvalidQuery As String)
            ' Repeats the other constructor's set-up. Any change to either constructor must be
            ' mirrored in the other.
            MyBase.New(name, grid, text)

            Me.m_ObjectQuery = objectQuery

            Me.m_ThrowOnInvalidQuery = throwOnInvalidQuery
            Me.m_TextOnInvalidQuery = textOnInvalidQuery

            'this will automatically update the column
            MyBase.RefreshOnPropertyChange = True
            'let's ensure that the data bound column will not be edited
            MyBase.ReadOnly = True

            DataBoundType = queryMode
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object
            Dim o As Object
            Try
                If (Me.DataBoundType = DataBoundQueryType.UseResourceWrapper) Then
                    o = ObjectTools.GetObjectFromQuery(resourceWrapper, Me.m_ObjectQuery, False)
                Else
                    o = ObjectTools.GetObjectFromQuery(resourceWrapper.Resource, Me.m_ObjectQuery, False)
                End If
            Catch e As Exception When Not Me.m_ThrowOnInvalidQuery
                Return Me.m_TextOnInvalidQuery
            End Try

            ' Display precedence is a DisplayValueProviderAttribute, then the formatted value of a
            ' property with units, then the raw value. A result that is not an ObjectProperty is
            ' formatted as it stands.
            If (TypeOf (o) Is ObjectProperty) Then
                If CType(o, ObjectProperty).HasAttribute(Of DisplayValueProviderAttribute)() Then
                    o = CType(o, ObjectProperty).GetAttribute(Of DisplayValueProviderAttribute)().GetDisplayValue(CType(o, ObjectProperty))
                ElseIf (TypeOf o Is IPropertyWithUnits) Then
                    ' Else if object is a property with units, we use its formatted value
                    o = CType(o, IPropertyWithUnits).FormattedValue
                Else
                    o = CType(o, ObjectProperty).Value
                End If

            End If

            Return Me.GetFormattedText(resourceWrapper, o)
        End Function

        ''' <summary>
        ''' Gets the formatted text
        ''' </summary>
        Protected Overridable Function GetFormattedText(resourceWrapper As ResourceWrapper, boundObject As Object) As Object
            ' Null becomes an empty string. NaN goes through PortFormat with -1. Other floating
            ' values use ToString in the current culture. Enums show their member description.
            If boundObject Is Nothing Then
                Return String.Empty
            ElseIf TypeOf boundObject Is Double OrElse TypeOf boundObject Is Single Then
                If Double.IsNaN(CDbl(boundObject)) Then
                    Return PortFormat.GetFormattedSingle(CSng(boundObject), -1)
                Else
                    Return boundObject.ToString
                End If
            ElseIf boundObject.GetType.IsEnum Then
                Return EnumTools.GetEnumMemberDescription(boundObject.GetType, CType(boundObject, [Enum]))
            End If
            Return boundObject.ToString
        End Function

        ''' <summary>
        ''' Sets the value of the column in the management objects
        ''' </summary>
        Public Overrides Sub SetValue(resourceWrapper As ResourceWrapper, value As Object)
            ' Writes always query the resource, whatever DataBoundType is set to. Query exceptions
            ' are not caught here, and the value is assigned without conversion.
            Dim o As Object = ObjectTools.GetObjectFromQuery(resourceWrapper.Resource, Me.m_ObjectQuery, False)
            If Not TypeOf (o) Is ObjectProperty Then
                Return
            End If
            CType(o, ObjectProperty).Value = value
        End Sub

    End Class

End Namespace
