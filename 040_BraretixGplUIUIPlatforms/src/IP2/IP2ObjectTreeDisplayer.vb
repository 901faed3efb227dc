' Extends the base object tree displayer so that node validation runs inside a scope holding a
' fresh identity resolution cache, and device requirement validation stays suspended while the
' form is open. BeginValidateNodes and EndValidateNodes pair up: the scope created at the start is
' disposed and cleared at the end. Closing the form resets requirements, then resumes validation,
' undoing the suspension made on load.
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Shared.Identity

Namespace IP2

    Public Class IP2ObjectTreeDisplayer
        Inherits IPObjectTreeDisplayer

        ''' <summary>
        ''' Holds a value only between BeginValidateNodes and EndValidateNodes, and is Nothing
        ''' otherwise.
        ''' </summary>
        Private m_IdentityResolutionCacheInjectionScope As IdentityResolutionCacheInjectionScope

        Protected Overrides Sub BeginValidateNodes()
            MyBase.BeginValidateNodes()

            Dim logicalAddressCache As New IdentityResolutionCache()
            m_IdentityResolutionCacheInjectionScope = New IdentityResolutionCacheInjectionScope(logicalAddressCache)
        End Sub

        Protected Overrides Sub EndValidateNodes()
            If m_IdentityResolutionCacheInjectionScope IsNot Nothing Then
                m_IdentityResolutionCacheInjectionScope.Dispose()
                m_IdentityResolutionCacheInjectionScope = Nothing
            End If

            MyBase.EndValidateNodes()
        End Sub

        Protected Overrides Sub ObjectTreeDisplayer_Load(sender As Object, e As EventArgs)
            MyBase.ObjectTreeDisplayer_Load(sender, e)

            Project.DevicePlatform.DeviceRequirementManager.SuspendDeviceRequirementValidation()
        End Sub

        Protected Overrides Sub ObjectTreeDisplayer_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs)
            MyBase.ObjectTreeDisplayer_FormClosed(sender, e)

            Project.DevicePlatform.DeviceRequirementManager.ResetRequirements()
            Project.DevicePlatform.DeviceRequirementManager.ResumeDeviceRequirementValidation()
        End Sub

        Public Sub New()

        End Sub

    End Class

End Namespace
