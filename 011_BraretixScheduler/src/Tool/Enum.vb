' Keeps a process-wide, name-keyed registry of enum types and helpers that build, look up, compare
' and display them. The registry is filled lazily on first use with a generated two-member Boolean
' enum plus the public enums of the executing assembly. Enums built at run time from
' EnumEditorList items are added through UpdateEnumeration, SetDefaultEnum or the Item property.
' Each generated literal and the generated type itself carry display-name attributes, which the
' lookup, comparison and combo-filling helpers read back. The combo helpers turn enum members into
' EnumEditorItem entries and then select a default entry by numeric value or by name.
Imports System.Reflection
Imports System.Reflection.Emit
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.Utils
Imports Braretix.Shared.Tools
Imports NLog

Namespace Tool
    Friend NotInheritable Class [Enum]

        Protected Shared Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

        ''' <summary>
        ''' Backing store for the registry, left Nothing until the Enums property first loads it.
        ''' CreateEnumerationType reads this field directly, so while LoadEnums is still running it
        ''' sees Nothing and skips the type-name uniqueness check.
        ''' </summary>
        Private Shared m_Enums As Dictionary(Of String, Type)

        ''' <summary>
        ''' Lazily runs LoadEnums once. After Clear the dictionary is empty but not Nothing, so
        ''' LoadEnums is not run again.
        ''' </summary>
        Private Shared ReadOnly Property Enums As Dictionary(Of String, Type)
            Get
                If m_Enums Is Nothing Then
                    m_Enums = LoadEnums()
                End If
                Return m_Enums
            End Get
        End Property

        ''' <summary>
        ''' Unlike Exist and GetValueTypeByName, this creates the "Occupancy" enum from the
        ''' platform's occupancy list and the Boolean enum on first request. Any other missing name
        ''' makes the final dictionary read throw KeyNotFoundException.
        ''' </summary>
        Public Shared ReadOnly Property Item(name As String) As Type
            Get
                If Not Enums.ContainsKey(name) Then

                    Select Case name
                        Case "Occupancy"
                            Enums.Add(name, CreateEnumerationType(name, name, SchedulerApplication.Instance.PlatForm.GetOccupancyList))
                        Case GetType(Boolean).Name
                            Enums.Add(name, CreateBooleanEnum())
                    End Select
                End If

                Return Enums(name)
            End Get
        End Property

        ''' <summary>
        ''' Matches on Type.Name rather than on the type reference, and removes only the first
        ''' matching entry.
        ''' </summary>
        Public Shared Sub RemoveType(value As Type)
            Dim val As String = String.Empty
            For Each key As String In Enums.Keys
                If Enums(key).Name = value.Name Then
                    ' Leaving right after Remove keeps the loop from advancing over a dictionary
                    ' that was just changed, which would throw.
                    Enums.Remove(key)
                    Exit Sub
                End If
            Next
        End Sub


        ''' <summary>
        ''' Registers "Occupancy" from the given items only when it is not already present. An
        ''' existing entry is kept, and the Item property then never needs the platform list.
        ''' </summary>
        Public Shared Sub SetDefaultEnum(items As EnumEditorList)
            If Not Enums.ContainsKey("Occupancy") Then
                Enums.Add("Occupancy", CreateEnumerationType("Occupancy", "Occupancy", items))
            End If

        End Sub

        Public Shared Sub PrintEnum(value As Type, logger As Logger)
        End Sub

        ''' <summary>
        ''' Empties the registry without resetting it to Nothing, so the executing-assembly enums
        ''' are not reloaded afterwards. Boolean and "Occupancy" can still be recreated on demand
        ''' through Item.
        ''' </summary>
        Public Shared Sub Clear()
            Enums.Clear()
        End Sub

        Public Shared Function Exist(value As String) As Boolean
            Return Enums.ContainsKey(value)
        End Function

        ''' <summary>
        ''' True when the list and the enum hold the same set of "DisplayName:NumericValue" pairs,
        ''' ignoring order and duplicates. For example, list {False:0, True:1} matches an enum whose
        ''' members carry exactly those two pairs. An enum with only False:0 fails the final count
        ''' check.
        ''' </summary>
        Public Shared Function IsSameEnum(list As EnumEditorList, typevalue As Type) As Boolean
            Dim enumlist As New List(Of String)

            Dim typelist As New List(Of String)

            For Each item As EnumEditorItem In list
                If Not enumlist.Contains(item.DisplayName + ":" + CType(item.NumericValue, String)) Then
                    enumlist.Add(item.DisplayName + ":" + CType(item.NumericValue, String))
                End If

            Next

            For Each item As System.Enum In System.Enum.GetValues(typevalue)
                Dim displayAttribute As DisplayNameAttribute = Attribute.GetDisplayNameAttribute(item)
                Dim name As String = displayAttribute.DisplayName + ":" + CType(displayAttribute.NumericValue, String)
                ' Any enum member missing from the list settles the answer at once. The final
                ' count check then catches list entries that no member covers.
                If Not enumlist.Contains(name) Then Return False
                If Not typelist.Contains(name) Then typelist.Add(name)
            Next

            Return enumlist.Count = typelist.Count
        End Function

        ''' <summary>
        ''' Compares against each member's underlying value converted to Integer, not against any
        ''' attribute value.
        ''' </summary>
        Public Shared Function IsValidValue(Of T)(value As Integer) As Boolean
            For Each type As T In System.Enum.GetValues(GetType(T))
                If value.Equals(Convert.ToInt32(type)) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns an existing type when FindExistingEnumerationType matches. Otherwise the display
        ''' name is made unique among the registry keys, and a new type is built and registered
        ''' under it.
        ''' </summary>
        Public Shared Function UpdateEnumeration(ByVal displayName As String, members As EnumEditorList, Optional lookupMethod As EnumLookupMethod = EnumLookupMethod.ByDisplayNameAndMembers) As Type

            Select Case displayName
                ' Boolean and "Occupancy" are never rebuilt from the supplied members. They always
                ' come from the Item property.
                Case GetType(Boolean).Name, "Occupancy"
                    Return [Enum].Item(displayName)
            End Select

            Dim enumtype As Type = FindExistingEnumerationType(displayName, members, lookupMethod)

            If enumtype IsNot Nothing Then
                Return enumtype
            End If

            displayName = GetUniqueDisplayName(displayName)

            Enums.Add(displayName, CreateEnumerationType(displayName, displayName, members))
            Return Enums(displayName)
        End Function


        ''' <summary>
        ''' Walks the registered types in dictionary order and returns the first match for the
        ''' chosen lookup method, or Nothing. The display name compared is the type-level attribute,
        ''' not the registry key.
        ''' </summary>
        Public Shared Function FindExistingEnumerationType(ByVal displayName As String, members As EnumEditorList, ByVal lookupMethod As EnumLookupMethod) As Type

            For Each type As Type In Enums.Values
                Dim typedisplayname As String = Attribute.GetTypeDisplayNameAttribute(type).DisplayName

                Select Case lookupMethod
                    Case EnumLookupMethod.ByDisplayName
                        If typedisplayname.Equals(displayName) Then
                            Return type
                        End If
                    Case EnumLookupMethod.ByMembers
                        If IsSameEnum(members, type) Then
                            Return type
                        End If
                    Case EnumLookupMethod.ByDisplayNameAndMembers
                        If typedisplayname.Equals(displayName) AndAlso IsSameEnum(members, type) Then
                            Return type
                        End If
                End Select

            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns {minimum, maximum} of the members' underlying values. For values -1, 0 and 3 the
        ''' result is {-1, 3}. For an enum with no members it stays {Integer.MaxValue,
        ''' Integer.MinValue}.
        ''' </summary>
        Public Shared Function GetEnumRange(enumname As Type) As Integer()
            Dim result(1) As Integer
            result(0) = Integer.MaxValue
            result(1) = Integer.MinValue

            For Each value As System.Enum In System.Enum.GetValues(enumname)
                Dim val As Integer = Convert.ToInt32(value)
                result(0) = Math.Min(result(0), val)
                result(1) = Math.Max(result(1), val)
            Next

            Return result
        End Function

        Public Shared Function GetEnumMinIndex(enumname As Type) As Integer
            Return GetEnumRange(enumname)(0)
        End Function

        Public Shared Function GetEnumMaxIndex(enumname As Type) As Integer
            Return GetEnumRange(enumname)(1)
        End Function

        ''' <summary>
        ''' Exceptions are logged at Debug level, and whatever was collected before the failure is
        ''' returned.
        ''' </summary>
        Private Shared Function LoadEnums() As Dictionary(Of String, Type)
            Dim result As New Dictionary(Of String, Type)

            Try
                ' Boolean is added first. Executing-assembly enums are keyed by simple name; when
                ' two public enums share a name, the first is kept and the other is logged.
                result.Add(GetType(Boolean).Name, CreateBooleanEnum)

                For Each item As Type In ReflectionTools.GetAssemblyLoadableTypes(Assembly.GetExecutingAssembly)
                    If item.IsEnum AndAlso item.IsPublic Then
                        If result.ContainsKey(item.Name) Then
                            Logger.Warn("Enum name already registered: " & item.FullName)
                        Else
                            result.Add(item.Name, item)
                        End If
                    End If
                Next


            Catch Exeption As Exception
                Logger.Debug(Exeption.Message, Exeption)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Stops at the first public enum found. A failure while reading the assembly's types is
        ''' logged and yields False.
        ''' </summary>
        Public Shared Function IsContainEnum(value As Reflection.Assembly) As Boolean
            Try
                For Each item As Type In ReflectionTools.GetAssemblyLoadableTypes(value)
                    If item.IsEnum AndAlso item.IsPublic Then
                        Return True
                    End If
                Next


            Catch Exeption As Exception
                Logger.Error(String.Empty, Exeption)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' On failure the dictionary filled so far is returned after logging.
        ''' </summary>
        Public Shared Function GetEnumsFromAssembly(value As Reflection.Assembly) As Dictionary(Of String, Type)
            Dim result As New Dictionary(Of String, Type)

            Try
                For Each item As Type In ReflectionTools.GetAssemblyLoadableTypes(value)
                    If item.IsEnum AndAlso item.IsPublic Then
                        ' Keyed by full name, so enums that share a name in different namespaces
                        ' are all listed.
                        result.Add(item.FullName, item)
                    End If
                Next


            Catch Exeption As Exception
                Logger.Error("", Exeption)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Plain key lookup with no lazy creation, so "Occupancy" or Boolean are returned only if
        ''' already registered.
        ''' </summary>
        Public Shared Function GetValueTypeByName(ByVal value As String) As Type
            If Enums.ContainsKey(value) Then
                Return Enums(value)
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Each dictionary key becomes a literal value and its string becomes the member name.
        ''' Every call defines a new run-only dynamic assembly.
        ''' </summary>
        Public Shared Function CreatePermissionEnums(enumname As String, items As Dictionary(Of Integer, String)) As Type
            Dim dynamicAssembly As AssemblyName = New AssemblyName("TempAssembly")
            Dim eb As EnumBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(dynamicAssembly, AssemblyBuilderAccess.Run).DefineDynamicModule("TempModule").DefineEnum(enumname, TypeAttributes.Public, GetType(Integer))
            For Each key As Integer In items.Keys
                eb.DefineLiteral(items(key), key)
            Next

            Return eb.CreateType
        End Function

#Region "boolean"
        ''' <summary>
        ''' Produces members "A" = 0 and "B" = 1, whose display names are Boolean.FalseString and
        ''' Boolean.TrueString. That shape also satisfies IsBooleanEnum.
        ''' </summary>
        Public Shared Function CreateBooleanEnum() As Type


            Dim items As New EnumEditorList
            items.Add(New EnumEditorItem(0, "A", 0, Boolean.FalseString, False))
            items.Add(New EnumEditorItem(1, "B", 1, Boolean.TrueString, True))

            Return CreateEnumerationType(GetType(Boolean).Name, GetType(Boolean).Name, items)
        End Function

        Public Shared Function GetBooleanEnum() As Type
            If Enums.ContainsKey(GetType(Boolean).Name) Then
                Return Enums(GetType(Boolean).Name)
            End If

            Dim result As Type = CreateBooleanEnum()
            Enums.Add(GetType(Boolean).Name, result)
            Return result
        End Function
#End Region

        ''' <summary>
        ''' Splits the name with Text.GetNameAndIndex and starts from its index, with no suffix when
        ''' the index is 0. It then increments the index until name plus index is not a registry
        ''' key. If the index is 0 and the bare name is taken, it tries name1, then name2, and so
        ''' on.
        ''' </summary>
        Public Shared Function GetUniqueDisplayName(namebase As String) As String
            Dim t As Generic.Couple(Of String, Long) = Text.GetNameAndIndex(namebase)
            Dim index As Integer = CInt(t.ItemB)
            Dim p As String = String.Empty
            Dim name = t.ItemA

            Select Case True
                Case index = 0
                Case Else
                    p = index.ToString
            End Select

            While Enums.ContainsKey(name & p)
                index += 1
                p = index.ToString
            End While
            Return name & p
        End Function

        ''' <summary>
        ''' The type name is the sanitized enumName, with "CustomEnum" as the fallback, made unique
        ''' against the Name of every type already in m_Enums. The display name is stored separately
        ''' in the type's attribute.
        ''' </summary>
        Public Shared Function CreateEnumerationType(ByVal enumName As String, displayname As String, items As EnumEditorList) As Type

            ' Reading m_Enums instead of the Enums property matters here. LoadEnums calls this
            ' through CreateBooleanEnum before m_Enums is set, and going through the property
            ' would start LoadEnums again.
            Dim name As String = GetUniqueName(GetNameBase(enumName, "CustomEnum"), m_Enums)

            ' Every call defines a new run-only dynamic assembly and module, so each generated
            ' enum lives in its own assembly.
            Dim dynamicAssembly As AssemblyName = New AssemblyName("TempSchedulerAssembly")

            Dim eb As EnumBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(dynamicAssembly, AssemblyBuilderAccess.Run) _
                                             .DefineDynamicModule("TempSchedulerModule").DefineEnum(name, Reflection.TypeAttributes.Public, GetType(Integer))


            Dim defines As New Dictionary(Of String, Type)

            ' Each item becomes a literal whose value is item.Index, and its name is the sanitized
            ' item.Name with "EnumMember" as the fallback. The literal is tagged with the
            ' display-name attribute built from the whole item.
            For Each item As EnumEditorItem In items

                Dim memberName = GetUniqueName(GetNameBase(item.Name, "EnumMember"), defines)
                defines.Add(memberName, GetType(String))
                eb.DefineLiteral(memberName, item.Index).SetCustomAttribute(Attribute.GetDisplayNameAttributeBuilder(item))
            Next

            eb.SetCustomAttribute(Attribute.GetDisplayNameAttributeBuilder(name, displayname))

            Return eb.CreateType
        End Function

        ''' <summary>
        ''' Returns the first member whose display-name attribute is a DefaultValueAttribute with
        ''' Default set. Otherwise it returns the first member with a non-negative value, in
        ''' Enum.GetValues order. It returns Nothing if all values are negative.
        ''' </summary>
        Public Shared Function GetEnumDefaultItem(type As Type) As System.Enum

            Dim item As System.Enum = Nothing

            For Each value As System.Enum In System.Enum.GetValues(type)
                Dim attr As DefaultValueAttribute = TryCast(Attribute.GetDisplayNameAttribute(value), DefaultValueAttribute)

                If Not attr Is Nothing AndAlso attr.Default Then
                    Return value
                End If

                If Convert.ToInt64(value) >= 0 AndAlso item Is Nothing Then
                    item = value
                End If
            Next

            Return item
        End Function

        ''' <summary>
        ''' Guarantees exactly one "Null" entry with index -1 at the end of the list. Any earlier
        ''' item named "Null" or with index -1 is dropped first.
        ''' </summary>
        Public Shared Sub CheckNullItem(items As EnumEditorList)
            Dim tmplist As New List(Of EnumEditorItem)
            For Each item As EnumEditorItem In items
                If item.DisplayName.Equals("Null") OrElse item.Index = -1 Then
                    tmplist.Add(item)
                End If
            Next

            ' Removal is deferred to this second loop so the list is not changed while the first
            ' loop enumerates it.
            For Each item As EnumEditorItem In tmplist
                items.Remove(item)
            Next

            items.Add(New EnumEditorItem(-1, "Null", -1, "Null"))
        End Sub

        ''' <summary>
        ''' Removes spaces and keeps only ASCII letters and digits, keeping the original case. For
        ''' example, "my enum-2" becomes "myenum2", and "2nd" becomes "A2nd" because a name may not
        ''' start with a digit. If nothing survives, defaultname is used.
        ''' </summary>
        Private Shared Function GetNameBase(ByVal name As String, ByVal defaultname As String) As String
            Dim namebase As String = String.Empty
            Dim temp As String = String.Empty
            name = name.Replace(" ", "")
            For i As Integer = 0 To name.Length - 1
                Dim c As Integer = Asc(name.ToUpper.Substring(i, 1))
                If (c >= 65 AndAlso c <= 90) OrElse (c >= 48 AndAlso c <= 57) Then
                    namebase += name.Substring(i, 1)
                End If
            Next

            If String.IsNullOrEmpty(namebase) Then namebase = defaultname
            If Asc(namebase.Substring(0, 1)) >= 48 AndAlso Asc(namebase.Substring(0, 1)) <= 57 Then
                namebase = "A" + namebase
            End If

            Return namebase
        End Function

        ''' <summary>
        ''' Compares candidates against the Name of each Type among the dictionary's values, not
        ''' against its keys. A Nothing dictionary returns the name unchanged.
        ''' </summary>
        Private Shared Function GetUniqueName(name As String, items As Dictionary(Of String, Type)) As String
            If items Is Nothing Then Return name
            Dim couple As Generic.Couple(Of String, Long) = Text.GetNameAndIndex(name)
            ' Name already in use => use index

            Dim alluseName As New List(Of String)

            Dim index As Long = couple.ItemB
            Dim temp As String = String.Empty

            Dim basename = couple.ItemA
            For Each key As Type In items.Values
                alluseName.Add(key.Name)
            Next

            Select Case True
                Case index = 0
                Case Else
                    temp = index.ToString
            End Select

            While alluseName.Contains(String.Format("{0}{1}", {basename, temp}))
                index += 1
                temp = index.ToString
            End While

            Return String.Format("{0}{1}", {basename, temp})

        End Function

        ''' <summary>
        ''' Appends " (n)" until the name is free. With "Item" and "Item (1)" already in the list,
        ''' "Item" becomes "Item (2)".
        ''' </summary>
        Public Shared Function GetUniqueName(name As String, items As List(Of String)) As String
            ' Name already in use => use index
            Dim index As Integer = 0
            Dim temp As String = String.Empty
            While items.Contains(name + temp)
                index += 1
                temp = " (" & index & ")"
            End While

            Return name + temp
        End Function

        ''' <summary>
        ''' Accepts either a display name or a member name. An empty or unmatched name yields the
        ''' member with the smallest underlying value, taken from GetFirstItemInList.
        ''' </summary>
        Public Shared Function GetEnumByDisplayName(Of T)(name As String) As T
            Dim defaultitem As T = GetFirstItemInList(Of T)()
            If Not String.IsNullOrEmpty(name) Then
                For Each item As System.Enum In System.Enum.GetValues(GetType(T))
                    If name.Equals(GetEnumDisplayName(item)) OrElse name.Equals(item.ToString) Then
                        Return CType(Convert.ChangeType(item, GetType(T)), T)
                    End If
                Next
            End If
            Return defaultitem
        End Function

        ''' <summary>
        ''' Same matching as the generic overload, but returns Nothing instead of a default member.
        ''' </summary>
        Public Shared Function GetEnumByDisplayName(name As String, valueType As Type) As Object
            If Not String.IsNullOrEmpty(name) Then
                For Each item As System.Enum In System.Enum.GetValues(valueType)
                    If name.Equals(GetEnumDisplayName(item)) OrElse name.Equals(item.ToString) Then
                        Return item
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' True only for an enum with exactly two values, both 0 or 1.
        ''' </summary>
        Public Shared Function IsBooleanEnum(type As Type) As Boolean
            Dim b As Boolean = (System.Enum.GetValues(type).Length = 2 AndAlso type.IsEnum)
            If b Then
                For Each value As Integer In System.Enum.GetValues(type)
                    If value > 1 OrElse value < 0 Then
                        Return False
                    End If
                Next
            End If

            Return b
        End Function

        ''' <summary>
        ''' Matches on the attribute's NumericValue. Without an exact match, it clamps to the
        ''' nearest end of the range or picks the nearest value, using only members whose underlying
        ''' value is non-negative. With numeric values 10, 20 and 30, a request for 22 gives 20, 5
        ''' gives the 10 member through the recursive call, and 100 gives 30.
        ''' </summary>
        Public Shared Function GetEnumByNumericValue(ByVal value As Integer, enumtype As Type) As Object

            Dim maxIndex As Integer = Integer.MinValue
            Dim minIndex As Integer = Integer.MaxValue
            Dim nearest As System.Enum = Nothing

            For Each type As System.Enum In System.Enum.GetValues(enumtype)
                Dim nvalue As Integer = Attribute.GetDisplayNameAttribute(type).NumericValue
                If nvalue.Equals(value) Then
                    Return type
                Else
                    If Convert.ToInt32(type) >= 0 Then
                        maxIndex = Math.Max(maxIndex, nvalue)
                        minIndex = Math.Min(minIndex, nvalue)
                        ' The comparison is strict, so when two members are equally near, the one
                        ' met first is kept. CLng keeps the subtraction from overflowing Integer.
                        If nearest Is Nothing OrElse Math.Abs(CLng(nvalue) - value) < Math.Abs(CLng(Attribute.GetDisplayNameAttribute(nearest).NumericValue) - value) Then nearest = type
                    End If
                End If
            Next

            Select Case value
                Case Is < minIndex
                    Return GetEnumByNumericValue(minIndex, enumtype)
                Case Is > maxIndex
                    Return GetEnumByNumericValue(maxIndex, enumtype)
                Case Else
                    Return nearest
            End Select
        End Function

        ''' <summary>
        ''' Without a match this returns Nothing, which for an enum T is the zero value even when no
        ''' member has it.
        ''' </summary>
        Public Shared Function GetEnumByIndex(Of T)(ByVal value As Integer) As T
            For Each item As T In System.Enum.GetValues(GetType(T))
                If Convert.ToInt32(item).Equals(value) Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' GetSortedValues orders by underlying value, so this is the member with the smallest
        ''' value, or Nothing for an empty enum.
        ''' </summary>
        Friend Shared Function GetFirstItemInList(Of T)() As T
            For Each item As Object In GetSortedValues(GetType(T))
                Return CType(item, T)
            Next
            Return Nothing
        End Function


        Public Shared Function GetEnumDisplayName(value As System.Enum) As String
            Dim displayAttribute As DisplayNameAttribute = Attribute.GetDisplayNameAttribute(value)
            If displayAttribute IsNot Nothing Then
                Return displayAttribute.DisplayName
            Else
                Return value.ToString
            End If

        End Function

        ''' <summary>
        ''' Reads a public instance property, by name, from the member's attribute of type T and
        ''' returns it as a string. Without that attribute, the member name is returned.
        ''' </summary>
        Public Shared Function GetEnumAttributeProperty(Of T As {System.Attribute})(value As System.Enum, propertyName As String) As String
            Dim attr As T = Attribute.GetEnumMemberAttribute(Of T)(value)
            If attr IsNot Nothing Then
                Return CStr(GetType(T).InvokeMember(propertyName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty,
                                              Nothing, attr, Nothing))
            End If
            Return value.ToString
        End Function

        ''' <summary>
        ''' Exact, case-sensitive match on member names. When nothing matches it returns Nothing,
        ''' which for an enum T is the zero value.
        ''' </summary>
        Public Shared Function GetEnumValueByString(Of T)(value As String) As T
            For Each item As T In System.Enum.GetValues(GetType(T))
                If item.ToString.Equals(value) Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Enum types are tested first, so a two-valued 0/1 enum is reported as Boolean before the
        ''' primitive checks run. Double and other unlisted types fall through to ScheduleType.Null.
        ''' </summary>
        Public Shared Function GetScheduleType(value As Object) As ScheduleType
            Select Case True
                Case value.GetType.IsEnum
                    If IsBooleanEnum(value.GetType) Then Return ScheduleType.Boolean
                    Return ScheduleType.Enumerated
                Case TypeOf (value) Is Boolean
                    Return ScheduleType.Boolean
                Case TypeOf (value) Is Short, TypeOf (value) Is Integer, TypeOf (value) Is Long, TypeOf (value) Is SByte
                    Return ScheduleType.SignedInteger
                Case TypeOf (value) Is UShort, TypeOf (value) Is UInteger, TypeOf (value) Is ULong, TypeOf (value) Is Byte
                    Return ScheduleType.UnsignedInteger
                Case TypeOf (value) Is [Enum]
                    Return ScheduleType.Enumerated
                Case TypeOf (value) Is Single
                    Return ScheduleType.Float
                Case Else
                    Return ScheduleType.Null
            End Select
        End Function

        ''' <summary>
        ''' Items are built from the ToolAttribute of each member, in the order GetSortedAttributes
        ''' returns them. Exclusion is tested against the member's underlying value.
        ''' </summary>
        Public Shared Sub FillComboWithEnum(Of T)(combo As ComboBox, defaultValue As Integer, ParamArray excluded As Integer())
            Dim sortedvalue = Attribute.GetSortedAttributes(Of ToolAttribute, Double, T)("NumericValue", "IsSpecial", True)
            combo.Items.Clear()
            For Each value In sortedvalue

                Dim item As New EnumEditorItem(Convert.ToInt32(value.Item), value.DisplayName, value.NumericValue, value.DisplayName)

                If Not Array.IsValueInside(excluded, item.Index) Then combo.Items.Add(item)
            Next

            SetDefaultItemByNumericValue(combo, defaultValue)
        End Sub

        ''' <summary>
        ''' Inclusion rules are the same as IsValidItem, applied to each member's underlying value.
        ''' </summary>
        Public Shared Sub FillComboWithEnumWithRange(Of T)(combo As ComboBox, ByVal startIndex As Integer, endIndex As Integer, defaultValue As Integer, included() As Integer, ParamArray excluded As Integer())
            Dim sortedvalue = Attribute.GetSortedAttributes(Of ToolAttribute, Double, T)("NumericValue", "IsSpecial", True)
            combo.Items.Clear()
            For Each value In sortedvalue

                Dim item As New EnumEditorItem(Convert.ToInt32(value.Item), value.DisplayName, value.NumericValue, value.DisplayName)

                If IsValidItem(item.Index, startIndex, endIndex, included, excluded) Then
                    combo.Items.Add(item)
                End If
            Next

            SetDefaultItemByNumericValue(combo, defaultValue)
        End Sub

        ''' <summary>
        ''' A value inside startIndex..endIndex is kept unless it is excluded. A value outside is
        ''' kept only if it is explicitly included. With range 0 to 5, included {9} and excluded
        ''' {3}: 4 and 9 are kept, while 3 and 7 are dropped.
        ''' </summary>
        Private Shared Function IsValidItem(ByVal item As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal included() As Integer, ParamArray excluded As Integer()) As Boolean
            Select Case item
                Case startIndex To endIndex
                    If (Array.IsValueInside(excluded, item)) Then
                        Return False
                    End If

                    Return True
                Case Else
                    Return Array.IsValueInside(included, item)
            End Select
        End Function

        ''' <summary>
        ''' Uses plain member names and underlying values with no attributes, ordered by underlying
        ''' value.
        ''' </summary>
        Public Shared Sub FillComboWithOriginalOrderEnum(Of T)(combo As ComboBox, defaultValue As Integer, ParamArray excluded As Integer())
            combo.Items.Clear()
            For Each value As T In GetSortedValues(GetType(T))

                Dim item As New EnumEditorItem(Convert.ToInt32(value), value.ToString, Convert.ToInt32(value), value.ToString)

                If Not Array.IsValueInside(excluded, item.Index) Then combo.Items.Add(item)
            Next

            SetDefaultItemByNumericValue(combo, defaultValue)
        End Sub

        ''' <summary>
        ''' Appends to the combo without clearing it first. Each entry takes the attribute's Name as
        ''' its name and its DisplayName as its text.
        ''' </summary>
        Public Shared Sub FillComboWithType(combo As ComboBox, value As Type, ParamArray excluded As Object())
            For Each type As System.Enum In GetSortedValues(value)
                If Not Array.IsValueInside(Of Object)(excluded, type) Then
                    Dim displayAttribute As DisplayNameAttribute = Attribute.GetDisplayNameAttribute(type)
                    combo.Items.Add(New EnumEditorItem(Convert.ToInt32(type), displayAttribute.Name, displayAttribute.NumericValue, displayAttribute.DisplayName))
                End If
            Next
        End Sub

        'Plain values, without attributes
        Public Shared Function GetSortedValues(value As Type) As System.Array
            ' Array.Sort orders enum values by their underlying value, so negative members come
            ' first.
            Dim result As System.Array = System.Enum.GetValues(value)
            System.Array.Sort(result)
            Return result
        End Function

        ''' <summary>
        ''' Acts only when the combo already holds EnumEditorItem entries and the default value is
        ''' non-empty. Boolean, Float and Enumerated defaults are matched by name. Other defaults
        ''' are parsed as Double and rounded with Convert.ToInt32, so "3.7" selects numeric value 4
        ''' and "2.5" selects 2.
        ''' </summary>
        Public Shared Sub SetDefaultItemByObject(combo As ComboBox, defaultValue As Object, typeCode As ScheduleType)
            If combo.Items.Count <> 0 AndAlso TypeOf combo.Items.Item(0) Is EnumEditorItem AndAlso defaultValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(CStr(defaultValue)) Then
                If typeCode = ScheduleType.Boolean OrElse _
                    typeCode = ScheduleType.Float OrElse _
                    typeCode = ScheduleType.Enumerated Then
                    SetDefaultItemByName(combo, defaultValue.ToString)
                    Exit Sub
                End If
                SetDefaultItemByNumericValue(combo, Convert.ToInt32(CDbl(defaultValue)))
            End If
        End Sub

        ''' <summary>
        ''' Selects the first item whose NumericValue equals the default. If none matches and an
        ''' exception member is given, an item built from that member's ToolAttribute is appended
        ''' and selected.
        ''' </summary>
        Public Shared Sub SetDefaultItemByNumericValue(combo As ComboBox, defaultValue As Integer, ParamArray exception As Object())
            If combo.Items.Count <> 0 AndAlso TypeOf combo.Items.Item(0) Is EnumEditorItem Then
                For Each value As EnumEditorItem In combo.Items
                    If value.NumericValue.Equals(defaultValue) Then
                        combo.SelectedItem = value
                        Exit Sub
                    End If
                Next

                If exception IsNot Nothing AndAlso exception.Length > 0 Then

                    Dim toolAttr As ToolAttribute = Attribute.GetEnumMemberAttribute(Of ToolAttribute)(exception(0))
                    Dim item As New EnumEditorItem(Convert.ToInt32(toolAttr.Item), toolAttr.DisplayName, toolAttr.NumericValue, toolAttr.DisplayName)
                    combo.Items.Add(item)
                    combo.SelectedItem = item
                End If
            End If
        End Sub

        ''' <summary>
        ''' Matches on the item's Name, not its display text, and leaves the selection unchanged
        ''' when nothing matches.
        ''' </summary>
        Public Shared Sub SetDefaultItemByName(combo As ComboBox, defaultValue As String)
            If combo.Items.Count <> 0 AndAlso TypeOf combo.Items.Item(0) Is EnumEditorItem Then
                For Each value As EnumEditorItem In combo.Items
                    If value.Name.Equals(defaultValue) Then
                        combo.SelectedItem = value
                        Exit Sub
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Joins the display names of every positive member whose bits are all set in value, and
        ''' formats each display name with args. With members 1 "A", 2 "B" and 4 "C", value 5,
        ''' separator ", " and an empty lastSeparator, the result is "A, C". Zero-valued members are
        ''' never included.
        ''' </summary>
        Public Shared Function ToString(Of T)(value As Integer, separator As String, lastSeparator As String, prefix As String, ParamArray args() As Object) As String
            Dim result As String = String.Empty
            For Each item As System.Enum In GetSortedValues(GetType(T))
                Dim val As Integer = Convert.ToInt32(item)
                If (val And value) = val AndAlso val > 0 Then
                    result = String.Format("{0}{3}{1}{2}", result, String.Format(GetEnumDisplayName(item), args), separator, prefix)
                End If
            Next
            ' Only the final occurrence of the separator, which is the one trailing the last name,
            ' is replaced with lastSeparator.
            Dim index As Integer = result.LastIndexOf(separator)
            If index > 0 Then
                result = result.Substring(0, index) + result.Substring(index).Replace(separator, lastSeparator)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Check if a value is in a enum
        ''' </summary>
        Public Shared Function IsInEnum(Of T)(value As Integer) As Boolean
            ' Compares each member's underlying value converted to Integer.
            For Each item As System.Enum In System.Enum.GetValues(GetType(T))
                If value = Convert.ToInt32(item) Then Return True
            Next
            Return False
        End Function

    End Class

End Namespace
