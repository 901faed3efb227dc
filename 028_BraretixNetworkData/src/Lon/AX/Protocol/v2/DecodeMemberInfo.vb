' Pairs a reflected field or property with its decoding attribute, so the encoder and decoder can
' read, write and type-check a member without caring which kind it is. The constructor rejects
' every other member kind, so each accessor only needs the PropertyInfo and FieldInfo branches and
' its final Nothing fallback is not reached.
Option Explicit On
Option Strict On

Imports System.Reflection

Namespace Lon.AX.Protocol.v2

    Public Class DecodeMemberInfo

        Public ReadOnly Property MemberInfo As MemberInfo

        Public ReadOnly Property DecodeInfo As DecodableAttribute

        ''' <summary>
        ''' This is the declared type, not the runtime type of the current value; the decoder uses
        ''' it for enum detection and Convert.ChangeType targets.
        ''' </summary>
        Public ReadOnly Property MemberType As Type
            Get

                If TypeOf (MemberInfo) Is PropertyInfo Then
                    Return CType(MemberInfo, PropertyInfo).PropertyType

                ElseIf TypeOf (MemberInfo) Is FieldInfo Then
                    Return CType(MemberInfo, FieldInfo).FieldType

                End If

                Return Nothing

            End Get
        End Property

        Public Sub New(memberInfo As MemberInfo, decodeInfo As DecodableAttribute)

            Me.MemberInfo = memberInfo
            Me.DecodeInfo = decodeInfo
            If Not TypeOf (memberInfo) Is PropertyInfo And Not TypeOf (memberInfo) Is FieldInfo Then
                Throw New NotSupportedException("The memberInfo must be either a FieldInfo or a PropertyInfo.")

            End If

        End Sub

        Public Function GetValue(onObject As Object) As Object

            ' Properties are read and written with no index arguments, so only non-indexed
            ' properties work here.
            If TypeOf (MemberInfo) Is PropertyInfo Then
                Return CType(MemberInfo, PropertyInfo).GetValue(onObject, Nothing)
            ElseIf TypeOf (MemberInfo) Is FieldInfo Then
                Return CType(MemberInfo, FieldInfo).GetValue(onObject)

            End If
            Return Nothing  ' We shouldn't get here

        End Function

        Public Sub SetValue(onObject As Object, value As Object)

            If TypeOf (MemberInfo) Is PropertyInfo Then
                CType(MemberInfo, PropertyInfo).SetValue(onObject, value, Nothing)
            ElseIf TypeOf (MemberInfo) Is FieldInfo Then
                CType(MemberInfo, FieldInfo).SetValue(onObject, value)

            End If

        End Sub

        ''' <summary>
        ''' The result depends on the attribute's runtime type, not the member's type, so a list
        ''' member marked with a plain DecodableAttribute goes down the scalar path.
        ''' </summary>
        Public Function IsCollection() As Boolean

            If TypeOf (DecodeInfo) Is DecodableCollectionAttribute Then
                Return True

            Else
                Return False

            End If

        End Function


    End Class

End Namespace
