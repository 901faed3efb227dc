Namespace Tools
    ''' <summary>
    ''' A class providing alternate representations of objects expressed in their natural representations.
    ''' </summary>
    ''' <remarks>Usually used in context of enumerated types.
    ''' <example>RepresentationMap.SetRepresentation(CInt(MyNaturalEnum.MyEnumMember).ToString(), "AlternateRepresentation")</example>
    ''' <example>If CInt(MyNaturalEnum.MyEnumMember).ToString() = RepresentationMap.GetNativeRepresentation("AlternateRepresentation") Then</example></remarks>
    Public Class RepresentationMap
        ''' <summary>
        ''' Keyed by native representation, so each native has one alternate. Several natives may
        ''' share the same alternate.
        ''' </summary>
        Private m_Representations As New Dictionary(Of String, String)

        ''' <summary>
        ''' Sets the alternate representation for a given representation in its native language.
        ''' </summary>
        ''' <param name="native">An object expressed in its <paramref name="native"/> representation (in its native language).</param>
        ''' <param name="alternate">An object expressed in an alternate representation (in a different, usually simpler language).</param>
        ''' <remarks>Usually used in context of enumerated types.
        ''' <example>RepresentationMap.SetRepresentation(CInt(MyNaturalEnum.MyEnumMember).ToString(), "AlternateRepresentation")</example></remarks>
        Public Sub SetRepresentation(ByVal [native] As String, ByVal [alternate] As String)
            ' Setting an existing native replaces its alternate. A Nothing native throws
            ' ArgumentNullException.
            m_Representations([native]) = [alternate]
        End Sub

        ''' <summary>
        ''' Gets the <paramref name="alternate"/> representation of a given representation's <paramref name="native"/> language representation.
        ''' </summary>
        ''' <param name="native">An object expressed in its <paramref name="native"/> representation (in its native language).</param>
        ''' <returns>The <paramref name="native"/> representation's <paramref name="alternate"/> representation. If no <paramref name="alternate"/> representation is set for <paramref name="native"/>, this method returns <paramref name="native"/>.</returns>
        ''' <remarks>Usually used in context of enumerated types.
        ''' <example>RepresentationMap.GetAlternateRepresentation(CInt(MyNaturalEnum.MyEnumMember).ToString())</example>
        ''' Serialization and other cases where default behaviour is desired.
        ''' <example>RepresentationMap.GetAlternateRepresentation("Yes") = "Yes"</example></remarks>
        Public Function GetAlternateRepresentation(ByVal [native] As String) As String
            Dim value As String = String.Empty

            ' TryGetValue sets value to Nothing when the key is absent. A Nothing native throws
            ' ArgumentNullException.
            m_Representations.TryGetValue(native, value)

            ' An alternate stored as an empty string counts as unset, and the native is returned
            ' instead.
            If Not String.IsNullOrEmpty(value) Then
                Return value
            End If

            Return native
        End Function

        ''' <summary>
        ''' Gets the <paramref name="native"/> representation of a given representation's <paramref name="alternate"/> language representation.
        ''' </summary>
        ''' <param name="alternate">An object expressed in an <paramref name="alternate"/> representation (in a different, usually simpler language).</param>
        ''' <returns>The <paramref name="alternate"/> representation's <paramref name="native"/> representation. If no <paramref name="native"/> representation exists for <paramref name="alternate"/>, this method returns <paramref name="alternate"/>.</returns>
        ''' <remarks>Usually used in context of enumerated types.
        ''' <example>RepresentationMap.GetNativeRepresentation("AlternateRepresentation")</example></remarks>
        Public Function GetNativeRepresentation(ByVal [alternate] As String) As String
            ' This is a linear reverse search with an ordinal, case-sensitive match. If several
            ' natives share the alternate, the one found depends on dictionary enumeration order.
            ' When nothing matches, Key is Nothing.
            Dim [native] As String = m_Representations.FirstOrDefault(Function(e) String.Equals(e.Value, [alternate])).Key

            If Not String.IsNullOrEmpty([native]) Then
                Return [native]
            End If

            Return [alternate]
        End Function
    End Class
End Namespace
