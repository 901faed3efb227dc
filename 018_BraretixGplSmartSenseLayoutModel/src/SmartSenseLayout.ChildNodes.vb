Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections

''' <summary>
''' The hook a layout gets before a root component is added, as containers have it: a subclass
''' may reject the component by throwing. TreeComponent has no such hook, so the layout follows
''' its own child list; the list is (re)attached whenever the layout saves, which it does at the
''' end of InitializeProperties.
''' </summary>
Partial Public Class SmartSenseLayout

    Private m_AttachedChildNodes As TreeNodeComponentCollection(Of SmartSenseLayoutComponent)

    Protected Overridable Sub OnChildNodeAdding(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of SmartSenseLayoutComponent))
    End Sub

    Public Overrides Sub Save()
        MyBase.Save()

        Dim childNodes As TreeNodeComponentCollection(Of SmartSenseLayoutComponent) = Me.ChildNodesProp.Value
        If childNodes IsNot Me.m_AttachedChildNodes Then
            If Me.m_AttachedChildNodes IsNot Nothing Then RemoveHandler Me.m_AttachedChildNodes.Inserting, AddressOf OnChildNodeAdding
            If childNodes IsNot Nothing Then AddHandler childNodes.Inserting, AddressOf OnChildNodeAdding
            Me.m_AttachedChildNodes = childNodes
        End If
    End Sub

End Class
