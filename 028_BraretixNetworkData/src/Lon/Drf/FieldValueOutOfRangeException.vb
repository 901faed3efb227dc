Imports System.Runtime.Serialization

Namespace Lon.Drf
    ''' <summary>
    ''' Represents the exception that is thrown when attempting to set an <see cref="ArrayType.Index"/>, <see cref="ArrayType.FieldId"/> or an <see cref="ArrayType.EnumText"/> to an invalid value.
    ''' </summary>
    <Serializable()> Public Class FieldValueOutOfRangeException
        Inherits ArgumentOutOfRangeException

#Region " Property Field "

        ''' <summary>
        ''' The field is read-only, so only the constructors below can set it.
        ''' </summary>
        Private m_Field As TreeNodeBase

        ''' <summary>
        ''' The field node where the bad value is present.
        ''' </summary>
        Public ReadOnly Property Field() As TreeNodeBase
            Get
                Return m_Field
            End Get
        End Property
#End Region

#Region " Property BadValue "

        Private m_BadValue As Object

        ''' <summary>
        ''' The bad value.
        ''' </summary>
        Public ReadOnly Property BadValue() As Object
            Get
                Return m_BadValue
            End Get
        End Property
#End Region

#Region " Ctors "

        ''' <summary>
        ''' Constructs a <see cref="FieldValueOutOfRangeException" /> instance.
        ''' </summary>
        ''' <remarks>Given that the arguments passed to this exception a null, the <see cref="Field"/> and <see cref="BadValue"/> are null too.</remarks>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="FieldValueOutOfRangeException" /> instance from a <see cref="SerializationInfo"/> and a <see cref="StreamingContext"/>.
        ''' </summary>
        ''' <remarks>Given that the arguments passed to this exception a null, the <see cref="Field"/> and <see cref="BadValue"/> are null too.</remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="FieldValueOutOfRangeException" /> instance.
        ''' </summary>
        ''' <param name="field">
        ''' The field node where the bad value is present.
        ''' </param>
        ''' <param name="message">The message that describes the error.</param>
        ''' <remarks>Given that the argument passed to this exception a null, the <see cref="BadValue"/> is null too.</remarks>
        Public Sub New(ByVal field As TreeNodeBase, ByVal message As String)
            ' "Value" becomes ParamName, so the exception names the field's value as the faulty
            ' argument rather than a method parameter.
            MyBase.New("Value", message)
            Me.m_Field = field
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="FieldValueOutOfRangeException" /> instance.
        ''' </summary>
        ''' <param name="field">
        ''' The field node where the bad value is present.
        ''' </param>
        ''' <param name="message">The message that describes the error.</param>
        ''' <param name="innerException">The <see cref="Exception" /> that is the cause of the current exception, or Nothing if no inner exception is specified.</param>
        ''' <remarks>Given that the argument passed to this exception a null, the <see cref="BadValue"/> is null too.</remarks>
        Public Sub New(ByVal field As TreeNodeBase, ByVal message As String, ByVal innerException As Exception)
            ' This base overload takes a message and an inner exception, so ParamName stays
            ' Nothing here, unlike in the other field constructors.
            MyBase.New(message, innerException)
            Me.m_Field = field
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="FieldValueOutOfRangeException" /> instance.
        ''' </summary>
        ''' <param name="field">
        ''' The field node where the bad value is present.
        ''' </param>
        ''' <param name="actualValue">The actual value that caused the exception.</param>
        ''' <param name="badValue">The bad value that caused the exception. Most of the time, the <paramref name="actualValue"/> should be equal to the <paramref name="badValue"/>.</param>
        ''' <param name="message">The message that describes the error.</param>
        Public Sub New(ByVal field As TreeNodeBase, ByVal actualValue As Object, ByVal badValue As Object, ByVal message As String)
            ' The base class appends the actual value to Message. BadValue is kept separately, so
            ' a caller can report either value.
            MyBase.New("Value", actualValue, message)
            Me.m_Field = field
            Me.m_BadValue = badValue
        End Sub

#End Region
    End Class
End Namespace
