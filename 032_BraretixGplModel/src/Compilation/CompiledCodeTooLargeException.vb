Imports Braretix.Shared.Runtime
Imports System.Runtime.Serialization

Namespace Compilation
    ''' <summary>
    ''' Exception raised when the compiled code is too large to fit in the device.
    ''' </summary>
    <Serializable()>
    Public Class CompiledCodeTooLargeException
        Inherits ApplicationException
#Region "Properties"

        ''' <summary>
        ''' Gets the total compiled code size found on the device.  
        ''' </summary>
        Public ReadOnly Property CompiledSize As Integer
        ''' <summary>
        ''' Gets the maximum compiled code size the device can support.  
        ''' </summary>
        Public ReadOnly Property MaximumSize As Integer
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompiledCodeTooLargeException"></see> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompiledCodeTooLargeException"></see> class.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' CompiledSize and MaximumSize are not read back here, so a deserialized instance
            ' reports 0 for both.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompiledCodeTooLargeException"></see> class.
        ''' </summary>
        ''' <param name="message">The error message string.</param>
        ''' <param name="compiledSize">The total compiled code size.</param>
        ''' <param name="maximumSize">The maximum compiled code size allowed.</param>
        Public Sub New(message As String, compiledSize As Integer, maximumSize As Integer)
            MyBase.New(message)

            ' These are get-only auto properties, so only constructors can set them. The
            ' parameterless constructor leaves both at 0. The sender also uses this exception when
            ' RAM usage exceeds the stack-element limit. In that case these two values are RAM
            ' figures, not code bytes.
            Me.CompiledSize = compiledSize
            Me.MaximumSize = maximumSize
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CompiledCodeTooLargeException"></see> class.
        ''' </summary>
        ''' <param name="message">The error message string.</param>
        ''' <param name="compiledSize">The total compiled code size.</param>
        ''' <param name="maximumSize">The maximum compiled code size allowed.</param>
        ''' <param name="innerException">The exception that is the cause of the current exception. 
        ''' If the innerException parameter is not null, the current 
        ''' exception is raised in a catch block that handles the 
        ''' inner exception.
        ''' </param>
        Public Sub New(message As String, compiledSize As Integer, maximumSize As Integer, innerException As Exception)
            ' Same as the three-argument form, with the cause kept as InnerException.
            MyBase.New(message, innerException)

            Me.CompiledSize = compiledSize
            Me.MaximumSize = maximumSize
        End Sub

#End Region
    End Class
End Namespace
