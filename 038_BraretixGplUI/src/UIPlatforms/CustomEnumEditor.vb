Imports System.ComponentModel
Imports System.Drawing.Design

Namespace UIPlatforms
''' <summary>
''' Property grid editor of the project's enumerations: opens the enumerations configuration
''' dialog, which edits the project's collection in place.
''' </summary>
Public Class CustomEnumEditor
    Inherits UITypeEditor
    Private m_Application As GplApplication

    Public Sub New(ByVal application As GplApplication)
        Me.m_Application = application
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Using form As New ConfigureCustomEnumerations()
            form.Application = m_Application
            form.ShowDialog(m_Application.MainForm)
        End Using
        Return value
    End Function

End Class
End Namespace
