' Base attribute that holds an owner object, a display name, a numeric value and the field type
' used to present it. The link, discrete and constant attributes derive from it. IsVariable
' returns True unless a derived class overrides it.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + (AttributeTargets.Property + AttributeTargets.Field)))>
    Public Class DisplayNameAttribute
        Inherits Attribute

#Region "Constructors"

        Public Sub New(owner As Object, numericvalue As Integer, displayname As String)
            MyBase.New()
            Me.Owner = owner
            Me.DisplayName = displayname
            Me.NumericValue = numericvalue
        End Sub

        Public Sub New(owner As Object, displayname As String)
            MyBase.New()
            Me.Owner = owner
            Me.DisplayName = displayname
            ' NumericValue is set only when IsNumeric accepts the owner, so for any other owner it
            ' stays 0. For example, owner 3 gives 3.0.
            If IsNumeric(Me.Owner) Then Me.NumericValue = CDbl(Me.Owner)
        End Sub

        Public Sub New(owner As Object)
            ' ToString is called on the owner directly, so a Nothing owner throws
            ' NullReferenceException.
            Me.New(owner, owner.ToString)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Nothing is assigned here; this stays Nothing unless a derived constructor or a caller
        ''' sets it.
        ''' </summary>
        Public Property FieldType As Type

        Public Property DisplayName As String

        Public Property Owner() As Object
            Set(value As Object)
                m_Owner = value
            End Set
            Get
                Return m_Owner
            End Get
        End Property
        Private m_Owner As Object

        Public Property NumericValue As Double

#End Region

#Region " Functions "

        'When it returns true, Networks -> NetworkSegments -> Devices -> Member -> Field
        ' when it returns false, Networks -> NetworkSegments -> Devices -> Device
        Public Overridable Function IsVariable() As Boolean
            Return True
        End Function

#End Region

    End Class
End Namespace
