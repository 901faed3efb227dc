' Property-grid editor that opens the explorer dialog modally so an object query string can be
' picked. One shared, kept-open explorer form serves every edit, so its view loads only once. On
' OK with a selection that exposes a query path, that path becomes the new value. When the edited
' control inherits its object, the query prefix built from its bindable ancestors is removed so
' the value stays relative. On Cancel, or a selection without a query path, the incoming value is
' returned unchanged.
Imports System.Drawing.Design

Namespace Lon.Design
Public Class ObjectQueryEditor
    Inherits System.Drawing.Design.UITypeEditor

#Region " Membres "

    ''' <summary>
    ''' Shared by all editor instances; KeepOpen makes OK and Cancel hide this form rather than
    ''' close it, so the same form can be shown again.
    ''' </summary>
    Private Shared m_ExplorerForm As New LonExplorerForm

#End Region

#Region " Models "

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim sObjectQuery As String = CStr(value)
        m_ExplorerForm.KeepOpen = True
        m_ExplorerForm.ShowDialog()
        If m_ExplorerForm.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso TypeOf m_ExplorerForm.SelectedObject Is [Shared].Tools.ISupportsQueryPath Then
            sObjectQuery = CType(m_ExplorerForm.SelectedObject, [Shared].Tools.ISupportsQueryPath).QueryPath
            'On supprime la partie commune
            Dim obj As IObjectBindableControl = TryCast(context.Instance, IObjectBindableControl)
            If obj IsNot Nothing Then
                If obj.InheritObject Then
                    Dim ctrl As Control = CType(obj, Control).Parent
                    Dim Path As String = String.Empty
                    ' Walks up the parents, prepending each bindable ancestor's ObjectQuery and
                    ' "/", and stops after the first one that does not inherit; e.g. parent "B"
                    ' (inherits) then grandparent "A" (does not) gives "B/" then "A/B/".
                    While ctrl IsNot Nothing
                        If TypeOf ctrl Is IObjectBindableControl Then
                            Path = CType(ctrl, IObjectBindableControl).ObjectQuery & "/" & Path
                            If CType(ctrl, IObjectBindableControl).InheritObject = False Then
                                Exit While
                            End If
                        End If
                        ctrl = ctrl.Parent
                    End While

                    ' Case-insensitive prefix match: with Path "A/B/", the query "a/b/Temp"
                    ' becomes "Temp"; a query without that prefix is kept whole.
                    If sObjectQuery.StartsWith(Path, StringComparison.InvariantCultureIgnoreCase) Then
                        sObjectQuery = sObjectQuery.Remove(0, Path.Length)
                    End If
                End If
            End If
        End If

        Return sObjectQuery
    End Function


#End Region

End Class
End Namespace
