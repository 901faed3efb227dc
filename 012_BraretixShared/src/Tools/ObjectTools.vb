Imports System.Linq.Expressions
Imports System.Text.RegularExpressions
Imports System.Reflection

Namespace Tools
    Public Class ObjectTools

#Region "Constants"

        ''' <summary>
        ''' Each query segment is a member name with an optional parenthesized part, then either a
        ''' bracketed index or a colon and a filter; segments end at a slash or at the end of the
        ''' query. Inside a filter, a slash only belongs to the filter when it sits between double
        ''' quotes, so in "Items:Name = "a/b"/Value" the compared value is a/b. The
        ''' ObjectPropertyName group, parenthesized part included, is what gets resolved against
        ''' each object.
        ''' </summary>
        Private Const ObjectQueryPattern As String = "(?<ObjectPropertyName>\w+(\([^\)]*\))?)(([\[\(](?<Index>\d+)[\]\)])|(\:(?<FilterExpression>(([^\/""])|(""[^""]*""))*)))?(\/|$)"
        ''' <summary>
        ''' A filter is a chain of "property operator value" terms joined by and/or, where the
        ''' property may itself be a dotted path with method calls. Two-character operators come
        ''' before "&lt;" and "&gt;" so that "&lt;=" is not read as "&lt;" followed by "=". A value
        ''' runs to the next whitespace unless it is quoted.
        ''' </summary>
        Private Const FilterExpressionPattern As String = "(?<PropertyName>(([\w\.])|(\([^\)]*\))?)+)\s*(?<Operator>\<\=|\>\=|\<\>|\<|\>|\!\=|\=|like|matches)\s*(?<Value>([^""\s]|""[^""]*"")*)\s*(?<LogicalOp>and|or)?\s*"
        ''' <summary>
        ''' A path member is either a plain word or a method call with its arguments, optionally
        ''' followed by a second parenthesized index applied to the call's result, as in
        ''' "GetItems(2)(0)". Members are separated by dots, and arguments cannot contain a closing
        ''' parenthesis.
        ''' </summary>
        Private Const MemberSplitPattern As String = "(?<MemberName>(\w+\([^\)]*\)(\((?<Index>\d+)\))?)|(\w+))((\.)|$)"


        ''' <summary>
        ''' A keyword to designate the current object being modified by the operation.
        ''' </summary>
        Public Const CurrentObjectName As String = "This"
        ''' <summary>
        ''' A keyword to separate each property name in a property path.
        ''' </summary>
        Public Const PropertyPathSeparator As String = "."

#End Region

#Region "Methods"

#Region "Queries"

        ''' <summary>
        ''' Retrieves an unique object corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' Finally, the query matching is not case sensitive.
        ''' </remarks>
        Public Shared Function GetObjectFromQuery(ByVal startObject As Object, ByVal query As String) As Object
            Dim items As List(Of Object) = InternalGetAllObjectsFromQuery(Of Object)(startObject, query, False, 1)
            GetObjectFromQuery = If(items.Count > 0, items.Item(0), Nothing)
        End Function

        ''' <summary>
        ''' Retrieves an unique object corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <param name="caseSensitive">If true, the query is done on a case sensitive way.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' </remarks>
        Public Shared Function GetObjectFromQuery(ByVal startObject As Object, ByVal query As String, ByVal caseSensitive As Boolean) As Object
            Dim items As List(Of Object) = InternalGetAllObjectsFromQuery(Of Object)(startObject, query, caseSensitive, 1)
            GetObjectFromQuery = If(items.Count > 0, items.Item(0), Nothing)
        End Function

        ''' <summary>
        ''' Retrieves an unique object corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' Finally, the query matching is not case sensitive.
        ''' </remarks>
        Public Shared Function GetObjectFromQuery(Of T)(ByVal startObject As Object, ByVal query As String) As T
            Dim items As List(Of T) = InternalGetAllObjectsFromQuery(Of T)(startObject, query, False, 1)
            ' For a value type T, no match returns its default, for example 0 for Integer, which
            ' cannot be told apart from a found zero.
            Return If(items.Count > 0, items.Item(0), Nothing)
        End Function

        ''' <summary>
        ''' Retrieves an unique object corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <param name="caseSensitive">If true, the query is done on a case sensitive way.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' </remarks>
        Public Shared Function GetObjectFromQuery(Of T)(ByVal startObject As Object, ByVal query As String, ByVal caseSensitive As Boolean) As T
            Dim items As List(Of T) = InternalGetAllObjectsFromQuery(Of T)(startObject, query, caseSensitive, 1)
            ' Same rule as above: for a value type T, no match returns its default value.
            Return If(items.Count > 0, items.Item(0), Nothing)
        End Function

        ''' <summary>
        ''' Retrieves all child objects corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' Finally, the query matching is not case sensitive.
        ''' </remarks>
        Public Shared Function GetAllObjectsFromQuery(Of T)(ByVal startObject As Object, ByVal query As String) As List(Of T)
            ' Integer.MaxValue leaves the number of results uncapped.
            Return InternalGetAllObjectsFromQuery(Of T)(startObject, query, False, Integer.MaxValue)
        End Function

        ''' <summary>
        ''' Retrieves all child objects corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' Finally, the query matching is not case sensitive.
        ''' </remarks>
        Public Shared Function GetAllObjectsFromQuery(ByVal startObject As Object, ByVal query As String) As List(Of Object)
            Return InternalGetAllObjectsFromQuery(Of Object)(startObject, query, False, Integer.MaxValue)
        End Function

        ''' <summary>
        ''' Retrieves all child objects corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <param name="caseSensitive">If true, the query is done on a case sensitive way.</param>
        ''' <param name="maximumNumber">Specifies the maximum number of object to retrieve.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' </remarks>
        Public Shared Function GetAllObjectsFromQuery(Of T)(ByVal startObject As Object, ByVal query As String, ByVal caseSensitive As Boolean, ByVal maximumNumber As Integer) As List(Of T)
            Return InternalGetAllObjectsFromQuery(Of T)(startObject, query, caseSensitive, maximumNumber)
        End Function

        ''' <summary>
        ''' Retrieves all child objects corresponding to the specified query from an start object.
        ''' </summary>
        ''' <param name="startObject">The object to start from.</param>
        ''' <param name="query">The query that describe the path where to the retrieve the object.</param>
        ''' <param name="caseSensitive">If true, the query is done on a case sensitive way.</param>
        ''' <param name="maximumNumber">Specifies the maximum number of object to retrieve.</param>
        ''' <remarks>
        ''' The following syntax is used for the query :
        ''' &lt;ObjectName&gt;[&lt;ObjectIndex&gt;]/&lt;ChildObjectProperty&gt;/.../&lt;ChildObjectProperty&gt;
        ''' Furthermore, the ObjectIndex part of the path is optional and only required when the specified ObjectName designate a collection.
        ''' </remarks>
        Public Shared Function GetAllObjectsFromQuery(ByVal startObject As Object, ByVal query As String, ByVal caseSensitive As Boolean, ByVal maximumNumber As Integer) As List(Of Object)
            Return InternalGetAllObjectsFromQuery(Of Object)(startObject, query, caseSensitive, maximumNumber)
        End Function

        Public Shared Function IsFilterFits(ByVal fromObject As Object, ByVal filter As String) As Object
            Return IsFilterFits(fromObject, filter, False)
        End Function

        Public Shared Function IsFilterFits(ByVal fromObject As Object, ByVal filter As String, ByVal caseSensitive As Boolean) As Object
            ' Starting from False lets the first term decide alone, since False Or x equals x.
            Dim filterFits As Boolean = False
            ' Terms are evaluated strictly left to right with no precedence between and/or: "A = 1
            ' or B = 2 and C = 3" is read as (A = 1 or B = 2) and C = 3. An empty filter has no
            ' terms and therefore never fits.
            Dim filterMatches As MatchCollection = Regex.Matches(filter, FilterExpressionPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
            Dim useAndOperator As Boolean = False

            For Each filterElementMatch As Match In filterMatches
                ' The property path is relative to the item being tested; "This" designates the
                ' item itself, so "This = 5" filters a list of numbers. A term that cannot change
                ' the result (after "and" while it is false, after "or" while it is true) is not read.
                Dim filterProperty As Object = If(filterFits <> useAndOperator, Nothing, GetObjectFromPropertyPath(fromObject, filterElementMatch.Groups("PropertyName").Value))
                ' Every double quote is stripped from the value, so quotes only group text
                ' containing spaces or slashes, and a quote character itself can never be
                ' compared.
                Dim expressionFits As Boolean = filterFits <> useAndOperator OrElse IsValueFits(filterProperty, filterElementMatch.Groups("Value").Value.Replace("""", ""), filterElementMatch.Groups("Operator").Value, caseSensitive)

                If useAndOperator = True Then
                    ' Only one false value evaluation is enough to reduce the filter match value to false.
                    filterFits = filterFits And expressionFits
                Else
                    ' Only one true value evaluation is enough to bring the filter match value to true.
                    filterFits = filterFits Or expressionFits
                End If

                If filterElementMatch.Groups("LogicalOp").Success Then
                    useAndOperator = String.Equals(filterElementMatch.Groups("LogicalOp").Value, "and", StringComparison.InvariantCultureIgnoreCase)
                End If
            Next

            Return filterFits
        End Function

        Private Shared Function InternalGetAllObjectsFromQuery(Of T)(ByVal startObject As Object, ByVal query As String, ByVal caseSensitive As Boolean, ByVal maximumNumber As Integer) As List(Of T)
            Dim currentObj As Object
            ' Query parsing ignores case whatever caseSensitive says; that flag only reaches value
            ' comparisons inside filters.
            Dim matches As MatchCollection = Regex.Matches(query, ObjectQueryPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
            Dim intermediateResults As List(Of Object) = New List(Of Object)
            Dim results As List(Of Object) = New List(Of Object)
            Dim finalResults As List(Of T)

            ' Resolution is breadth-first: each segment is applied to every object produced by the
            ' previous one, and collections are flattened into their items, so "Groups/Items"
            ' yields the items of all groups together.
            intermediateResults.Add(startObject)

            For Each objectMatch As Match In matches
                ' On last match
                Dim lastMatch As Boolean = (objectMatch Is matches.Item(matches.Count - 1))

                For Each currentObjFromIntermediateResult In intermediateResults
                    ' Retrieve a child object by specifying a property.
                    If (objectMatch.Groups("ObjectPropertyName").Success) Then
                        currentObj = GetObjectFromPropertyPath(currentObjFromIntermediateResult, objectMatch.Groups("ObjectPropertyName").Value)
                        ' A bracketed index takes that item of the collection, zero-based as in "Items(2)".
                        If objectMatch.Groups("Index").Success Then currentObj = GetCollectionItem(currentObj, CInt(objectMatch.Groups("Index").Value))

                        ' If an object is retrieved. Continue.
                        If currentObj IsNot Nothing Then
                            ' A filter is applied to each item of an enumerable value; a value
                            ' that is not enumerable falls through to the branches below.
                            If objectMatch.Groups("FilterExpression").Success AndAlso TypeOf (currentObj) Is IEnumerable Then
                                ' A filter expression is specified. Filter within the collection which is currentObj.
                                For Each curObjectResult In DirectCast(currentObj, IEnumerable)
                                    ' Stop the retrieval of objects if the maximum number is reached.
                                    If (lastMatch AndAlso results.Count >= maximumNumber) Then Exit For

                                    If CBool(IsFilterFits(curObjectResult, objectMatch.Groups("FilterExpression").Value, caseSensitive)) Then
                                        results.Add(curObjectResult)
                                    End If
                                Next
                            ElseIf (TypeOf (currentObj) Is IEnumerable AndAlso Not TypeOf (currentObj) Is String) Then
                                ' Fetch all objects within the collection which is currentObj.
                                For Each curObjectResult In DirectCast(currentObj, IEnumerable)
                                    If (lastMatch AndAlso results.Count >= maximumNumber) Then Exit For

                                    results.Add(curObjectResult)
                                Next
                            Else
                                results.Add(currentObj)
                            End If
                        End If
                    Else
                        ' The query is malformed.
                        Return Nothing
                    End If
                Next

                ' If the match is the last element of the collection, intermediate results no longer need to be kept.
                ' Otherwise, old results must be kept within the intermediateResults list and results list must be cleared for the next match iteration.
                If Not lastMatch Then
                    intermediateResults.Clear()
                    intermediateResults.AddRange(results)
                    results.Clear()
                End If
            Next

            ' Generic fetching of objects
            finalResults = New List(Of T)

            ' An empty query, or one that matches no segment, returns an empty list rather than
            ' the start object, because the start object only ever sits in intermediateResults.
            For Each resultingObj In results
                ' Every result must convert to T; a single item that doesn't makes CType throw
                ' InvalidCastException, and no list is returned.
                finalResults.Add(CType(resultingObj, T))
            Next

            Return finalResults
        End Function

        Private Shared Function GetObjectFromPropertyPath(ByVal fromObject As Object, ByVal path As String) As Object
            Dim currentObj As Object = fromObject
            ' An empty path, or one made only of "This", returns fromObject unchanged.
            Dim memberMatches As MatchCollection = Regex.Matches(path, MemberSplitPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)

            For Each memberMatch As Match In memberMatches
                Dim memberInfo As MemberInfo = Nothing
                Dim memberName As String
                Dim rawMemberName As String = memberMatch.Groups("MemberName").Value.Trim

                ' The name is raw and may contain infos to create the member.
                memberName = rawMemberName

                If String.IsNullOrEmpty(memberName) Then
                    ' If empty, ignore the specified property as we are in the left recursive term "<ObjectName>/<PropertyName>" (ObjectName not extracted together with the first property.)
                    Continue For
                ElseIf memberName.Equals(CurrentObjectName, StringComparison.InvariantCultureIgnoreCase) Then
                    Continue For
                ElseIf memberName.Contains("(") Then
                    ' If the member is a method, extract the method name without parameters.
                    memberName = memberName.Substring(0, memberName.IndexOf("("))
                End If

                ' Member lookup ignores case and includes non-public members. The first property
                ' or method that GetMember yields is used, so for overloaded methods the picked
                ' one must match the argument count below or the call throws. fromObject must not
                ' be Nothing when the path names any member.
                For Each memberObj As MemberInfo In currentObj.GetType().GetMember(memberName, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If TypeOf memberObj Is PropertyInfo OrElse TypeOf memberObj Is MethodInfo Then
                        memberInfo = memberObj
                        Exit For
                    End If
                Next

                ' No property match ...
                If memberInfo Is Nothing Then
                    Throw New InvalidOperationException("The member """ & memberName & """ on object """ & currentObj.GetType().FullName & """ doesn't exist.")
                ElseIf TypeOf memberInfo Is MethodInfo Then
                    Dim currentMethod As MethodInfo = DirectCast(memberInfo, MethodInfo)
                    Dim methodParams As Object()

                    ' Strip the index part from the raw member name.
                    If memberMatch.Groups("Index").Success Then
                        ' For "GetItems(2)(0)" this cuts the raw name down to "GetItems(2)",
                        ' leaving "2" as the argument list.
                        rawMemberName = rawMemberName.Remove(rawMemberName.LastIndexOf("("))
                    End If

                    methodParams = New Object(currentMethod.GetParameters().Length - 1) {}

                    Dim paramListStr As String = rawMemberName.Substring(rawMemberName.IndexOf("(") + 1).TrimEnd(")"c)
                    ' Empty entries are dropped, so "GetItems()" gives zero arguments. Arguments
                    ' are split on every comma, quoted or not.
                    Dim methodParamsStr As String() = paramListStr.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)

                    ' Parameter count mismatch
                    If methodParamsStr.Length <> methodParams.Length Then
                        Throw New InvalidOperationException("The method """ & memberName & """ on object """ & currentObj.GetType().FullName & """ parameter count mismatch. Expected " & methodParams.Length & ", received " & methodParamsStr.Length & ".")
                    End If

                    ' Populate methodParams from the extracted parameter list.
                    For output As Integer = 0 To methodParams.Length - 1
                        If (currentMethod.GetParameters()(output).ParameterType.IsEnum = True) Then
                            ' Enum arguments are parsed by name or by number. Other arguments go
                            ' through Convert.ChangeType, which reads numbers in the current
                            ' culture.
                            methodParams(output) = [Enum].Parse(currentMethod.GetParameters()(output).ParameterType, methodParamsStr(output).Trim(""""c))
                        Else
                            methodParams(output) = Convert.ChangeType(methodParamsStr(output).Trim(""""c), currentMethod.GetParameters()(output).ParameterType)
                        End If
                    Next

                    currentObj = currentMethod.Invoke(currentObj, methodParams)

                    ' If the method returns a collection, fetch the object at the specified index.
                    If memberMatch.Groups("Index").Success Then
                        currentObj = GetCollectionItem(currentObj, CInt(memberMatch.Groups("Index").Value))
                    End If
                Else
                    Dim currentProperty As PropertyInfo = DirectCast(memberInfo, PropertyInfo)

                    currentObj = currentProperty.GetValue(currentObj, Nothing)

                    ' If the property is a collection, fetch the object at the specified index.
                    If rawMemberName.Contains("(") Then
                        ' For "Items(3)", the Items property is read first, and then its item at
                        ' zero-based position 3 is taken.
                        Dim propertyIndexString As String = rawMemberName.Substring(rawMemberName.IndexOf("(") + 1).TrimEnd(" "c, ")"c)
                        Dim propertyIndex As Integer

                        If Not Integer.TryParse(propertyIndexString, propertyIndex) Then
                            Throw New InvalidOperationException("The property index """ & propertyIndexString & """ for property """ & memberName & """ on object """ & currentObj.GetType().FullName & """ is invalid.")
                        End If

                        currentObj = GetCollectionItem(currentObj, propertyIndex)
                    End If
                End If

                ' A Nothing anywhere along the path ends the walk and returns Nothing instead of
                ' failing on the next member.
                If currentObj Is Nothing Then
                    Exit For
                End If
            Next

            Return currentObj
        End Function

        Private Shared Function GetCollectionItem(ByVal collection As Object, ByVal index As Integer) As Object
            ' Anything that is not enumerable yields Nothing; a string yields one of its Char
            ' values.
            If TypeOf (collection) Is IEnumerable Then
                Dim collectionEnumerator As IEnumerator = DirectCast(collection, IEnumerable).GetEnumerator()
                collectionEnumerator.Reset()

                ' Advances to the next element corresponding to the specified index.
                For i = 0 To index
                    ' The index is zero-based: index 2 calls MoveNext three times and lands on the
                    ' third item.
                    collectionEnumerator.MoveNext()
                Next

                Return collectionEnumerator.Current
            Else
                Return Nothing
            End If
        End Function

        Private Shared Function IsValueFits(ByVal value As Object, ByVal compareValue As Object, ByVal [operator] As String, ByVal caseSensitive As Boolean) As Boolean
            ' A null property never fits, not even with "<>" or "!=".
            If value Is Nothing OrElse compareValue Is Nothing Then
                Return False
            End If

            Select Case [operator].ToLower()
                Case "<="
                    ' The filter value always arrives as a String. These comparisons rely on
                    ' Visual Basic late-bound operators, which convert the text when the property
                    ' is numeric, so "Count > 10" compares numbers rather than text.
                    Return (value <= compareValue)
                Case ">="
                    Return (value >= compareValue)
                Case "<"
                    Return (value < compareValue)
                Case ">"
                    Return (value > compareValue)
                Case "matches"
                    ' IsMatch succeeds on a match anywhere in the text, so anchors are needed to
                    ' match the whole value.
                    Return Regex.IsMatch(value.ToString(), compareValue.ToString(), IIf(caseSensitive, RegexOptions.None, RegexOptions.IgnoreCase))
                Case "like"
                    ' Both sides are lowercased, so "like" ignores caseSensitive. The pattern uses
                    ' Visual Basic Like wildcards (*, ?, #), not regular expressions.
                    Return (value.ToString().ToLower() Like compareValue.ToString().ToLower())
                Case "="
                    If TypeOf value Is String AndAlso Not caseSensitive Then
                        Return String.Equals(CStr(value), CStr(compareValue), StringComparison.InvariantCultureIgnoreCase)
                    ElseIf TypeOf value Is [Enum] Then
                        ' An enum compared with a non-numeric value is compared by its name, as in
                        ' "State = Running". A numeric value such as "State = 2" is left to the
                        ' late-bound comparison below.
                        Dim test As Integer = 0
                        If Integer.TryParse(CStr(compareValue), test) = False Then
                            Return (value.ToString() = compareValue)
                        End If
                    End If
                    Return (value = compareValue)
                Case "<>", "!="
                    If TypeOf value Is String AndAlso Not caseSensitive Then
                        Return Not String.Equals(CStr(value), CStr(compareValue), StringComparison.InvariantCultureIgnoreCase)
                    ElseIf TypeOf value Is [Enum] Then
                        ' Enums follow the same name-or-number rule as for "=".
                        Dim test As Integer = 0
                        If Integer.TryParse(CStr(compareValue), test) = False Then
                            Return (value.ToString() <> compareValue)
                        End If
                    End If
                    Return (value <> compareValue)
            End Select

            Return False
        End Function

#End Region

#End Region
    End Class
End Namespace
