' Describes a numeric range for the NeuronChip platform that keeps the device's raw limits next to
' the scaled limits held by the Range base. The constructors compute the scaled limits from the
' raw ones once, using ScaleA, ScaleB and ScaleC. Setting a scale or a raw limit later only
' updates the field and does not recompute MinValue or MaxValue.
Namespace Platforms.NeuronChip
    Public Class NeuronChipRange
        Inherits Range

        Private m_ScaleA As Double
        Private m_ScaleB As Double
        Private m_ScaleC As Double
        ' The raw limits are held as Double.
        Private m_MinValueRaw As Double
        Private m_MaxValueRaw As Double

        Public Property ScaleA() As Double
            Get
                ScaleA = m_ScaleA
            End Get
            Set(ByVal Value As Double)
                m_ScaleA = Value
            End Set
        End Property

        Public Property ScaleB() As Double
            Get
                ScaleB = m_ScaleB
            End Get
            Set(ByVal Value As Double)
                m_ScaleB = Value
            End Set
        End Property

        Public Property ScaleC() As Double
            Get
                ScaleC = m_ScaleC
            End Get
            Set(ByVal Value As Double)
                m_ScaleC = Value
            End Set
        End Property

        Public Property MinRawValue() As Integer
            Get
                ' CInt rounds the stored Double to the nearest integer, and halves go to the even
                ' neighbour, so a raw limit of 2.5 reads back as 2.
                MinRawValue = CInt(m_MinValueRaw)
            End Get
            Set(ByVal Value As Integer)
                m_MinValueRaw = Value
            End Set
        End Property

        Public Property MaxRawValue() As Integer
            Get
                MaxRawValue = CInt(m_MaxValueRaw)
            End Get
            Set(ByVal Value As Integer)
                m_MaxValueRaw = Value
            End Set
        End Property

        Public Sub New(ByVal minValue As Double, ByVal maxValue As Double)
            ' Raw and scaled limits are equal here because ScaleA is 1 and ScaleB and ScaleC stay
            ' at 0, so the formula gives 1 * 10^0 * (raw + 0) = raw.
            MyBase.New(CType(minValue, Single), CType(maxValue, Single))
            m_ScaleA = 1
            m_MinValueRaw = minValue
            m_MaxValueRaw = maxValue
        End Sub

        Public Sub New(ByVal minRawValue As Double, ByVal maxRawValue As Double, ByVal scaleA As Double, ByVal scaleB As Double, Optional ByVal scaleC As Double = 0)
            m_MinValueRaw = minRawValue
            ' The scaled value is ScaleA * 10^ScaleB * (raw + ScaleC), narrowed to Single. For
            ' example, raw 10 with ScaleA 0.5, ScaleB 1 and ScaleC 2 gives 0.5 * 10 * 12 = 60.
            MinValue = CType(scaleA * (10 ^ scaleB) * (minRawValue + scaleC), Single)
            m_MaxValueRaw = maxRawValue
            MaxValue = CType(scaleA * (10 ^ scaleB) * (maxRawValue + scaleC), Single)
            m_ScaleA = scaleA
            m_ScaleB = scaleB
            m_ScaleC = scaleC
        End Sub

    End Class
End Namespace
