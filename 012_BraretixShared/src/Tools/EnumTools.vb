Imports System.ComponentModel

Namespace Tools
    ''' <summary>
    ''' Provides some tools related to &lt;see cref="Enum">enumerations&lt;/see>.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class EnumTools

#Region "Constructors"

        ''' <summary>
        ''' Do not allow instance creation for this static class.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Do nothing.
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' This method inspect a &lt;see cref="Type">type&lt;/see> looking for fields which have a 
        ''' &lt;see cref="DescriptionAttribute">Description Attribute&lt;/see>.<br/>Each found fields are returned in 
        ''' a generic dictionary with the field value as key and the description attribute as value.
        ''' </summary>
        ''' <param name="enumType">The &lt;see cref="Type">type&lt;/see> to inspect.</param>
        ''' <returns>The &lt;see cref="Object">object&lt;/see> list which have a description attribute.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetEnumMembersUsingDescription(ByVal enumType As Type) As Dictionary(Of Long, String)
            ' Long.MaxValue has every bit set except the sign bit, so every member with a
            ' non-negative value passes and members with negative values are left out.
            Return GetEnumMembersUsingDescription(enumType, Long.MaxValue)
        End Function

        ''' <summary>
        ''' This method inspect a &lt;see cref="Type">type&lt;/see> looking for fields which have a 
        ''' &lt;see cref="DescriptionAttribute">Description Attribute&lt;/see>.<br/>Each found fields are returned in 
        ''' a generic dictionary with the field value as key and the description attribute as value. Optionally, you 
        ''' can provide a defined bitwise filter.
        ''' </summary>
        ''' <param name="enumType">The &lt;see cref="Type">type&lt;/see> to inspect.</param>
        ''' <returns>The &lt;see cref="Object">object&lt;/see> list which have a description attribute.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetEnumMembersUsingDescription(ByVal enumType As Type, ByVal filter As Long) _
            As Dictionary(Of Long, String)
            If enumType Is Nothing Then
                Throw New ArgumentNullException("enumType")
            End If
            If Not enumType.IsEnum Then
                Throw New ArgumentException("The enumType parameter does not represent an enumeration type.", "enumType")
            End If

            ' Declare routine variables.
            Dim enumMembers As Dictionary(Of Long, String) = New Dictionary(Of Long, String)()
            ' Only the public static fields are enum members. They are sorted by OnSortEnumFields
            ' before filtering, so members are added in MemberOrder order.
            Dim fields() As System.Reflection.FieldInfo = enumType.GetFields( _
                Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)

            ' Sort fields.
            Array.Sort(fields, AddressOf OnSortEnumFields)

            ' For each member of the enum, filter it. If the filter matchs, check for its 
            '  description attribute.
            For Each field As System.Reflection.FieldInfo In fields
                ' The boxed member converts implicitly to Long, and an unsigned 64-bit member
                ' above Long.MaxValue throws OverflowException. A member passes only when all of
                ' its bits are in the filter: with filter 6, members 0, 2, 4 and 6 pass but 1 and
                ' 3 do not. Two members sharing a value make Add throw ArgumentException.
                Dim value As Long = field.GetValue(Nothing)
                ' Filtering.
                If (filter And value) <> value Then
                    Continue For
                End If

                Dim desc As DescriptionAttribute
                Dim description As String

                ' Get the name of the field.
                If field.IsDefined(GetType(DescriptionAttribute), True) Then
                    ' IsDefined was checked first, so the array holds at least one attribute.
                    Dim attributes() As Object = field.GetCustomAttributes(GetType(DescriptionAttribute), True)

                    desc = CType(attributes(0), DescriptionAttribute)
                    description = desc.Description
                Else
                    ' The default value is the enumeration field name.
                    description = field.Name
                End If

                ' Add description associated with the value for the enumeration.
                enumMembers.Add(value, description)
            Next

            Return enumMembers
        End Function

        ''' <summary>
        ''' This method inspect a specific value from an enumType to retrieve its 
        ''' &lt;see cref="DescriptionAttribute">Description Attribute&lt;/see> value. If the attribute is not 
        ''' defined, the value is returned.
        ''' </summary>
        ''' <param name="enumType">The &lt;see cref="Type">type&lt;/see> to inspect.</param>
        ''' <param name="value">The value from the &lt;see cref="Enum">enum&lt;/see> to retrieve the description for.
        ''' </param>
        ''' <returns>The description of the value or the value if the description attribute doesn't exist.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetEnumMemberDescription(ByVal enumType As Type, ByVal value As [Enum]) As String
            If enumType Is Nothing Then
                Throw New ArgumentNullException("enumType")
            End If
            If Not enumType.IsEnum Then
                Throw New ArgumentException("The enumType parameter does not represent an enumeration type.", "enumType")
            End If

            ' Declare routine variables.
            Dim currentField As System.Reflection.FieldInfo = Nothing
            Dim fields() As System.Reflection.FieldInfo = enumType.GetFields( _
                Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)

            For Each field As System.Reflection.FieldInfo In fields
                ' Members are matched by name. A combined flags value such as "A, B", or an
                ' undefined value, matches no field and falls through to value.ToString(). The
                ' value must not be Nothing.
                If field.Name = value.ToString() Then
                    currentField = field
                End If
            Next

            If currentField IsNot Nothing Then
                ' Get the name of the field.
                If currentField.IsDefined(GetType(DescriptionAttribute), True) Then
                    Dim attributes() As Object = currentField.GetCustomAttributes(GetType(DescriptionAttribute), True)
                    Dim desc As DescriptionAttribute = CType(attributes(0), DescriptionAttribute)
                    Return desc.Description
                Else
                    ' The default value is the enumeration field name.
                    Return currentField.Name
                End If
            End If

            ' Default is to return the same value.
            Return value.ToString()
        End Function

        ''' <summary>
        ''' This method checks that an &lt;see cref="Enum">enumeration&lt;/see> value contains all flags which are 
        ''' defined in an other &lt;see cref="Enum">enumeration&lt;/see>.
        ''' </summary>
        ''' <param name="enumToCompare">The &lt;see cref="Enum">enumeration&lt;/see> that has to contain flags.</param>
        ''' <param name="flagsToBeInEnum">The &lt;see cref="Enum">enumeration&lt;/see> that defines the flags 
        ''' collection to be find.</param>
        ''' <returns>True, when the &lt;see cref="Enum">enumeration&lt;/see> value contains all defined flags. 
        ''' Otherwise, false.</returns>
        ''' <remarks></remarks>
        Public Shared Function ContainsAllFlagsOf(ByVal enumToCompare As [Enum], ByVal flagsToBeInEnum As [Enum]) _
            As Boolean
            ' Every nonzero defined value whose bits all lie inside flagsToBeInEnum must share at
            ' least one bit with enumToCompare; a zero member such as None is skipped. With A = 1,
            ' B = 2, C = 4, looking for A Or B (3) in A Or C (5) fails on B, because 2 And 5 is 0.
            Dim availableFlags As Array = [Enum].GetValues(enumToCompare.GetType())
            Dim hasFlagsValue As Long = Convert.ToInt64(enumToCompare)
            Dim flagsValueToLookFor As Long = Convert.ToInt64(flagsToBeInEnum)
            For Each currentAvailableFlagsValue As Object In availableFlags
                Dim currentAvailableFlags As Long = Convert.ToInt64(currentAvailableFlagsValue)
                If currentAvailableFlags <> 0 AndAlso (currentAvailableFlags And flagsValueToLookFor) = currentAvailableFlags Then
                    If (currentAvailableFlags And hasFlagsValue) = 0 Then
                        Return False
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Comparison for Array.Sort. Members carrying MemberOrderAttribute come first, ascending
        ''' by Order, and members without it follow, ascending by value. X = 1 with Order 5, Y = 2
        ''' with none and Z = 3 with Order 0 sort as Z, X, Y.
        ''' </summary>
        Private Shared Function OnSortEnumFields(ByVal field1 As System.Reflection.FieldInfo, _
                                                 ByVal field2 As System.Reflection.FieldInfo) As Integer
            Dim member1 As MemberOrderAttribute = Nothing
            Dim member2 As MemberOrderAttribute = Nothing

            If field1.IsDefined(GetType(MemberOrderAttribute), False) Then
                member1 = CType(field1.GetCustomAttributes(GetType(MemberOrderAttribute), False)(0), _
                                MemberOrderAttribute)
            End If
            If field2.IsDefined(GetType(MemberOrderAttribute), False) Then
                member2 = CType(field2.GetCustomAttributes(GetType(MemberOrderAttribute), False)(0), _
                                MemberOrderAttribute)
            End If

            If member1 Is Nothing AndAlso member2 Is Nothing Then
                ' Both fields belong to the same enum, so the boxed values compare through the
                ' enum's own ordering.
                Return System.Collections.Comparer.Default.Compare(field1.GetValue(Nothing), field2.GetValue(Nothing))
            ElseIf (member1 Is Nothing) Then
                Return 1
            ElseIf (member2 Is Nothing) Then
                Return -1
            End If

            Return System.Collections.Comparer.Default.Compare(member1.Order, member2.Order)
        End Function


        ''' <summary>
        ''' Gets the attributes of a given type put on the member of an enumeration holding a value.
        ''' </summary>
        ''' <returns>The attributes found; an empty array when the value names no member.</returns>
        Public Shared Function GetEnumMemberAttributes(Of T As Attribute)(ByVal enumType As Type, ByVal value As Object) As T()
            Dim memberName As String = [Enum].GetName(enumType, value)
            If memberName Is Nothing Then Return New T() {}
            Dim field As Reflection.FieldInfo = enumType.GetField(memberName)
            Return field.GetCustomAttributes(GetType(T), False).Cast(Of T)().ToArray()
        End Function

#End Region

    End Class
End Namespace
