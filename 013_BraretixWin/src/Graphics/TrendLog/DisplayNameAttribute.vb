' Attribute that attaches display text to an enum or enum field and keeps the item's text and
' integer forms. The constructor derives both Name and NumericValue from the one object passed in,
' so a caller supplies the enum value only once. DisplayName is set once here, and subclasses such
' as EnumItemAttribute can override it.
Namespace Graphics.TrendLog

    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)> _
    Public Class DisplayNameAttribute
        Inherits Attribute

#Region "Fields"

        Private m_DisplayName As String
        Private m_Name As String
        Private m_NumericValue As Integer

#End Region

#Region "Properties"

        Overridable ReadOnly Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
        End Property

        Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Property NumericValue() As Integer
            Get
                Return m_NumericValue
            End Get
            Set(ByVal value As Integer)
                m_NumericValue = value
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The name must convert with CInt, such as an enum value. Name keeps its text form and
        ''' NumericValue its number.
        ''' </summary>
        Public Sub New(ByVal name As Object, ByVal displayname As String)
            MyBase.New()
            ' ToString runs before CInt, so an enum member Paused with value 3 gives Name "Paused"
            ' and NumericValue 3, and a Nothing argument throws here before any conversion.
            m_Name = name.ToString
            m_DisplayName = displayname
            m_NumericValue = CInt(name)
        End Sub

#End Region

    End Class

End Namespace
