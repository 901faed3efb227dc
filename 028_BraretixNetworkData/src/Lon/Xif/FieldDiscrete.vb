Imports System.Xml.Serialization

Namespace Lon.Xif
    ''' <summary>
    ''' Manipulate value by using a out-off list 
    ''' </summary>
    Public Class FieldDiscrete : Inherits Field
        ''' <summary>
        ''' Items list that represents the out-of list.
        ''' </summary>
        Private m_Items As List(Of String)

        ''' <summary>
        ''' Gets List of item's out-off list
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Items() As List(Of String)
            Get
                ' Created on first use, so Items is never Nothing.
                If m_Items Is Nothing Then m_Items = New List(Of String)()
                Return m_Items
            End Get
        End Property

        ''' <summary>
        ''' Field Constructor.
        ''' </summary>
        ''' <param name="value">Attached item's attribute.</param>
        Public Sub New(value As DisplayNameAttribute)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Inherited by Field descendants.
        ''' Use this method to apply reflexion process.
        ''' <seealso cref="Field.InitializeType"/>
        ''' </summary>
        Protected Overrides Sub InitializeType()
            ' Select Case True runs the first branch whose type test matches, so branch order
            ' decides which attribute type wins when one derives from another.
            Select Case (True)
                ' Constant attributes give a one-item list whose only item is also the default.
                Case TypeOf Attribute Is ConstantStringValueAttribute : Items.Add((DirectCast(Attribute, ConstantStringValueAttribute)).Value) : DefaultValue = Items(0) : Constant = True
                Case TypeOf Attribute Is ConstantValueAttribute : Items.Add((DirectCast(Attribute, ConstantValueAttribute)).NumericValue.ToString()) : DefaultValue = Items(0) : Constant = True
                Case TypeOf Attribute Is BooleanValueAttribute
                    ' Booleans are kept as the strings "0" and "1"; the integers are converted on
                    ' Add.
                    Items.Add(0)
                    Items.Add(1)
                    ' Default is 1 when the attribute default is True, otherwise 0.
                    DefaultValue = IIf(DirectCast(Attribute, BooleanValueAttribute).DefaultValue = True, 1, 0)
                Case TypeOf Attribute Is DiscreteValueAttribute
                    Dim discreteAttribute = DirectCast(Attribute, DiscreteValueAttribute)
                    For Each item In discreteAttribute.Value
                        Items.Add(item)
                    Next
                    DefaultValue = discreteAttribute.DefaultValue
            End Select

            Value = DefaultValue
        End Sub

        ''' <summary>
        ''' Inherited by Field descendants.
        ''' Use this method to perform validation.
        ''' <seealso cref="Field.Validate"/>
        ''' </summary>
        Public Overrides Function Validate() As Boolean
            LastError = String.Empty

            If Value Is Nothing Then
                LastError = "The value is not set."
                Return False
            End If

            ' Match is case-sensitive on the string form, while SetValue ignores case.
            For Each item As String In Items
                If item.Equals(Value.ToString) Then Return True
            Next

            LastError = "The value is not in the list."
            Return False
        End Function

        ''' <summary>
        ''' Inherited by Field descendants.
        ''' Use this method to manipulate value and make it explicit.
        ''' <seealso cref="Field.SetValue"/>
        ''' </summary>
        ''' <param name="value">Field's value.</param>
        Public Overrides Sub SetValue(value As String)
            ' Null or empty input keeps the current value.
            If String.IsNullOrEmpty(value) Then Return

            Select Case (True)
                Case TypeOf Attribute Is BooleanValueAttribute
                    If IsNumeric(value) Then
                        ' Any nonzero number maps to 1, e.g. "5" or "-2" gives 1 and "0" gives 0.
                        Me.Value = IIf(CInt(value) = 0, 0, 1)
                    Else
                        Select Case value.ToLower()
                            ' "true" or the attribute's TrueValue, in any case, gives 1; every
                            ' other word gives 0.
                            Case "true", DirectCast(Attribute, BooleanValueAttribute).TrueValue.ToLower() : Me.Value = 1
                            Case Else : Me.Value = 0
                        End Select
                    End If
                Case TypeOf Attribute Is DiscreteValueAttribute
                    For Each item As String In Items
                        ' A case-insensitive match stores the list's own spelling; no match keeps
                        ' the current value.
                        If item.ToLower().Equals(value.ToLower()) Then Me.Value = item
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Inherited by Field descendants.
        ''' Use this method to get definition value (original XIF description value).
        ''' <seealso cref="Field.GetDefinitionValue"/>
        ''' </summary>
        ''' <returns>Definition value.</returns>
        Public Overrides Function GetDefinitionValue() As String
            Dim result As BooleanValueAttribute = TryCast(Attribute, BooleanValueAttribute)
            If result Is Nothing Then Return MyBase.GetDefinitionValue()

            ' Numeric coding writes 0 or 1: any nonzero value gives 1.
            If result.CodeAsNumeric Then Return Math.Sign(Math.Abs(CInt(Value)))
            ' Only the value "1" writes TrueValue; anything else writes FalseValue.
            Return If(Value = "1", result.TrueValue, result.FalseValue)
        End Function
        ''' <summary>
        ''' Inherited by Field descendants.
        ''' Use this method to get numeric value.
        ''' <seealso cref="Field.GetNumericValue"/>
        ''' </summary>
        ''' <returns>Numeric value.</returns>
        Public Overrides Function GetNumericValue() As String
            Dim result As BooleanValueAttribute = TryCast(Attribute, BooleanValueAttribute)
            ' Non-boolean attributes return the definition value.
            If result Is Nothing Then Return MyBase.GetDefinitionValue()

            If result.CodeAsNumeric Then Return Math.Sign(Math.Abs(CInt(Value)))

            If IsNumeric(Value) Then
                ' Numeric values give 1 only for 1 or -1, e.g. 2 gives 0.
                Return IIf(Math.Abs(CInt(Value)) = 1, 1, 0)
            End If

            ' Text is compared with TrueValue ignoring case.
            Return IIf(result.TrueValue.ToLower().Equals(Value.ToString().ToLower()), 1, 0)
        End Function

    End Class
End Namespace
