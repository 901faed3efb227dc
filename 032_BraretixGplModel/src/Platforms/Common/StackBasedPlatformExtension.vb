Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Platforms.Common
    ''' <summary>
    ''' Represents a platform extension dedicated for stack-based platforms.
    ''' </summary>
    Public Class StackBasedPlatformExtension
        Inherits PlatformExtension

#Region " Attributes "

        ''' <summary>
        ''' Both maps are keyed by exact Type and exposed as mutable dictionaries for registration.
        ''' A lookup with a derived type does not find an entry registered for its base type.
        ''' </summary>
        Private m_CompilationMethods As New Dictionary(Of Type, BlockCompilationCallback)
        Private m_ConnectionVerificationMethods As New Dictionary(Of Type, BlockConnectionVerificationCallback)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the compilation methods with their corresponding resource types.
        ''' </summary>
        Public ReadOnly Property CompilationMethods() As Dictionary(Of Type, BlockCompilationCallback)
            Get
                Return m_CompilationMethods
            End Get
        End Property

        ''' <summary>
        ''' Gets the connection verification methods with their corresponding resource types.
        ''' </summary>
        Public ReadOnly Property ConnectionVerificationMethods() As Dictionary(Of Type, BlockConnectionVerificationCallback)
            Get
                Return m_ConnectionVerificationMethods
            End Get
        End Property

#End Region

#Region " Initialization "

        Public Sub New(platform As Platform)
            MyBase.New(platform)
        End Sub

#End Region

#Region " Device Templates "

        ''' <summary>
        ''' Gets the <see cref="DeviceTemplate"></see> extension corresponding to that platform.
        ''' </summary>
        Public Overridable Function GetDeviceTemplateExtension() As String
            ' The base returns an empty string. Platforms that use device templates override this
            ' to supply their extension.
            Return [String].Empty
        End Function

#End Region
    End Class
End Namespace
