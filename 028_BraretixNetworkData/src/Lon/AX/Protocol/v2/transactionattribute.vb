Namespace Lon.AX.Protocol.v2
''' <summary>
''' Provides a class that holds information for a BCoS command.
''' </summary>
<AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)> _
Public Class TransactionAttribute
    Inherits Attribute

    Private m_BaseDataType As TransactionDataType
    Private m_AllowHandle As Boolean

    ''' <summary>
    ''' Gets the BCoS base command data type.
    ''' </summary>
    Public ReadOnly Property BaseDataType() As TransactionDataType
        Get
            Return m_BaseDataType
        End Get
    End Property

    ''' <summary>
    ''' Gets the boolean value indicating if handle is allowed for this BCoS command.
    ''' </summary>
    Public ReadOnly Property AllowHandle() As Boolean
        Get
            Return m_AllowHandle
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the TransactionAttribute class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the TransactionAttribute class by using a specific BCoS communication data type.
    ''' </summary>
    ''' <param name="baseDataType">The base data type.</param>
    Public Sub New(baseDataType As TransactionDataType)
        ' The single-argument form always disallows handles.
        Me.New(baseDataType, False)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the TransactionAttribute class by using a specific BCoS communication data type and the handle indicator..
    ''' </summary>
    ''' <param name="baseDataType">The base data type.</param>
    Public Sub New(baseDataType As TransactionDataType, allowHandle As Boolean)
        m_BaseDataType = baseDataType
        m_AllowHandle = allowHandle
    End Sub

    ''' <summary>
    ''' Gets the TransactionAttribute from a BCoS transaction command.
    ''' </summary>
    ''' <param name="command">The BCoS transaction command.</param>
    ''' <returns>The TransactionAttribute.</returns>
    Public Shared Function FromTransactionCommand(command As TransactionCommand) As TransactionAttribute

        ' This default is returned when the enum member has no attribute: BaseDataType is the zero
        ' value and AllowHandle is False.
        Dim result As TransactionAttribute = New TransactionAttribute()
        Dim tag As Object
        Dim fields As Object()

        ' The field is looked up by the member name. A value that is not a single defined member
        ' has no such field, so GetField returns Nothing and this line throws
        ' NullReferenceException.
        fields = command.GetType().GetField(command.ToString()).GetCustomAttributes(GetType(TransactionAttribute), True)

        ' AllowMultiple is False, so at most one attribute exists and the first is taken.
        For Each tag In fields
            result = CType(tag, TransactionAttribute)
            Exit For
        Next

        Return result

    End Function
End Class
End Namespace
