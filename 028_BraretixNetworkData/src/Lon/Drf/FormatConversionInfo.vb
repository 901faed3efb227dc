Option Explicit On
Option Strict On
Namespace Lon.Drf
    ''' <summary>
    ''' Linear conversion between a raw base value and a displayed value: displayed = base *
    ''' Multiplier + Offset. With the defaults, Multiplier 1 and Offset 0, both directions return
    ''' the input unchanged.
    ''' </summary>
    Public MustInherit Class FormatConversionInfo


#Region "Fields"

        Private m_Multiplier As Double = 1
        Private m_Offset As Double
        Private m_LanguageScope As FileScope
        Private m_LanguageIndex As Integer
        Private m_ProgramId As ProgramIdInfo

#End Region
#Region "Properties"

        Public ReadOnly MustOverride Property Units() As String
        Public ReadOnly MustOverride Property FormatConverter() As FormatConverter

        Public Property Multiplier() As Double
            Get
                Return m_Multiplier
            End Get
            Protected Set(ByVal value As Double)
                m_Multiplier = value
            End Set
        End Property

        Public Property Offset() As Double
            Get
                Return m_Offset
            End Get
            Protected Set(ByVal value As Double)
                m_Offset = value
            End Set
        End Property

        Public Property LanguageScope() As FileScope
            Get
                Return m_LanguageScope
            End Get
            Protected Set(ByVal value As FileScope)
                m_LanguageScope = value
            End Set
        End Property

        Public Property LanguageIndex() As Integer
            Get
                Return m_LanguageIndex
            End Get
            Protected Set(ByVal value As Integer)
                m_LanguageIndex = value
            End Set
        End Property

        Public Property ProgramId() As ProgramIdInfo
            Get
                Return m_ProgramId
            End Get
            Protected Set(ByVal value As ProgramIdInfo)
                m_ProgramId = value
            End Set
        End Property

#End Region

#Region "Constructor"

        Protected Sub New()

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' With Multiplier 0.1 and Offset -40, a base value of 500 gives 10.
        ''' </summary>
        Public Function ConvertValueFromBase(ByVal value As Double) As Double
            Return CDbl(value * Multiplier + Offset)
        End Function

        ''' <summary>
        ''' Inverse of ConvertValueFromBase: 10 gives (10 + 40) / 0.1 = 500. A Multiplier of zero
        ''' yields infinity or NaN rather than an exception.
        ''' </summary>
        Public Function ConvertValueToBase(ByVal value As Double) As Double
            Return CDbl((value - m_Offset) / m_Multiplier)
        End Function

#End Region

    End Class
End Namespace
