' Attributes that mark fields and properties of message classes for binary decoding and encoding.
' MessageDecoder and MessageEncoder read them through the DecodeMemberInfo entries that
' MessageInfoDictionary returns. A plain DecodableAttribute describes one Integer, Short, String
' or Raw value, and DecodableCollectionAttribute describes a list of nested messages.
Option Explicit On
Option Strict On


Namespace Lon.AX.Protocol.v2

    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public Class DecodableAttribute
        Inherits Attribute

        Public ReadOnly Property DecodeOrder As Integer

        ''' <summary>
        ''' For String and Raw members, this names an Integer or Short member decoded earlier whose
        ''' value gives the byte length; the encoder uses the same name to find that length member
        ''' and refresh it.
        ''' </summary>
        Public ReadOnly Property ByteSizeMemberName As String

        Public ReadOnly Property DataType As TransactionDataType

        Public Sub New(decodeOrder As Integer, byteSizeMemberName As String, dataType As TransactionDataType)

            Me.DecodeOrder = decodeOrder
            Me.ByteSizeMemberName = byteSizeMemberName
            Me.DataType = dataType

        End Sub

    End Class

    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public Class DecodableCollectionAttribute
        Inherits DecodableAttribute

        ''' <summary>
        ''' When this is empty, the decoder reads elements until the data runs out instead of
        ''' reading a fixed count.
        ''' </summary>
        Public ReadOnly Property NumberOfElementsMemberName As String

        Public ReadOnly Property MessageInfoType As Type

        ''' <summary>
        ''' The decoder skips this many bytes before each element.
        ''' </summary>
        Public ReadOnly Property ByteOffset As Integer

        Public Sub New(decodeOrder As Integer, numberOfElementsMemberName As String, messageInfoType As Type)

            MyClass.New(decodeOrder, numberOfElementsMemberName, messageInfoType, 0)

        End Sub


        Public Sub New(decodeOrder As Integer, numberOfElementsMemberName As String, messageInfoType As Type, byteOffset As Integer)

            ' The base DataType is Unknown because encoder and decoder check IsCollection before
            ' DataType, so collection members are never routed by DataType.
            MyBase.New(decodeOrder, CStr(0), TransactionDataType.Unknown)
            Me.NumberOfElementsMemberName = numberOfElementsMemberName
            Me.MessageInfoType = messageInfoType
            Me.ByteOffset = byteOffset

        End Sub

    End Class


End Namespace
