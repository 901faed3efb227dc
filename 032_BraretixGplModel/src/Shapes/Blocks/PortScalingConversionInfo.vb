' Conversion with a fixed multiplier and offset that ignore the project and stay unchanged when
' the measurement system changes.
Namespace Shapes.Blocks
Public Class PortScalingConversionInfo
    Inherits PortConversionInfo

    ''' <summary>
    ''' The parameterless constructor leaves the multiplier at 1 and the offset at 0.
    ''' </summary>
    Private m_Multiplier As Double = 1
    Private m_Offset As Double

    Public Property Multiplier() As Double
        Get
            Return m_Multiplier
        End Get
        Set(ByVal Value As Double)
            m_Multiplier = Value
        End Set
    End Property

    Public Property Offset() As Double
        Get
            Return m_Offset
        End Get
        Set(ByVal Value As Double)
            m_Offset = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal newMultiplier As Double, ByVal newOffset As Double)
        MyBase.New()

        m_Multiplier = newMultiplier
        m_Offset = newOffset
    End Sub

    Public Overrides Function GetConversionMultiplier(ByVal project As Project) As Double
        Return Multiplier
    End Function

    Public Overrides Function GetConversionOffset(ByVal project As Project) As Double
        Return Offset
    End Function

    ''' <summary>
    ''' Overridden as empty, so switching the measurement system keeps the configured values.
    ''' </summary>
    Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As Braretix.Network.Data.MeasurementSystem)

    End Sub

    Public Overrides Function Clone() As PortConversionInfo
        ' Copies both values into a new instance, so the clone can be changed independently.
        Return New PortScalingConversionInfo(Me.Multiplier, Me.Offset)
    End Function

End Class
End Namespace
