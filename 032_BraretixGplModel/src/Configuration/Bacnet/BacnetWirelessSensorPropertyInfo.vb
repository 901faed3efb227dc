' Holds one wireless sensor property read from a UserProperty or SystemProperty XML element: type,
' name, bound property path, unit, numeric range, default value, repeat target and enumeration
' labels. The constructor reads each attribute once and falls back to a default when one is
' missing. The read-only properties then return those fields unchanged.
Imports Braretix.Shared

Namespace Configuration.Bacnet
Public Class BacnetWirelessSensorPropertyInfo

#Region "Fields"

    Private m_Type As BacnetWirelessSensorPropertyType
    Private m_Name As String
    Private m_NameSize As Integer
    Private m_BoundProperty As String
    Private m_UnitId As Integer
    Private m_MinimumValue As Double
    Private m_MaximumValue As Double
    ''' <summary>
    ''' Filled from the values attribute and keyed by each entry's number. It stays empty when the
    ''' attribute is absent, and the property returns this same dictionary.
    ''' </summary>
    Private m_EnumerationValues As New Dictionary(Of Double, String)
    Private m_RepeatNode As String
    ''' <summary>
    ''' Holds the raw attribute value, or Nothing when there is no value attribute; nothing is
    ''' converted here.
    ''' </summary>
    Private m_DefaultValue As Object
    ''' <summary>
    ''' True only when the element is named UserProperty, in any letter case.
    ''' </summary>
    Private m_IsVisible As Boolean
    Private m_IsSyncWithProjectUnit As Boolean

#End Region

#Region "Properties"

    Public ReadOnly Property Type() As BacnetWirelessSensorPropertyType
        Get
            Return m_Type
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property NameSize() As Integer
        Get
            Return m_NameSize
        End Get
    End Property

    Public ReadOnly Property BoundProperty() As String
        Get
            Return m_BoundProperty
        End Get
    End Property

    Public ReadOnly Property UnitId() As Integer
        Get
            Return m_UnitId
        End Get
    End Property

    Public ReadOnly Property MinimumValue() As Double
        Get
            Return m_MinimumValue
        End Get
    End Property

    Public ReadOnly Property MaximumValue() As Double
        Get
            Return m_MaximumValue
        End Get
    End Property

    Public ReadOnly Property EnumerationValues() As Dictionary(Of Double, String)
        Get
            Return m_EnumerationValues
        End Get
    End Property

    Public ReadOnly Property RepeatNode() As String
        Get
            Return m_RepeatNode
        End Get
    End Property

    Public ReadOnly Property IsVisibleToUser() As Boolean
        Get
            Return m_IsVisible
        End Get
    End Property

    Public ReadOnly Property DefaultValue() As Object
        Get
            Return m_DefaultValue
        End Get
    End Property

    Public ReadOnly Property IsSyncWithProjectUnit() As Boolean
        Get
            Return m_IsSyncWithProjectUnit
        End Get
    End Property

#End Region

#Region "Constructors"

    '''<summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal node As Xml.XmlNode)
        m_Name = Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
        ' A missing nameSize gives -1, and a non-numeric value makes Integer.Parse throw out of
        ' the constructor.
        m_NameSize = Integer.Parse(Xml.XmlTools.GetAttributeValue("nameSize", node, -1))
        m_BoundProperty = Xml.XmlTools.GetAttributeValue("bindTo", node, String.Empty)
        ' A missing unitId falls back to the number of EngineeringUnits.noUnits.
        m_UnitId = Integer.Parse(Xml.XmlTools.GetAttributeValue("unitId", node, Network.Data.Units.EngineeringUnits.noUnits))
        ' The fallback is Double.MinValue written round-trip in the invariant culture, so it
        ' parses back exactly and a missing bound leaves that side of the range open; maxValue
        ' works the same way.
        m_MinimumValue = Double.Parse(Xml.XmlTools.GetAttributeValue("minValue", node, Double.MinValue.ToString("r", System.Globalization.CultureInfo.InvariantCulture)), System.Globalization.CultureInfo.InvariantCulture)
        m_MaximumValue = Double.Parse(Xml.XmlTools.GetAttributeValue("maxValue", node, Double.MaxValue.ToString("r", System.Globalization.CultureInfo.InvariantCulture)), System.Globalization.CultureInfo.InvariantCulture)
        m_RepeatNode = Xml.XmlTools.GetAttributeValue("repeat", node, String.Empty)
        m_DefaultValue = Xml.XmlTools.GetAttributeValue("value", node, Nothing)
        m_IsSyncWithProjectUnit = Xml.XmlTools.GetAttributeValue("syncUnitWithProject", node, False)
        m_IsVisible = node.Name.Equals("UserProperty", StringComparison.InvariantCultureIgnoreCase)
        ' Without a type attribute, m_Type keeps its default of 0, which is Numeric.
        If Xml.XmlTools.GetAttributeValue("type", node, String.Empty) <> String.Empty Then
            Try
                ' Parsing ignores case and also accepts a numeric string. Any other unknown name
                ' throws, and the catch stores -1, which matches no member.
                m_Type = CType([Enum].Parse(GetType(BacnetWirelessSensorPropertyType), Xml.XmlTools.GetAttributeValue("type", node), True), BacnetWirelessSensorPropertyType)
            Catch ex As Exception
                'Invalid type
                m_Type = -1
            End Try
        End If
        ' The values attribute is a list of number=label pairs separated by semicolons; for
        ' example, "0=Off;1=On" maps 0 to Off and 1 to On. A missing attribute splits into one
        ' empty entry, which the check below drops.
        Dim values As String() = Xml.XmlTools.GetAttributeValue("values", node, String.Empty).Split(";"c)
        For Each value As String In values
            Dim keyValuePair As String() = value.Split("="c)
            Dim enumValue As Double
            ' An entry needs exactly one '=' and a key that parses in the invariant culture with
            ' thousands separators allowed, so "1,000=High" gets key 1000. A label containing '='
            ' loses its whole entry.
            If keyValuePair.Length = 2 AndAlso Double.TryParse(keyValuePair(0), System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, enumValue) Then
                ' Add throws on a repeated key, so two entries with the same number abort
                ' construction.
                EnumerationValues.Add(enumValue, keyValuePair(1))
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
