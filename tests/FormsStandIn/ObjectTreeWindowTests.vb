Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinToolbars

''' <summary>The object tree window (010 ObjectTreeDisplayer) on the toolbar stand-in.</summary>
Public Class ObjectTreeWindowTests

    Private Class Group
        Inherits DisplayableObject
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Group"
            End Get
        End Property
    End Class

    <Fact>
    Public Sub TheContextMenuHoldsOnlyTheActionsOfTheLastObject()
        Using tree As New ObjectTreeDisplayer()
            Dim manager = CType(GetType(ObjectTreeDisplayer).GetField("_utmMain", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tree), UltraToolbarsManager)
            Dim popup = CType(manager.Tools("PopupMenuTool"), PopupMenuTool)
            Dim build = GetType(ObjectTreeDisplayer).GetMethod("BuildContextMenuForObject", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim group As New Group()
            group.Actions.Add(New DisplayableObjectAction("Add", "Add", Nothing, Sub(a, o) Return))

            build.Invoke(tree, New Object() {group, popup})
            build.Invoke(tree, New Object() {group, popup})

            Assert.Equal("Add", popup.Tools.Cast(Of ToolBase)().Single().SharedProps.Caption)
        End Using
    End Sub

End Class
