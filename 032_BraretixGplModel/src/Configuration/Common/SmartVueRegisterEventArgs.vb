' Event data that carries the SmartVueRegister an event concerns, readable but fixed after
' construction.
Imports System.Configuration
Imports Braretix.Shared

Namespace Configuration.Common
    Public Class SmartVueRegisterEventArgs
        Inherits EventArgs

        Private m_Register As SmartVueRegister
        Public ReadOnly Property Register As SmartVueRegister
            Get
                Return m_Register
            End Get
        End Property

        Public Sub New(ByVal register As SmartVueRegister)
            m_Register = register
        End Sub

    End Class
End Namespace
