' Signals that a firmware file failed validation, and can carry a FirmwareStatus value describing
' the failure.
Imports System.Runtime.Serialization

Namespace Platforms.Bacnet
    <Serializable()>
    Public Class FirmwareValidationException
        Inherits Exception
#Region " Private Members "

        ''' <summary>
        ''' Only the constructor that takes a status sets this; every other constructor, including
        ''' the serialization one, leaves the enum's default value.
        ''' </summary>
        Private m_FirmwareStatus As FirmwareStatus

#End Region ' Private Members

#Region " Public Properties "

        Public ReadOnly Property FirmwareStatus As FirmwareStatus
            Get
                Return m_FirmwareStatus
            End Get
        End Property

#End Region ' Public Properties

#Region " Constructors "

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

        End Sub

        Public Sub New(message As String)
            MyBase.New(message)

        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)

        End Sub

        ''' <summary>
        ''' Chains to the message and inner-exception constructor, then records the status.
        ''' </summary>
        Public Sub New(message As String, innerException As Exception, firmwareStatus As FirmwareStatus)

            Me.New(message, innerException)
            m_FirmwareStatus = firmwareStatus

        End Sub

        Public Sub New()
            MyBase.New()

        End Sub

#End Region ' Constructors

    End Class
End Namespace
