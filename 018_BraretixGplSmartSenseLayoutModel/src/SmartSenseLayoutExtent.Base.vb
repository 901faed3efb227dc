Option Strict On
Option Explicit On
Option Infer Off

#Region "Base extent"

''' <summary>
''' A width, height or margin requested from the layout. Each kind writes itself as its xml value
''' ("50%", "250‰", "3*", "120"), which is also what ToString gives, so property writers that fall
''' back on ToString write the xml value.
''' </summary>
Public MustInherit Class SmartSenseLayoutExtent

    Private ReadOnly m_Value As Integer

    Protected Sub New(ByVal value As Integer)
        m_Value = value
    End Sub

    Public ReadOnly Property Value As Integer
        Get
            Return m_Value
        End Get
    End Property

#Region "Xml conversions"

    Public MustOverride Function ToXmlValue() As String

    Public Overrides Function ToString() As String
        Return ToXmlValue()
    End Function

#End Region

#Region "Equals overrides"

    Protected MustOverride Function InternalEqual(ByVal other As SmartSenseLayoutExtent) As Boolean

    Protected MustOverride Function InternalGetHashCode() As Integer

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As SmartSenseLayoutExtent = TryCast(obj, SmartSenseLayoutExtent)
        If other Is Nothing Then
            Return False
        End If
        Return InternalEqual(other)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return InternalGetHashCode()
    End Function

    ''' <summary>
    ''' Two missing extents are equal; a missing extent never equals a given one.
    ''' </summary>
    Public Shared Operator =(ByVal left As SmartSenseLayoutExtent, ByVal right As SmartSenseLayoutExtent) As Boolean
        If left Is Nothing Then
            Return right Is Nothing
        End If
        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(ByVal left As SmartSenseLayoutExtent, ByVal right As SmartSenseLayoutExtent) As Boolean
        Return Not (left = right)
    End Operator

#End Region

End Class

#End Region

#Region "Proportional extent"

''' <summary>
''' An extent given as a part of a whole: Value out of Base (100 for percent, 1000 for per mille).
''' Proportions compare by their ratio, so "50%" equals "500‰".
''' </summary>
Public MustInherit Class SmartSenseLayoutProportionalExtent
    Inherits SmartSenseLayoutExtent

    Private ReadOnly m_Base As Integer

    Protected Sub New(ByVal value As Integer, ByVal base As Integer)
        MyBase.New(value)
        m_Base = base
    End Sub

    ''' <summary>
    ''' The whole the value is a part of.
    ''' </summary>
    Public ReadOnly Property Base As Integer
        Get
            Return m_Base
        End Get
    End Property

#Region "Equals overrides"

    Protected Overrides Function InternalEqual(ByVal other As SmartSenseLayoutExtent) As Boolean
        Dim otherProportional As SmartSenseLayoutProportionalExtent = TryCast(other, SmartSenseLayoutProportionalExtent)
        If otherProportional Is Nothing Then
            Return False
        End If
        Return CLng(Me.Value) * otherProportional.Base = CLng(otherProportional.Value) * Me.Base
    End Function

    Protected Overrides Function InternalGetHashCode() As Integer
        Return (CDbl(Me.Value) / Me.Base).GetHashCode()
    End Function

#End Region

End Class

#End Region
