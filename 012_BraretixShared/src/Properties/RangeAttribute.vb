Imports System.Xml
Imports System.Globalization

Namespace Properties

    ''' <summary>
    ''' Attribute used to define a value range for a property.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class RangeAttribute : Inherits ValidatorAttribute : Implements IXmlWritableAttribute

#Region " Private Members "

        ''' <summary>
        ''' The minimum value of the range.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_MinimumValue As Double = Double.NegativeInfinity

        ''' <summary>
        ''' The maximum value of the range.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_MaximumValue As Double = Double.PositiveInfinity

        ''' <summary>
        ''' Indicates is the null value is allowed.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_AllowNull As Boolean = True

        ''' <summary>
        ''' The null value.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_NullValue As Double = Double.NaN

        ''' <summary>
        ''' The representation for the null value.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_NullText As String = "null"

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the minimum value of the range.
        ''' </summary>
        Public ReadOnly Property MinimumValue() As Double
            Get
                ' Stays at negative infinity when a constructor without bounds is used, so no
                ' value is too small.
                Return Me.m_MinimumValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum value of the range.
        ''' </summary>
        Public ReadOnly Property MaximumValue() As Double
            Get
                ' Stays at positive infinity when a constructor without bounds is used, so no
                ' value is too large.
                Return Me.m_MaximumValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the allow null flag.
        ''' </summary>
        Public ReadOnly Property AllowNull() As Boolean
            Get
                Return Me.m_AllowNull
            End Get
        End Property

        ''' <summary>
        ''' Gets the null value.
        ''' </summary>
        Public ReadOnly Property NullValue() As Double
            Get
                Return Me.m_NullValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the null text.
        ''' </summary>
        Public ReadOnly Property NullText() As String
            Get
                Return Me.m_NullText
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the RangeAttribute class.
        ''' </summary>
        ''' <param name="minimumValue">The minimum value of the range.</param>
        ''' <param name="maximumValue">The maximum value of the range.</param>
        Public Sub New(ByVal minimumValue As Double, ByVal maximumValue As Double)

            ' The bounds are not compared with each other; if minimumValue exceeds maximumValue,
            ' every value other than an allowed null value is rejected.
            Me.m_MinimumValue = minimumValue
            Me.m_MaximumValue = maximumValue

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the RangeAttribute class.
        ''' </summary>
        ''' <param name="minimumValue">The minimum value of the range.</param>
        ''' <param name="maximumValue">The maximum value of the range.</param>
        ''' <param name="allowNull">The allow null value.</param>
        Public Sub New(ByVal minimumValue As Double, ByVal maximumValue As Double, ByVal allowNull As Boolean)

            Me.m_MinimumValue = minimumValue
            Me.m_MaximumValue = maximumValue
            Me.m_AllowNull = allowNull

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the RangeAttribute class.
        ''' </summary>
        ''' <param name="minimumValue">The minimum value of the range.</param>
        ''' <param name="maximumValue">The maximum value of the range.</param>
        ''' <param name="allowNull">The allow null value.</param>
        ''' <param name="nullValue">The null value.</param>
        ''' <param name="nullText">The null text.</param>
        Public Sub New(ByVal minimumValue As Double, ByVal maximumValue As Double, ByVal allowNull As Boolean, ByVal nullValue As Double, ByVal nullText As String)

            Me.m_MinimumValue = minimumValue
            Me.m_MaximumValue = maximumValue
            Me.m_AllowNull = allowNull
            Me.m_NullValue = nullValue
            Me.m_NullText = nullText

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the RangeAttribute class.
        ''' </summary>
        ''' <param name="allowNull">The allow null value.</param>
        Public Sub New(ByVal allowNull As Boolean)

            ' Only null handling is set here; the range stays open at both ends and the null value
            ' stays NaN.
            Me.m_AllowNull = allowNull

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the RangeAttribute class.
        ''' </summary>
        ''' <param name="allowNull">The allow null value.</param>
        ''' <param name="nullValue">The null value.</param>
        ''' <param name="nullText">The null text.</param>
        Public Sub New(ByVal allowNull As Boolean, ByVal nullValue As Double, ByVal nullText As String)

            Me.m_AllowNull = allowNull
            Me.m_NullValue = nullValue
            Me.m_NullText = nullText

        End Sub

        ''' <summary>
        ''' Serializes the good configuration to XML.
        ''' </summary>
        ''' <param name="writer">XmlTextWriter used to write the XML file.</param>
        Public Sub WriteToXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlWritableAttribute.WriteToXml

            ' Invariant culture keeps the decimal point as '.', so 0.5 is written as "0.5" on any
            ' machine; open bounds are written as "-Infinity" and "Infinity".
            writer.WriteAttributeString("minValue", Me.MinimumValue.ToString(CultureInfo.InvariantCulture))
            writer.WriteAttributeString("maxValue", Me.MaximumValue.ToString(CultureInfo.InvariantCulture))

        End Sub

        ''' <summary>
        ''' Serializes the good configuration to XML.
        ''' </summary>
        ''' <param name="node">XmlNode used to write the XML file.</param>
        Public Sub WriteToXml(ByVal node As XmlNode) Implements IXmlWritableAttribute.WriteToXml

            ' Only the bounds are written; AllowNull, NullValue and NullText are not. Appending an
            ' attribute whose name already exists on the node replaces it instead of adding a
            ' second one.
            Dim attribute As XmlNode

            attribute = node.OwnerDocument.CreateAttribute("minValue")
            attribute.Value = Me.MinimumValue.ToString(CultureInfo.InvariantCulture)
            node.Attributes.Append(attribute)

            attribute = node.OwnerDocument.CreateAttribute("maxValue")
            attribute.Value = Me.MaximumValue.ToString(CultureInfo.InvariantCulture)
            node.Attributes.Append(attribute)

        End Sub

        ''' <summary>
        ''' Validate the value.
        ''' </summary>
        ''' <param name="prop">The ObjectProperty be validated.</param>
        ''' <param name="value">The value to be validated.</param>
        ''' <returns>The (corrected if needed) value.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Validate(ByVal prop As ObjectProperty, ByVal value As Object) As Object

            ' NaN never equals NaN, so a NaN null value has to be caught here; the equality test
            ' further down could not match it. CDbl turns Nothing into 0.
            If Double.IsNaN(CDbl(value)) AndAlso Double.IsNaN(Me.NullValue) Then
                If Me.AllowNull Then
                    Return value
                Else
                    Throw New ArgumentException(String.Format("The value {0} is not allowed.", Me.NullText), "value")
                End If

            Else

                ' Value and bounds are rounded to 8 decimals so tiny floating-point noise passes:
                ' 1.000000001 rounds to 1 and fits a maximum of 1.
                Dim valueDouble As Double = System.Math.Round(Convert.ToDouble(value), 8)
                'minimum value
                Dim minimumValueDouble As Double = System.Math.Round(Me.MinimumValue, 8)
                'maximum value
                Dim maximumValueDouble As Double = System.Math.Round(Me.MaximumValue, 8)
                'check if value is the gap...
                If Me.AllowNull AndAlso valueDouble = Me.NullValue Then
                    'if value is OK, nothing to do
                ElseIf valueDouble < minimumValueDouble OrElse valueDouble > maximumValueDouble Then
                    'if the value is not OK, throw an exception
                    Throw New ArgumentOutOfRangeException("value", String.Format("The value {0} is not inside the range [{1} - {2}].", valueDouble.ToString, minimumValueDouble.ToString, maximumValueDouble.ToString))
                End If

            End If

            ' The caller gets the original, unrounded value; this validator only accepts or
            ' throws, it never corrects.
            Return value

        End Function

#End Region 'Public Methods

    End Class 'RangeAttribute

End Namespace 'Braretix.Shared.Properties
