' Holds a multiplier, divider and offset as plain settable values for a unit conversion. The
' parameterless constructor leaves them at 1, 1 and 0. The other constructor stores the three
' arguments as given, without checking them.
Namespace Platforms
    Public Class UnitConversionInfo
        Private m_Multiplier As Double = 1
        Private m_Divider As Double = 1
        Private m_Offset As Double = 0

        Public Property Multiplier() As Double
            Get
                Multiplier = m_Multiplier
            End Get
            Set(ByVal Value As Double)
                m_Multiplier = Value
            End Set
        End Property

        Public Property Divider() As Double
            Get
                Divider = m_Divider
            End Get
            Set(ByVal Value As Double)
                m_Divider = Value
            End Set
        End Property

        Public Property Offset() As Double
            Get
                Offset = m_Offset
            End Get
            Set(ByVal Value As Double)
                m_Offset = Value
            End Set
        End Property

        Public Sub New()
            ' Mandatory for serialization
        End Sub

        Public Sub New(ByVal Multiplier As Double, ByVal Divider As Double, ByVal Offset As Double)
            m_Multiplier = Multiplier
            m_Divider = Divider
            m_Offset = Offset
        End Sub
    End Class
End Namespace
