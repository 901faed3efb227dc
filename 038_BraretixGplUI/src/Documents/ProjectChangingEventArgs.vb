' Carries the outgoing and incoming project managers to handlers of a project change, and those
' handlers may cancel it through the inherited Cancel flag. Password verification stays on unless
' DisablePasswordVerification is called from code whose assembly carries this assembly's public
' key token.
Imports System.ComponentModel

Namespace Documents
Public Class ProjectChangingEventArgs
    Inherits CancelEventArgs

    Private m_OldProject As ProjectManager
    Private m_NewProject As ProjectManager
    ''' <summary>
    ''' Starts True; only DisablePasswordVerification can clear it, and nothing sets it back.
    ''' </summary>
    Private m_PasswordVerificationEnabled As Boolean = True

    Public ReadOnly Property OldProject As ProjectManager
        Get
            Return m_OldProject
        End Get
    End Property

    Public ReadOnly Property NewProject As ProjectManager
        Get
            Return m_NewProject
        End Get
    End Property

    Public ReadOnly Property PasswordVerificationEnabled As Boolean
        Get
            Return m_PasswordVerificationEnabled
        End Get
    End Property

    Public Sub New(oldProject As ProjectManager, newProject As ProjectManager)
        m_OldProject = oldProject
        m_NewProject = newProject
    End Sub

    Public Sub DisablePasswordVerification()
        Dim callingAssemblyKeyToken As Byte()
        ' Frame 1 is the method that called DisablePasswordVerification, and the assembly of its
        ' declaring type supplies the token compared below.
        callingAssemblyKeyToken = (New StackTrace().GetFrame(1).GetMethod().DeclaringType.Assembly.GetName().GetPublicKeyToken())
        Dim PasswordRelatedAssemblyKeyToken As Byte() = Reflection.Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken()

        ' If either token is Nothing or the two differ, the call does nothing and verification
        ' stays enabled.
        If PasswordRelatedAssemblyKeyToken IsNot Nothing AndAlso callingAssemblyKeyToken IsNot Nothing AndAlso PasswordRelatedAssemblyKeyToken.SequenceEqual(callingAssemblyKeyToken) Then
            m_PasswordVerificationEnabled = False
        End If
    End Sub
End Class
End Namespace
