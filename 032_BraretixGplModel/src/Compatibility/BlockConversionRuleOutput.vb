Namespace Compatibility

    ''' <summary>
    ''' Holds one BlockConversionChangeInfo per converted block, in conversion order, so later rules
    ''' can map old blocks to their replacements.
    ''' </summary>
    Public Class BlockConversionRuleOutput
        Inherits ConversionRuleOutput

        Implements IObjectPairsProvider

        Private m_Changes As New List(Of BlockConversionChangeInfo)
        ''' <summary>
        ''' Gets the changes done by this ConversionRule's execution.
        ''' </summary>
        Public ReadOnly Property Changes As List(Of BlockConversionChangeInfo)
            Get
                Return m_Changes
            End Get
        End Property

        ''' <summary>
        ''' Creates a new ConversionRuleOutput instance.
        ''' </summary>
        Public Sub New(ByVal rule As ProjectConversionRule)
            MyBase.New(rule)
        End Sub

        ''' <summary>
        ''' Creates a new ConversionRuleOutput instance.
        ''' </summary>
        Public Sub New(ByVal rule As ProjectConversionRule, ByVal parentRuleOutput As ConversionRuleOutput)
            MyBase.New(rule, parentRuleOutput)
        End Sub

        ''' <summary>
        ''' Gets a list of all old/new objects in pair.
        ''' </summary>
        Public Function GetObjectPairs() As List(Of KeyValuePair(Of Object, Object)) Implements IObjectPairsProvider.GetObjectPairs
            ' Builds a fresh list on each call, in the same order as Changes. The list is empty
            ' when nothing was converted.
            Dim pairs As New List(Of KeyValuePair(Of Object, Object))

            For Each changeInfo As BlockConversionChangeInfo In m_Changes
                pairs.Add(New KeyValuePair(Of Object, Object)(changeInfo.OldBlock, changeInfo.NewBlock))
            Next

            Return pairs
        End Function
    End Class

End Namespace
