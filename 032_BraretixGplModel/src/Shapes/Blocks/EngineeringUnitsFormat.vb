' Port format that renders a value with an engineering unit and stores the unit as its numeric id.
' With no unit it falls back to the base single-value formatting and reports itself invalid.
Namespace Shapes.Blocks
Public Class EngineeringUnitsFormat
    Inherits PortFormat

    Private m_Units As Network.Data.Units.Unit

    Public Property Units() As Network.Data.Units.Unit
        Get
            Return m_Units
        End Get
        Set(ByVal Value As Network.Data.Units.Unit)
            m_Units = Value
        End Set
    End Property

    Public Overrides ReadOnly Property IsValid() As Boolean
        Get
            Return m_Units IsNot Nothing
        End Get
    End Property

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal unit As Network.Data.Units.Unit)
        MyBase.New()

        m_Units = unit
    End Sub

    Public Sub New(ByVal unitId As Network.Data.Units.EngineeringUnits)
        MyBase.New()

        m_Units = Network.Data.Units.UnitsManager.GetUnit(unitId)
    End Sub

    Public Overrides Function GetFormattedText(ByVal value As Single, ByVal project As Project, ByVal precision As Integer, ByVal insertPlaceHolder As Boolean) As String
        If m_Units Is Nothing Then
            Return GetFormattedSingle(value, precision, insertPlaceHolder)
        Else
            Return m_Units.FormatValue(value, precision, insertPlaceHolder)
        End If
    End Function

    Public Overrides Function GetTextToSerialize() As String
        If m_Units Is Nothing Then
            Return String.Empty
        Else
            ' The unit id's integer value is returned as its decimal text, which SetSerializedText
            ' reads back.
            Return CType(m_Units.Id, Integer)
        End If
    End Function

    Public Overrides Sub SetSerializedText(ByVal text As String)
        ' Null or empty text clears the unit. Otherwise the trimmed text is converted to
        ' EngineeringUnits through its integer value, so non-numeric text throws
        ' InvalidCastException.
        If String.IsNullOrEmpty(text) Then
            m_Units = Nothing
        Else
            m_Units = Network.Data.Units.UnitsManager.GetUnit(CType(text.Trim(), Network.Data.Units.EngineeringUnits))
        End If
    End Sub

    Public Overrides Function Clone() As PortFormat
        ' The clone refers to the same Unit object as this instance.
        Return New EngineeringUnitsFormat() With {
            .Units = m_Units
        }
    End Function

    Public Overrides Function ToString() As String
        If m_Units Is Nothing Then
            Return "No Unit"
        Else
            Return "Unit: " & m_Units.Name
        End If
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Equal only to another EngineeringUnitsFormat whose unit compares equal under the Unit =
        ' operator.
        If TypeOf obj Is EngineeringUnitsFormat Then
            Return DirectCast(obj, EngineeringUnitsFormat).Units = Units
        Else
            Return False
        End If
    End Function

End Class
End Namespace
