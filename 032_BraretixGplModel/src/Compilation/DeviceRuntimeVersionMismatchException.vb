Imports System.Runtime.Serialization

Namespace Compilation
    ''' <summary>
    ''' Exception raised when there is a version mismatch between the current module version and the device module version.
    ''' </summary>
    <Serializable()>
    Public Class DeviceRuntimeVersionMismatchException
        Inherits ApplicationException
#Region "Properties"

        ''' <summary>
        ''' Gets the runtime version found on the device.  
        ''' </summary>
        Public ReadOnly Property DeviceVersion As Object
            Get
                ' Returned as Object, so the Integer field is boxed. Cast back to Integer before
                ' comparing or doing arithmetic.
                Return m_deviceVersion
            End Get

        End Property
        ''' <summary>
        ''' Stays 0 when the parameterless or serialization constructor is used.
        ''' </summary>
        Private m_deviceVersion As Integer


        ''' <summary>
        ''' Gets the runtime version expected by the application.  
        ''' </summary>
        Public ReadOnly Property ApplicationVersion As Object
            Get
                ' Boxed the same way as DeviceVersion.
                Return m_applicationVersion
            End Get

        End Property
        Private m_applicationVersion As Integer

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRuntimeVersionMismatchException"></see> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRuntimeVersionMismatchException"></see> class.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' Neither version is read from the serialization data, so both are 0 after
            ' deserialization.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRuntimeVersionMismatchException"></see> class.
        ''' </summary>
        ''' <param name="message">The error message string.</param>
        ''' <param name="deviceVersion">The device version.</param>
        ''' <param name="applicationVersion">The application version.</param>
        Public Sub New(message As String, deviceVersion As Integer, applicationVersion As Integer)
            MyBase.New(message)
            ' The fields are plain Integers that are set only here and in the four-argument
            ' constructor.
            Me.m_deviceVersion = deviceVersion
            Me.m_applicationVersion = applicationVersion
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DeviceRuntimeVersionMismatchException"></see> class.
        ''' </summary>
        ''' <param name="message">The error message string.</param>
        ''' <param name="deviceVersion">The device version.</param>
        ''' <param name="applicationVersion">The application version.</param>
        ''' <param name="innerException">The exception that is the cause of the current exception.</param>
        Public Sub New(message As String, deviceVersion As Integer, applicationVersion As Integer, innerException As Exception)
            MyBase.New(message, innerException)
            Me.m_deviceVersion = deviceVersion
            Me.m_applicationVersion = applicationVersion
        End Sub

#End Region

    End Class
End Namespace
