' Converts schedule values between raw byte buffers in either byte order, ScheduleType codes,
' editor types, .NET types and the text typed on screen. ToArray and ToObject move values to and
' from bytes. ToValue, StringToValueType and ToLocalDecimalExpression turn text into typed values
' and clamp numbers into the range of their target type. GetScheduleTypeByType maps a .NET type to
' a ScheduleType, and ModelToEditor, GetSystemType, GetValidValueRegion and GetDefaultValueByType
' build on that mapping. ToListIntervals pairs time values into start and end dates, and
' GetUtf8CutLength trims UTF-8 bytes at a character boundary.
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Shared.Tools
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Tool
Friend NotInheritable Class Convert

#Region "Private Property"

    ''' <summary>
    ''' Shared NLog logger for the model; in this class only ToValue writes to it, when a conversion
    ''' throws.
    ''' </summary>
    Protected Shared Property Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Model)

#End Region

#Region "Public Method"

    ''' <summary>
    ''' Convert ScheduleBase (bacnet type) to byteArray
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="mode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToArray(ByVal value As Object, ByVal mode As Endianness, ByVal length As Integer) As Byte()

        ' The result always has exactly length bytes. A shorter encoding leaves the tail zero, and
        ' a longer one keeps only its first length bytes, so with length 2 a four-byte encoding
        ' keeps its bytes 0 and 1 after any reversal.
        Dim result = New Byte(length - 1) {}
        Dim temp As Byte() = BinaryConverter.GetBytes(value, Endianness.Big)
        Dim size = Math.Min(length, temp.Length)

        ' The value is always encoded big-endian first, and reversing the whole buffer yields
        ' little-endian order, so the truncating copy keeps the front of whichever order was
        ' chosen.
        If mode = Endianness.Little Then
            System.Array.Reverse(temp)
        End If

        System.Array.Copy(temp, 0, result, 0, size)

        Return result

    End Function

    ''' <summary>
    ''' Convert bytes to Bacnet type.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="startindex"></param>
    ''' <param name="mode"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToObject(ByVal value() As Byte, ByVal startindex As Integer, ByVal mode As Endianness, ByVal type As ScheduleType) As Object

        ' Reads one value at startindex. Boolean and Enumerated look at a single byte, so any
        ' nonzero byte is True and an enumerated code is 0 to 255. The two integer kinds ask
        ' BinaryConverter for a width of 4 and narrow the 64-bit result. Any other ScheduleType,
        ' Null included, gives Nothing.
        Select Case type
            Case ScheduleType.Boolean
                Return value(startindex) <> 0
            Case ScheduleType.UnsignedInteger
                Return System.Convert.ToUInt32(BinaryConverter.ToUInt64(value, startindex, 4, mode))
            Case ScheduleType.Enumerated
                Return System.Convert.ToInt32(value(startindex))
            Case ScheduleType.SignedInteger
                Return System.Convert.ToInt32(BinaryConverter.ToInt64(value, startindex, 4, mode))
            Case ScheduleType.Float
                Return (BinaryConverter.ToSingle(value, startindex, mode))
            Case Else
                Return Nothing
        End Select

    End Function

#Region "To Value"

    ''' <summary>
    ''' Convert object to value
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="typeValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToValue(ByVal index As ScheduleType, ByVal value As Object, ByVal typeValue As Type) As Object

        ' Any exception below is logged with the input and the target type name, and the method
        ' then returns Nothing.
        Try

            ' CStr of Nothing is an empty string in Visual Basic, so Nothing and "" both land
            ' here. An enum target gets [Enum].GetEnumDefaultItem, and any other type gets zero
            ' through ChangeType, e.g. 0.0F for GetType(Single).
            If String.IsNullOrEmpty(CStr(value)) Then
                If (typeValue.IsEnum) Then
                    Return [Enum].GetEnumDefaultItem(typeValue)
                Else
                    Return System.Convert.ChangeType(0, typeValue)
                End If
            End If

            Select Case index

                Case ScheduleType.Boolean

                    ' CInt(True) is -1 in Visual Basic, so Math.Abs turns True into 1 and False
                    ' into 0 before the member with that value is looked up.
                    If TypeOf (value) Is Boolean Then
                        Return [Enum].GetEnumByNumericValue(Math.Abs(CInt(value)), typeValue)
                    Else
                        ' Numeric text is first reduced to a Boolean (greater than zero) and then
                        ' to 1 or 0, so "2" selects the member with value 1 and "-3" the member
                        ' with value 0. Other text is matched by display name.
                        If IsNumeric(value) Then Return [Enum].GetEnumByNumericValue(System.Convert.ToInt32(StringToValueType(CStr(value), ScheduleType.Boolean)), typeValue)
                        Return [Enum].GetEnumByDisplayName(CStr(value), typeValue)
                    End If

                Case ScheduleType.Enumerated
                    ' Numeric text is clamped to Int32 and rounded before the lookup, so "7"
                    ' selects the member with value 7.
                    If IsNumeric(value) Then Return [Enum].GetEnumByNumericValue(System.Convert.ToInt32(StringToValueType(CStr(value), ScheduleType.Enumerated)), typeValue)
                    Return [Enum].GetEnumByDisplayName(CStr(value), typeValue)

                ' ScheduleType.Null and any other code match no inner case and reach the Return
                ' Nothing after the Try.
                Case Else
                    Select Case index

                        Case ScheduleType.Float
                            Return System.Convert.ToSingle(StringToValueType(CStr(value), ScheduleType.Float))
                        Case ScheduleType.SignedInteger
                            Return StringToValueType(CStr(value), ScheduleType.SignedInteger)
                        Case ScheduleType.UnsignedInteger
                            Return System.Convert.ToUInt32(StringToValueType(CStr(value), ScheduleType.UnsignedInteger))

                    End Select

            End Select

        Catch ex As Exception

            Logger.Error(String.Format("An error occurred while trying to convert the string '{0}' to value of type {1} ", _
                                       value, _
                                       typeValue.Name), ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Never fails on bad text: it normalizes the separator, treats non-numeric text as zero and
    ''' saturates at the target's limits. The result is a Boolean, Int32, UInt32 or Double,
    ''' depending on the kind.
    ''' </summary>
    Private Shared Function StringToValueType(ByVal value As String, ByVal index As ScheduleType) As Object

        value = ToLocalDecimalExpression(value)

        ' Assigning 0 to the String parameter stores "0", so "abc" converts like zero.
        If Not IsNumeric(value) Then
            value = 0
        End If

        Select Case index

            Case ScheduleType.Boolean
                Return (CDbl(value) > 0)

            Case ScheduleType.Enumerated, ScheduleType.SignedInteger

                ' Out-of-range values saturate, e.g. "3000000000" gives Int32.MaxValue. Inside the
                ' range System.Convert.ToInt32 rounds half to even, so "2.5" gives 2 and "3.5"
                ' gives 4.
                Select Case CDbl(value)
                    Case Int32.MinValue To Int32.MaxValue
                        Return (System.Convert.ToInt32(CDbl(value)))
                    Case Is > Int32.MaxValue
                        Return (Int32.MaxValue)
                    Case Else
                        Return (Int32.MinValue)
                End Select

            Case ScheduleType.UnsignedInteger

                ' "-5" gives 0UI, and anything above UInt32.MaxValue gives UInt32.MaxValue.
                Select Case CDbl(value)
                    Case 0 To UInt32.MaxValue
                        Return (System.Convert.ToUInt32(CDbl(value)))
                    Case Is > UInt32.MaxValue
                        Return (UInt32.MaxValue)
                    Case Else
                        Return (0UI)
                End Select

            Case ScheduleType.Float

                ' The clamped value is still a Double; ToValue narrows it with
                ' System.Convert.ToSingle.
                Select Case CDbl(value)
                    Case Is < Single.MinValue
                        Return (Single.MinValue)
                    Case Is > Single.MaxValue
                        Return (Single.MaxValue)
                    Case Else
                        Return (CDbl(value))
                End Select

            Case Else

                Return (CDbl(value))

        End Select

    End Function

    ''' <summary>
    ''' Convert string to value
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="typeValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToValue(ByVal value As String, ByVal typeValue As Type) As Object

        ' The kind comes from the target type, so GetType(Long) is handled with the Int32 clamp
        ' because GetScheduleTypeByType maps Long to SignedInteger.
        Return ToValue(GetScheduleTypeByType(typeValue), value, typeValue)

    End Function

    ''' <summary>
    ''' Translate all ',' or '.' signs to expected decimal expression.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToLocalDecimalExpression(ByVal value As String) As String

        ' Both '.' and ',' become the current culture's decimal separator, so "1.5" and "1,5" read
        ' the same. Text holding both marks, such as "1,000.5", ends up with two separators.
        Return value.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

    End Function

#End Region

    ''' <summary>
    ''' Convert string to float
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToSingle(ByVal value As String) As Single

        ' Parses with the current culture after normalization and without ToValue's clamp or
        ' fallback, so non-numeric text throws FormatException.
        Return System.Convert.ToSingle(ToLocalDecimalExpression(value))

    End Function

    ''' <summary>
    ''' The plain conversions of System.Convert, for the callers inside Tool where Convert names
    ''' this class.
    ''' </summary>
    Public Shared Function ToInt32(ByVal value As Object) As Integer
        Return System.Convert.ToInt32(value)
    End Function

    Public Shared Function ToInt64(ByVal value As Object) As Long
        Return System.Convert.ToInt64(value)
    End Function

    Public Shared Function ToDouble(ByVal value As Object) As Double
        Return System.Convert.ToDouble(value)
    End Function

    Public Shared Function ToBoolean(ByVal value As Object) As Boolean
        Return System.Convert.ToBoolean(value)
    End Function

    Public Shared Function ChangeType(ByVal value As Object, ByVal conversionType As Type) As Object
        Return System.Convert.ChangeType(value, conversionType)
    End Function

    Public Shared Function ToByteArray(value As String) As Byte()

        ' Encoding.UTF8.GetBytes writes no byte order mark; GetUtf8CutLength can then trim the
        ' result to a size limit.
        Return System.Text.Encoding.UTF8.GetBytes(value)

    End Function

    ''' <summary>
    ''' How many bytes of a UTF-8 text fit in maxLength without cutting a character in two.
    ''' </summary>
    Public Shared Function GetUtf8CutLength(bytes As Byte(), maxLength As Integer) As Integer
        ' If maxLength reaches the byte count, the loop does not run and the full length is
        ' returned. Example: "aé" is 61 C3 A9. With maxLength 2 the byte at index 2 is A9, a
        ' continuation byte, so the length drops to 1 and only "a" is kept.
        Dim length As Integer = System.Math.Min(bytes.Length, maxLength)
        ' A continuation byte (10xxxxxx) at the cut belongs to the character before it.
        While length > 0 AndAlso length < bytes.Length AndAlso (bytes(length) And &HC0) = &H80
            length -= 1
        End While
        Return length
    End Function

    Public Shared Function ToListIntervals(items As Braretix.Network.Data.Bacnet.TimeValue()) As List(Of Generic.Couple(Of Date, Date))

        ' Items are read in pairs: element i gives the start and element i+1 the end. The start is
        ' resolved from today and the end relative to that start. A pair whose first element is
        ' not valid data is skipped whole, so its second element is never used as a start.
        Dim result = New List(Of Generic.Couple(Of Date, Date))
        Dim today As Date = Date.Today
        For i = 0 To items.Length - 1 Step 2

            Dim timeValueA As TimeValue = items(i)
            If timeValueA.IsValidData Then

                Dim startDate = [Date].GetDate(today, timeValueA.Time.ToSystemDate, timeValueA.StartWeekDay, True)
                Dim endDate As Date
                If i + 1 < items.Length Then

                    Dim timeValueB As TimeValue = items(i + 1)
                    endDate = [Date].GetDate(startDate, timeValueB.Time.ToSystemDate, timeValueB.StartWeekDay, False)

                Else
                    ' With an odd count the last start has no partner, so its end comes from
                    ' [Date].BegainningOfDay applied to the start with 1.
                    endDate = [Date].BegainningOfDay(startDate, 1)
                End If

                result.Add(New Generic.Couple(Of Date, Date)(startDate, endDate))

            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Convert editor type to model type
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EditorToModel(ByVal value As EditorType) As ScheduleType

        ' Every editor type not listed, EditorType.Boolean included, maps to Boolean.
        Select Case value
            Case EditorType.Integer : Return ScheduleType.SignedInteger
            Case EditorType.Enum : Return ScheduleType.Enumerated
            Case EditorType.UInteger : Return ScheduleType.UnsignedInteger
            Case EditorType.Single : Return ScheduleType.Float
            Case Else : Return ScheduleType.Boolean
        End Select

    End Function

    ''' <summary>
    ''' Convert system type to model type
    ''' </summary>
    ''' <param name="typeValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SystemTypeToEditType(ByVal typeValue As Type) As EditorType

        ' E.g. GetType(Byte) gives UnsignedInteger and then EditorType.UInteger.
        Return ModelToEditor(GetScheduleTypeByType(typeValue))

    End Function

    ''' <summary>
    ''' Convert model type to editor type for view in screen.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ModelToEditor(ByVal value As ScheduleType) As EditorType

        ' Apart from Null and unlisted codes, which map to EditorType.Enum, this inverts
        ' EditorToModel.
        Select Case value
            Case ScheduleType.SignedInteger : Return EditorType.Integer
            Case ScheduleType.Enumerated : Return EditorType.Enum
            Case ScheduleType.UnsignedInteger : Return EditorType.UInteger
            Case ScheduleType.Float : Return EditorType.Single
            Case ScheduleType.Boolean : Return EditorType.Boolean
            Case Else : Return EditorType.Enum
        End Select

    End Function

    ''' <summary>
    ''' Get type for dynamic linker
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSystemType(ByVal value As ScheduleType) As Type

        ' Null has no .NET type. Boolean always resolves to the Occupancy enum, and every other
        ' kind reads the type held by the EditorTypeAttribute on its EditorType member.
        If (value = ScheduleType.Null) Then
            Return Nothing
        Else

            Dim editorType = ModelToEditor(value)

            Select Case editorType
                Case EditorType.Boolean
                    Return [Enum].Item("Occupancy")
                Case Else
                    Return Attribute.GetEnumMemberAttribute(Of EditorTypeAttribute)(editorType).EditorTypeValue
            End Select

        End If

    End Function

    ''' <summary>
    ''' Get model data type from a value
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetScheduleType(ByVal value As Object) As ScheduleType

        If (value Is Nothing) Then
            Return ScheduleType.Null
        End If

        Return GetScheduleTypeByType(value.GetType)

    End Function

    ''' <summary>
    ''' Get model data type from a type
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetScheduleTypeByType(ByVal value As Type) As ScheduleType

        ' An enum counts as Boolean when [Enum].IsBooleanEnum accepts it. Of the other types only
        ' Single and Double are Float, and only UInt32, Byte and UInt16 are UnsignedInteger, so
        ' String, Int64, UInt64 and the rest fall to SignedInteger.
        If (value.IsEnum) Then

            If ([Enum].IsBooleanEnum(value)) Then
                Return ScheduleType.Boolean
            Else
                Return ScheduleType.Enumerated
            End If

        Else

            Select Case True

                Case value Is GetType(Single), value Is GetType(Double)
                    Return ScheduleType.Float

                Case value Is GetType(UInt32), value Is GetType(Byte), value Is GetType(UInt16)
                    Return ScheduleType.UnsignedInteger

                Case Else
                    Return ScheduleType.SignedInteger

            End Select

        End If

    End Function

    ''' <summary>
    ''' Get valid value region
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetValidValueRegion(ByVal value As Type) As Generic.MultipleItems(Of Interval, Double)

        If value.IsEnum Then

            ' Builds a two-entry dictionary, Interval.Start to the minimum and Interval.End to the
            ' maximum, both as Double.
            Return New Generic.MultipleItems(Of Interval, Double)(Generic.Parameters(Interval.Start, Interval.End), Generic.Parameters(Of Double)([Enum].GetEnumMinIndex(value), [Enum].GetEnumMaxIndex(value)))

        Else

            Select Case GetScheduleTypeByType(value)
                Case ScheduleType.SignedInteger
                    Return New Generic.MultipleItems(Of Interval, Double)(Generic.Parameters(Interval.Start, Interval.End), Generic.Parameters(Of Double)(Int32.MinValue, Int32.MaxValue))
                Case ScheduleType.Float
                    Return New Generic.MultipleItems(Of Interval, Double)(Generic.Parameters(Interval.Start, Interval.End), Generic.Parameters(Of Double)(Single.MinValue, Single.MaxValue))
                ' For non-enum types GetScheduleTypeByType yields only SignedInteger, Float or
                ' UnsignedInteger, so this branch is the UInt32 range 0 to 4294967295.
                Case Else
                    Return New Generic.MultipleItems(Of Interval, Double)(Generic.Parameters(Interval.Start, Interval.End), Generic.Parameters(Of Double)(UInt32.MinValue, UInt32.MaxValue))
            End Select

        End If

    End Function

    ''' <summary>
    ''' Translate the value for view in screen
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToDisplayString(ByVal value As Object) As String

        ' Enum values are shown by display name rather than member name.
        If value Is Nothing OrElse String.IsNullOrEmpty(CStr(value)) Then
            Return String.Empty
        ElseIf value.GetType.IsEnum Then
            Return [Enum].GetEnumDisplayName(CType(value, System.Enum))
        Else
            Return value.ToString
        End If

    End Function

    ''' <summary>
    ''' Returns the zero of each numeric kind in the .NET type ToValue produces for it: Single,
    ''' Int32 or UInt32. Enumerated and Boolean get the first member System.Enum.GetValues yields.
    ''' Null, unlisted codes and an enum with no members give Nothing.
    ''' </summary>
    Public Shared Function GetDefaultValueByType(ByVal index As ScheduleType, ByVal typeValue As Type) As Object

        Select Case index
            Case ScheduleType.Float : Return 0.0F
            Case ScheduleType.SignedInteger : Return 0
            Case ScheduleType.UnsignedInteger : Return 0UI
            Case ScheduleType.Enumerated, ScheduleType.Boolean
                ' A missing or non-enum typeValue is replaced by GetSystemType's type for the
                ' kind, which is Occupancy for Boolean.
                If typeValue Is Nothing OrElse Not typeValue.IsEnum Then typeValue = GetSystemType(index)
                ' Enumerated names no enum of its own (System.Enum): Occupancy, as a schedule made Enumerated without one gets.
                If Not typeValue.IsEnum Then typeValue = [Enum].Item("Occupancy")
                For Each item In System.Enum.GetValues(typeValue)
                    Return item
                Next
        End Select

        Return Nothing

    End Function

#End Region


End Class
End Namespace
