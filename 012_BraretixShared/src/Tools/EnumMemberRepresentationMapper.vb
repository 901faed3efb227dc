Namespace Tools
    ''' <summary>
    ''' Provides a way to map enumeration values with specified representations (equal or different).
    ''' </summary>
    Public Class EnumMemberRepresentationMapper
        ''' <summary>
        ''' Holds one RepresentationMap per enum type. A map is created on the first AddToMap call
        ''' for that type.
        ''' </summary>
        Private m_TypeMaps As New Dictionary(Of Type, RepresentationMap)

        ''' <summary>
        ''' Adds an <paramref name="enumMember"/> with an alternate representation to the representation map.
        ''' </summary>
        ''' <typeparam name="T">The type representing the enumerated Type of <paramref name="enumMember"/>.</typeparam>
        ''' <param name="enumMember">A value of an enumerated Type.</param>
        ''' <param name="alternateRepresentation">The alternate representation of <paramref name="enumMember"/>.</param>
        Public Sub AddToMap(Of T)(ByVal enumMember As T, ByVal alternateRepresentation As String)
            Dim enumType As Type = GetType(T)

            If enumType Is Nothing Then
                Throw New ArgumentNullException("enumType")
            End If

            ' T has no constraint, so the enum check can only happen at run time.
            If Not enumType.IsEnum Then
                Throw New ArgumentException($"The {"enumType"} parameter '{enumType}' does not represent an enumeration type.", "enumType")
            End If

            If String.IsNullOrEmpty(alternateRepresentation) Then
                Throw New ArgumentException($"The {"alternateRepresentation"} cannot be Empty or Nothing.", "alternateRepresentation")
            End If

            ' The key is the enum's ToString output: the member name, or the number when the value
            ' is not defined. RepresentationMap lookups must use that same form.
            AddToMap(enumType, enumMember.ToString, alternateRepresentation)
        End Sub

        Private Sub AddToMap(ByVal enumType As Type, ByVal enumMember As String, ByVal alternateRepresentation As String)
            If Not m_TypeMaps.ContainsKey(enumType) Then
                m_TypeMaps.Add(enumType, New RepresentationMap)
            End If

            ' Adding the same member again replaces its earlier alternate.
            m_TypeMaps(enumType).SetRepresentation(enumMember, alternateRepresentation)
        End Sub

        ''' <summary>
        ''' Gets the <see cref="RepresentationMap"/> associated with the supplied <paramref name="enumType"/>.
        ''' </summary>
        ''' <param name="enumType">The enumeration type whose <see cref="RepresentationMap"/> is requested.</param>
        ''' <returns>The <see cref="RepresentationMap"/> associated with <paramref name="enumType"/>.</returns>
        Public Function GetMap(ByVal enumType As Type) As RepresentationMap
            ' Returns Nothing for a type that was never added, so callers must check for it.
            If m_TypeMaps.ContainsKey(enumType) Then
                Return Me.m_TypeMaps(enumType)
            Else
                Return Nothing
            End If
        End Function
    End Class
End Namespace
