' Keeps parameters in list order and adds lookups by name over the entries that carry one; entries
' with no name are skipped by every lookup. The indexer and HasParameterNamed compare names
' ignoring case under the invariant culture. GetParameterNamed and GetParametersNamed use the
' comparison the caller gives.
Namespace Tools

    Public Class ParameterInfoCollection
        Inherits List(Of IParameterInfo)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Returns True when at least one named parameter matches, so a duplicated name still
        ''' counts as present.
        ''' </summary>
        Public Function HasParameterNamed(ByVal name As String) As Boolean
            Return Me.OfType(Of INamedParameterInfo).FirstOrDefault(Function(o) String.Equals(o.Name, name, StringComparison.InvariantCultureIgnoreCase)) IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing when no named parameter matches. When names repeat, the first one in
        ''' list order wins.
        ''' </summary>
        Public Default Property Parameter(ByVal name As String) As INamedParameterInfo
            Get
                Return Me.GetParameterNamed(name, StringComparison.InvariantCultureIgnoreCase)
            End Get
            Set(value As INamedParameterInfo)
                ' The setter looks up value.Name, not the indexer's name argument. It only
                ' replaces the first existing match in place; when nothing matches, the list stays
                ' unchanged and nothing is added.
                Dim nargIndex As Integer
                Dim nparam As INamedParameterInfo
                nparam = Me.GetParameterNamed(value.Name, StringComparison.InvariantCultureIgnoreCase)
                If (Not nparam Is Nothing) Then
                    nargIndex = Me.IndexOf(nparam)
                    If (nargIndex <> (-1)) Then
                        Me.Item(nargIndex) = value
                    End If
                End If
            End Set
        End Property

        Public Function GetParameterNamed(ByVal name As String,
                                                                   ByVal comparaisonType As System.StringComparison) As INamedParameterInfo
            Return Me.OfType(Of INamedParameterInfo).FirstOrDefault(Function(param) String.Equals(param.Name, name, comparaisonType))
        End Function

        ''' <summary>
        ''' Where runs lazily, so the result shows the list as it is when enumerated. It yields
        ''' every duplicate in list order.
        ''' </summary>
        Public Function GetParametersNamed(ByVal name As String,
                                                                    ByVal comparaisonType As System.StringComparison) As IEnumerable(Of INamedParameterInfo)
            Return Me.OfType(Of INamedParameterInfo).Where(Function(param) String.Equals(param.Name, name, comparaisonType))
        End Function

    End Class

End Namespace
