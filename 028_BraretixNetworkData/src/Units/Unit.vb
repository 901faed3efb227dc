' Describes a measurement unit as a linear mapping, through Scale and Offset, onto a reference
' scale. A unit is either loaded from an XML node or built by a subclass such as CustomUnit. The
' class provides conversion, display formatting and comparison. PropertyWithUnits uses
' ConvertValue to move values between stored base units and displayed units, and equality is
' decided by Id alone.
Imports Braretix.Shared.Xml

Namespace Units
    <DebuggerDisplay("Unit, Name={Name}, Group={Group.Name}, Short={ShortName}, Scale={Scale}, Offset={Offset}")>
    Public Class Unit
        Private m_Group As UnitGroup
        Private m_Id As EngineeringUnits
        Private m_Name As String
        Private m_ShortName As String
        Private m_Scale As Double
        Private m_Offset As Double
        Private m_MeasurementSystem As MeasurementSystem

#Region "Properties"

        Public ReadOnly Property Group() As UnitGroup
            Get
                Return m_Group
            End Get
        End Property

        Public ReadOnly Property Id() As EngineeringUnits
            Get
                Return m_Id
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property ShortName() As String
            Get
                Return m_ShortName
            End Get
        End Property

        Public ReadOnly Property Scale() As Double
            Get
                Return m_Scale
            End Get
        End Property

        Public ReadOnly Property Offset() As Double
            Get
                Return m_Offset
            End Get
        End Property

        Public ReadOnly Property MeasurementSystem() As MeasurementSystem
            Get
                Return m_MeasurementSystem
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return String.Format("{0} ({1})", Name, ShortName)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Leaves every field at its default, so Scale and Id are 0 until something fills them.
        ''' Converting into such a unit divides by zero.
        ''' </summary>
        Public Sub New()

            'this is needed for serializer
        End Sub

        Friend Sub New(ByVal group As UnitGroup, ByVal node As System.Xml.XmlNode)
            m_Group = group
            m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)

            ' Starts from the default Id of 0. Integer.TryParse also writes 0 when the text cannot
            ' be parsed, so an unparsable id ends up as 0, not -1.
            Dim id As Integer = CInt(m_Id)
            Integer.TryParse(XmlTools.GetAttributeValue("id", node, -1), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, id)
            m_Id = DirectCast(id, EngineeringUnits)

            ' On a parse failure TryParse stores 0, so a malformed scale becomes 0 rather than 1.
            Double.TryParse(XmlTools.GetAttributeValue("offset", node, 0), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, m_Offset)
            Double.TryParse(XmlTools.GetAttributeValue("scale", node, 1), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, m_Scale)

            m_ShortName = XmlTools.GetAttributeValue("short", node, m_Name)

            Dim system As String = XmlTools.GetAttributeValue("system", node, "si")
            ' The comparison is exact and case-sensitive. Only "si" selects Metric, and any other
            ' value, including "SI", selects US.
            If system = "si" Then
                m_MeasurementSystem = MeasurementSystem.Metric
            Else
                m_MeasurementSystem = MeasurementSystem.US
            End If
        End Sub

        Protected Sub New(ByVal group As UnitGroup, ByVal name As String, ByVal shortName As String, ByVal id As EngineeringUnits, ByVal scale As Double, ByVal offset As Double, ByVal measurementSystem As MeasurementSystem)
            m_Group = group
            m_ShortName = shortName
            m_Name = name
            m_Id = id
            m_Scale = scale
            m_Offset = offset
            m_MeasurementSystem = measurementSystem
        End Sub

        ''' <summary>
        ''' Formats a value according to the current unit.
        ''' </summary>
        Public Function FormatValue(ByVal value As Double) As String
            Return FormatValue(value, 4)
        End Function

        Public Function FormatValue(ByVal value As Double, ByVal precision As Integer) As String
            Return FormatValue(value, precision, False)
        End Function

        ''' <summary>
        ''' A negative precision uses the round-trip "R" format. Otherwise the pattern allows that
        ''' many optional decimals: precision 2 gives "#,0.##", so 1234.5 becomes "1,234.5" with the
        ''' current culture's separators.
        ''' </summary>
        Public Function FormatValue(ByVal value As Double, ByVal precision As Integer, ByVal insertPlaceHolder As Boolean) As String
            'Display NaN ass non value
            If Double.IsNaN(value) Then
                Return "null"
            End If

            Dim formattedValue As String
            Dim formattedPrecision As String
            If precision < 0 Then
                formattedValue = value.ToString("R")
            Else
                formattedPrecision = New String("#"c, precision)
                formattedPrecision = "#,0." & formattedPrecision

                formattedValue = value.ToString(formattedPrecision)
            End If
            Dim formattedUnit As String = " " & Me.ShortName
            If Me.Id = EngineeringUnits.NoUnits Then formattedUnit = String.Empty

            ' This form drops the number and returns "{0}" plus the unit suffix, for the caller to
            ' fill in with String.Format.
            If insertPlaceHolder Then Return "{0}" & formattedUnit
            Return formattedValue & formattedUnit
        End Function


        Public Function ConvertValue(ByVal value As Double, ByVal toUnit As Unit) As Double
            ' Converts through the reference scale: value*Scale+Offset gives the reference value,
            ' then the target's offset is removed and its scale divided out. For example, going
            ' from scale 2, offset 10 to scale 4, offset 2, the value 3 gives (6+10-2)/4 = 3.5.
            ' toUnit must not be Nothing, and a target scale of 0 yields Infinity or NaN.
            Return ((value) * Scale + Offset - toUnit.Offset) / toUnit.Scale
        End Function

        Public Shared Operator =(ByVal unit1 As Unit, ByVal unit2 As Unit) As Boolean
            If unit1 Is Nothing AndAlso unit2 Is Nothing Then Return True
            If unit1 Is Nothing OrElse unit2 Is Nothing Then Return False

            ' Only Id is compared, so units with different scales but the same Id are equal. For
            ' example, any two CustomUnit instances are equal.
            Return unit1.Id = unit2.Id
        End Operator

        Public Shared Operator <>(ByVal unit1 As Unit, ByVal unit2 As Unit) As Boolean
            Return Not unit1 = unit2
        End Operator
    End Class
End Namespace
