Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ResourceViewers

    ''' <remarks>
    ''' Grid column displaying an boolean from the current device
    ''' </remarks>
    Public Class BooleanDataBoundGridColumn
        Inherits TextDataBoundGridColumn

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
            MyBase.New(name, grid, objectQuery, text, queryMode)
        End Sub

        ''' <summary>
        ''' gets the value of the column from a resourceWrapper
        ''' </summary>
        Public Overrides Function GetValue(resourceWrapper As ResourceWrapper) As Object

            Dim o As Object

            ' The query runs against the wrapper or against the bare resource, depending on
            ' DataBoundType.
            If (Me.DataBoundType = DataBoundQueryType.UseResourceWrapper) Then
                o = ObjectTools.GetObjectFromQuery(resourceWrapper, MyBase.ObjectQuery, False)
            Else
                o = ObjectTools.GetObjectFromQuery(resourceWrapper.Resource, MyBase.ObjectQuery, False)
            End If

            'KET can return 1/0 that we should parse too
            If (TypeOf o Is ObjectProperty) Then
                o = CType(o, ObjectProperty).Value
            End If

            Dim result As Boolean
            Dim numericValue As Double

            ' Null reads as False. Boolean text is tried first; failing that, any non-zero number
            ' is True. For example "1" and "2.5" give True, and "0" gives False. Anything else
            ' gives False.
            If (o Is Nothing) Then
                result = False
            ElseIf (Boolean.TryParse(CStr(o), result)) Then
                'nothing else to do
            ElseIf NumberTools.TryParseDouble(o.ToString, numericValue) Then
                result = (numericValue <> 0)
            Else
                result = False
            End If

            ' Returns the text "True" or "False" rather than a Boolean, because the inherited text
            ' column displays it.
            Return result.ToString()

        End Function

    End Class

End Namespace
