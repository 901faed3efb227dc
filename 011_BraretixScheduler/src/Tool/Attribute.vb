' Reflection helpers that read attributes from enum members, types, properties and methods, and
' build CustomAttributeBuilder objects for emitted types. The enum helpers all go through
' GetEnumMemberAttribute, which finds the enum field by member name. The display-name lookups
' create a fallback attribute from the plain name when none is declared, and ConvertToType relies
' on that to map a name or display name back to an enum value. The action and link scanners walk
' instance members and key their results by the attribute's Key, either grouping Command objects
' or pairing each property with its LinkAttribute. Apart from the shared logger, the class keeps
' no state, so the calls can be made in any order.
Imports NLog
Imports System.Reflection.Emit
Imports Braretix.Scheduler.Tool.Generic
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes


Namespace Tool
    Friend NotInheritable Class Attribute

        ''' <summary>
        ''' Shared NLog logger taken from the Model logger name.
        ''' </summary>
        Protected Shared Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

        ''' <summary>
        ''' Binds DefaultValueAttribute's four-argument constructor (String, Integer, String,
        ''' Boolean) to the item's name, numeric value, display name and default flag. The argument
        ''' array must match that parameter order exactly, or CustomAttributeBuilder rejects it.
        ''' </summary>
        Friend Shared Function GetDisplayNameAttributeBuilder(ByVal value As EnumEditorItem) As CustomAttributeBuilder
            Dim ci As System.Reflection.ConstructorInfo =
                   GetType(DefaultValueAttribute).GetConstructor(New System.Type() {GetType(String), GetType(Integer), GetType(String), GetType(Boolean)})
            Return New CustomAttributeBuilder(ci, New Object() {value.Name, value.NumericValue, value.DisplayName, value.Default})
        End Function

        ''' <summary>
        '''     Method used to have the DisplayName attributes in construction state without the value in the constructor.
        ''' </summary>
        Friend Shared Function GetDisplayNameAttributeBuilder(ByVal name As String, ByVal displayName As String) As CustomAttributeBuilder
            Dim ci As System.Reflection.ConstructorInfo =
                   GetType(DisplayNameAttribute).GetConstructor(New System.Type() {GetType(String), GetType(Integer), GetType(String)})
            ' -1 fills the numeric slot, because no enum value exists at this point.
            Return New CustomAttributeBuilder(ci, New Object() {name, -1, displayName})
        End Function

        ''' <summary>
        ''' Only the first property whose type full name equals typevalue's is considered. It
        ''' returns that property's System.ComponentModel display name if one is set, and otherwise
        ''' the property name, even if a later property of the same type carries a display name. If
        ''' no property matches, the result is String.Empty.
        ''' </summary>
        Public Shared Function GetPropertyDisplayName(ByVal value As Object, ByVal typevalue As Type) As String
            For Each pi As Reflection.PropertyInfo In value.GetType.GetProperties()
                If pi.PropertyType.FullName.Equals(typevalue.FullName) Then
                    Dim dpn As System.ComponentModel.DisplayNameAttribute = GetDisplayNameAttribute(value, pi.Name)
                    If dpn IsNot Nothing AndAlso Not String.IsNullOrEmpty(dpn.DisplayName) Then
                        Return dpn.DisplayName
                    End If
                    Return pi.Name
                End If
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Uses the project's DisplayNameAttribute (name, number, display name), not the
        ''' System.ComponentModel one used further down.
        ''' </summary>
        Public Shared Function GetDisplayNameAttribute(ByVal value As System.Enum) As DisplayNameAttribute
            Dim attribute As DisplayNameAttribute = GetEnumMemberAttribute(Of DisplayNameAttribute)(value)
            If attribute Is Nothing Then
                attribute = New DisplayNameAttribute(value.ToString(), CInt(Convert.ToDouble(value)), value.ToString())
            End If
            Return attribute
        End Function

        ''' <summary>
        '''     Return all the attribute of typeparameter T of Y.
        ''' </summary>
        ''' <typeparam name="T">Type of attributes return</typeparam>
        ''' <typeparam name="U">SortingValue, it should be a convertible value.</typeparam>
        ''' <typeparam name="Y">Type to get sorted.</typeparam>
        ''' <param name="sortingName">Property name used to sort values, U should contain the type of the property</param>
        ''' <param name="exceptionName">Property name used ot retrieve the values to not add to the collection</param>
        ''' <param name="execeptionValue">Values to except for the exception,property of exceptionName</param>
        Public Shared Function GetSortedAttributes(Of T As System.Attribute, U, Y)(ByVal sortingName As String, ByVal exceptionName As String,
                                                                                   ByVal execeptionValue As Object) As List(Of T)
            ' The SortedList orders the remaining attributes ascending by their sorting property.
            ' Its Add throws if two members share a sorting value.
            Dim sortedList As New SortedList(Of U, T)
            Dim returnedList As New List(Of T)
            Dim valueType As Type = GetType(T)

            ' Members whose exceptionName property equals execeptionValue go straight into the
            ' result in enum declaration order, so they always come before the sorted ones. For
            ' example, with sorting values 2 and 1 and one excepted member, the result is:
            ' excepted, 1, 2.
            For Each value As Y In System.[Enum].GetValues(GetType(Y))
                Dim attrValue As T = GetEnumMemberAttribute(Of T)(value)
                If valueType.InvokeMember(exceptionName, Reflection.BindingFlags.GetProperty, Nothing, attrValue, Nothing).Equals(execeptionValue) Then
                    returnedList.Add(attrValue)
                Else
                    ' Reads the sorting property by late binding. The Object result is converted
                    ' to U implicitly, so U must match the property's type.
                    Dim am As U = valueType.InvokeMember(sortingName, Reflection.BindingFlags.GetProperty, Nothing, attrValue, Nothing)
                    sortedList.Add(am, attrValue)
                End If
            Next

            For Each kv As T In sortedList.Values
                returnedList.Add(kv)
            Next
            Return returnedList
        End Function

        Public Shared Function GetAttributes(Of T As System.Attribute, Y)() As List(Of T)
            Dim result As New List(Of T)
            Dim valueType As Type = GetType(T)

            ' Produces one entry per enum member in declaration order, and an entry is Nothing
            ' when that member lacks a T attribute.
            For Each value As Y In System.[Enum].GetValues(GetType(Y))
                result.Add(GetEnumMemberAttribute(Of T)(value))
            Next
            Return result
        End Function

        Public Shared Function GetEnumMemberAttribute(Of T As System.Attribute)(ByVal value As Object) As T
            ' ToString gives the member name for a defined value. For a number that names no
            ' member, ToString returns the digits, so GetField finds nothing and the method
            ' returns Nothing.
            Dim field As System.Reflection.FieldInfo = value.GetType.GetField(value.ToString)
            If field Is Nothing Then Return Nothing
            Return TryCast(System.Attribute.GetCustomAttribute(field, GetType(T)), T)
        End Function

        Public Shared Function GetTypeDisplayNameAttribute(ByVal typevalue As Type) As DisplayNameAttribute
            ' Only attributes declared on the type itself are read (inherit is False). The
            ' fallback uses the type name for both names and -1 as the number.
            Dim attributes() As DisplayNameAttribute = typevalue.GetCustomAttributes(GetType(DisplayNameAttribute), False)
            If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                Return attributes(0)
            End If
            Return New DisplayNameAttribute(typevalue.Name, -1, typevalue.Name)
        End Function

        Public Shared Function GetDisplayNameAttribute(ByVal value As Object, ByVal propertyName As String) As System.ComponentModel.DisplayNameAttribute
            ' Looks up a public property by name. If no such property exists, the result is
            ' Nothing rather than an exception.
            Dim attributeProp As Reflection.PropertyInfo = value.GetType.GetProperty(propertyName)
            If attributeProp Is Nothing Then Return Nothing
            Return TryCast(System.Attribute.GetCustomAttribute(attributeProp, GetType(System.ComponentModel.DisplayNameAttribute)), System.ComponentModel.DisplayNameAttribute)
        End Function

        Public Shared Function GetMethodAttribute(Of T As System.Attribute)(typeValue As Type, name As String) As T
            ' Scans public methods only. The first method with this name that has any attributes
            ' decides the result: its first attribute is returned cast to T, or Nothing if it is
            ' not a T, and later overloads are never checked.
            For Each method As System.Reflection.MethodInfo In typeValue.GetMethods()

                If method.Name.Equals(name) Then

                    Dim attributes() As System.Attribute = method.GetCustomAttributes(False)
                    If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                        Return TryCast(attributes(0), T)
                    End If
                End If
            Next
            Return Nothing
        End Function

        Public Shared Sub FillActionCollection(ByVal value As Object, ByVal items As Dictionary(Of String, List(Of Command)))
            ' Only non-public instance methods are scanned, so public methods marked with
            ' ActionAttribute are ignored.
            Const attributeFlags As System.Reflection.BindingFlags =
                                           Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim methodsInfo() As System.Reflection.MethodInfo = value.GetType.GetMethods(attributeFlags)

            For Each methodInfo As System.Reflection.MethodInfo In methodsInfo
                For Each behavior As Object In methodInfo.GetCustomAttributes(False)
                    Dim actionAttribute As ActionAttribute = TryCast(behavior, ActionAttribute)
                    If actionAttribute IsNot Nothing Then
                        ' Appends to the caller's dictionary, creating the list for a new key.
                        ' Existing entries are kept, so calling this twice for the same object
                        ' duplicates its commands.
                        If Not items.ContainsKey(actionAttribute.Key) Then
                            items.Add(actionAttribute.Key, New List(Of Command))
                        End If
                        ' A method with several ActionAttributes contributes one Command per
                        ' attribute, each bound to the instance that was passed in.
                        items(actionAttribute.Key).Add(New Command(value, methodInfo, actionAttribute.Key, actionAttribute))
                    End If
                Next
            Next
        End Sub

        Public Shared Function FillAttributeAndPropertyInfo(ByVal typeValue As System.Type) As Dictionary(Of String, Couple(Of Reflection.PropertyInfo, LinkAttribute))
            Dim values As New Dictionary(Of String, Couple(Of Reflection.PropertyInfo, LinkAttribute))
            ' Both public and non-public instance properties are included, and shared properties
            ' are skipped.
            Dim attributeFlags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic

            Dim properties() As Reflection.PropertyInfo = typeValue.GetProperties(attributeFlags)

            For Each propertyInfo As Reflection.PropertyInfo In properties
                For Each attribute As Object In propertyInfo.GetCustomAttributes(False)
                    Dim linkAttr As LinkAttribute = TryCast(attribute, LinkAttribute)
                    If linkAttr IsNot Nothing Then
                        ' Dictionary.Add throws if two properties carry LinkAttributes with the
                        ' same Key.
                        values.Add(linkAttr.Key, New Couple(Of Reflection.PropertyInfo, LinkAttribute)(propertyInfo, linkAttr))
                    End If
                Next
            Next

            Return values
        End Function

        ''' <summary>
        ''' Uses the same property scan as FillAttributeAndPropertyInfo but stops at the first
        ''' case-sensitive key match. It returns Nothing if no property matches.
        ''' </summary>
        Public Shared Function GetPropertyInfoByLinkAttributeKey(ByVal key As String, ByVal typeValue As System.Type) As Reflection.PropertyInfo
            Dim attributeFlags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic

            Dim properties() As Reflection.PropertyInfo = typeValue.GetProperties(attributeFlags)

            For Each propertyInfo As Reflection.PropertyInfo In properties
                For Each attribute As Object In propertyInfo.GetCustomAttributes(False)
                    Dim linkAttr As LinkAttribute = TryCast(attribute, LinkAttribute)
                    If linkAttr IsNot Nothing AndAlso linkAttr.Key.Equals(key) Then
                        Return propertyInfo
                    End If
                Next
            Next

            Return Nothing
        End Function

        Public Shared Function ConvertToType(ByVal value As String, ByVal type As System.Type) As Object

            If type.IsEnum Then
                ' For each enum member, the member name is tested before the display name. When a
                ' display name equals another member's name, the earlier member in declaration
                ' order wins. If nothing matches, the result is Nothing.
                For Each e As System.Enum In System.[Enum].GetValues(type)
                    If e.ToString.Equals(value) Then
                        Return e
                    End If
                    ' GetDisplayNameAttribute never returns Nothing, so members without an
                    ' attribute are compared by their name a second time.
                    If GetDisplayNameAttribute(e).DisplayName.Equals(value) Then
                        Return e
                    End If
                Next
            Else
                ' Uses the current culture, so "1.5" converts to 1.5 as a Double only where the
                ' decimal separator is a dot. A string that cannot be converted throws.
                Return Convert.ChangeType(value, type)
            End If

            Return Nothing
        End Function

        Public Shared Function GetTypeToolAttribute(ByVal value As System.Type) As ToolAttribute
            ' Already filtered to ToolAttribute and not inherited, so the first entry is returned,
            ' or Nothing when the type has none.
            For Each attr As Object In value.GetCustomAttributes(GetType(ToolAttribute), False)
                If TypeOf attr Is ToolAttribute Then
                    Return attr
                End If
            Next
            Return Nothing
        End Function

    End Class
End Namespace
