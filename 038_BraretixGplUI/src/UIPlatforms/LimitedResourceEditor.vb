' Edits an ILimitedResource property in a property grid by showing a resizable drop-down chosen by
' the UI platform for the resource type, or a default control when the platform has none. When
' several objects are selected, they must all have the same runtime type, and the first one's
' resource is edited. The editor control returns a resource index, with Integer.MinValue meaning
' no choice. That becomes Nothing, and the editor is disposed after use when it supports it.
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Tools
Namespace UIPlatforms
Public Class LimitedResourceEditor
    Inherits UITypeEditor
    Private m_Application As GplApplication

    ''' <summary>
    ''' We can resize the editor's dropped down control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property IsDropDownResizable() As Boolean
        Get
            Return True
        End Get
    End Property


    Public Sub New(ByVal application As GplApplication)
        Me.m_Application = application
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim limitedResource As ILimitedResource

        ' For a multi-selection the context instance is an array. When its elements differ in
        ' runtime type, Nothing is returned without opening any editor.
        If TypeOf context.Instance Is Array Then
            'Check if array contains elements with the same type
            If Not IsArrayElementsHaveSameType(context.Instance) Then
                Return Nothing
            End If
            limitedResource = CType(CType(context.Instance, Array).GetValue(0), ILimitedResource)
        Else
            limitedResource = CType(context.Instance, ILimitedResource)
        End If

        Dim editor As ILimitedResourceEditor = Me.m_Application.UIPlatform.GetLimitedResourceEditor(limitedResource.ResourceType)
        If editor Is Nothing Then
            editor = New DefaultLimitedResourceEditorControl()
        End If

        Dim newResourceIndex As Object = editor.EditValue(m_Application, provider, limitedResource)
        If TypeOf editor Is IDisposable Then
            CType(editor, IDisposable).Dispose()
        End If
        ' Int32.MinValue is the editor's "nothing chosen" result. Any other index, including 0 or
        ' negatives above it, is returned as the new value.
        If newResourceIndex > Int32.MinValue Then
            Return newResourceIndex
        Else
            Return Nothing
        End If
    End Function

    Private Function IsArrayElementsHaveSameType(ByVal array As Array) As Boolean
        ' Every element is compared with the element at position 0. An array of one element passes
        ' without comparison.
        For al As Integer = 1 To array.Length - 1
            If Not array.GetValue(al).GetType() Is array.GetValue(0).GetType() Then
                Return False
            End If
        Next

        Return True
    End Function

End Class
End Namespace
