Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Base class used to identify a change.
    ''' </summary>
    Public MustInherit Class ChangeIdentifier

        ''' <summary>
        ''' Checks if this instance is equal to the given identifier.
        ''' </summary>
        ''' <param name="otherIdentifier">The identifier to compare to the current instance.</param>
        Public MustOverride Function IsEqual(ByVal otherIdentifier As ChangeIdentifier) As Boolean

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Compares two identifiers (supports nullability too).
        ''' </summary>
        ''' <param name="identifier1">First identifier (can be null).</param>
        ''' <param name="identifier2">Second identifier (can be null).</param>
        Public Shared Function AreEqual(ByVal identifier1 As ChangeIdentifier, _
                                        ByVal identifier2 As ChangeIdentifier) As Boolean
            ' Nulls are settled here, so IsEqual is only called on two non-null identifiers. The
            ' result is symmetric only if each IsEqual override is.
            If identifier1 Is Nothing AndAlso _
               identifier2 Is Nothing Then
                ' Do not want null = null to result in an exception here.
                Return True
            ElseIf (identifier1 Is Nothing) <> _
                   (identifier2 Is Nothing) Then
                ' If one of the identifier is null but not the other
                ' one then they cannot be equal.
                Return False
            Else
                ' The above tests did not fail, so we can safely compare the identifiers.
                Return identifier1.IsEqual(identifier2)
            End If
        End Function

    End Class
End Namespace
