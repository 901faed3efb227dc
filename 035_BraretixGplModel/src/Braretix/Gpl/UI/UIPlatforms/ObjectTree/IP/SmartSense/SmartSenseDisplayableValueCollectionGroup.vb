Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Global.Braretix.Gpl.UI.UIPlatforms.ObjectTree.IP.SmartSense
    ''' <summary>
    ''' Tree group over a PowerList of SmartSenseValue. Only values whose IsVisibleToUser is True
    ''' get a node in the tree.
    ''' </summary>
    Public Class SmartSenseDisplayableValueCollectionGroup
        Inherits Braretix.Network.Win.ObjectTree.DisplayablePropertyContainerCollectionGroup(Of SmartSenseValue)

#Region "Constructors & Destructors"
        '***********************************************************************************
        '* TITLE:        Constructor
        '*
        '* DESCRIPTION:
        '*
        '* INPUT: 
        '*
        '* OUTPUT:
        '*
        '* ALGORITHM:    
        '*
        '* NOTES:        
        '*
        '***********************************************************************************
        '* REV HISTORY:
        '*
        '* NAME        DATE       DESCRIPTION
        '*
        '***********************************************************************************
        Public Sub New(ByVal parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, ByVal displayName As String, ByVal collection As Braretix.Shared.Collections.PowerList(Of SmartSenseValue))
            MyBase.New(parent, displayName, collection)
        End Sub
#End Region

#Region "Public Functions"
#End Region

#Region "FriendOverrides Functions"
#End Region

#Region "ProtectedOverrides Functions"
        '***********************************************************************************
        '* TITLE:        AddCollectionElementToDisplayableObjects
        '*
        '* DESCRIPTION: Base method do two things, insert in a nodes collection, then add at a specific index
        '*              the node in the ObjectTreeDisplayer. Issue: We can be in a group (no collapse), so the base method
        '*              is called twice. An object is then inserted 2 times in the ObjectTreeDisplayer. Then we have to
        '*              rewrite this method with custom code.
        '*
        '* INPUT: element Smart sense element
        '*
        '* OUTPUT:
        '*
        '* ALGORITHM:    
        '*
        '* NOTES:        
        '*
        '***********************************************************************************
        '* REV HISTORY:
        '*
        '* NAME        DATE       DESCRIPTION
        '*
        '***********************************************************************************
        Protected Overrides Sub AddCollectionElementToDisplayableObjects(element As SmartSenseValue)
            ' Hidden values never get a node. Add and remove use the same IsVisibleToUser test, so
            ' a removal only undoes an earlier add. IsVisibleToUser must keep the value it had
            ' when the element was added; otherwise the removal is skipped, or is attempted for a
            ' node that was never added.
            If (element.IsVisibleToUser) Then
                MyBase.AddCollectionElementToDisplayableObjects(element)
            End If
        End Sub

        '***********************************************************************************
        '* TITLE:        RemoveCollectionElementFromDisplayableObjects
        '*
        '* DESCRIPTION: Base method do two things, remove in a nodes collection, then remove from the specific index
        '*              the node in the ObjectTreeDisplayer. Issue: We can be in a group (no collapse), so the base method
        '*              is called twice. An object is then removed 2 times from the ObjectTreeDisplayer. Then we have to
        '*              rewrite this method with custom code.
        '*
        '* INPUT: element Smart Sense element
        '*
        '* OUTPUT:
        '*
        '* ALGORITHM:    
        '*
        '* NOTES:        
        '*
        '***********************************************************************************
        '* REV HISTORY:
        '*
        '* NAME        DATE       DESCRIPTION
        '*
        '***********************************************************************************
        Protected Overrides Sub RemoveCollectionElementFromDisplayableObjects(element As SmartSenseValue)
            ' Mirrors the visibility test in AddCollectionElementToDisplayableObjects, so only
            ' elements that went through the base add are passed to the base remove.
            If (element.IsVisibleToUser) Then
                MyBase.RemoveCollectionElementFromDisplayableObjects(element)
            End If
        End Sub
#End Region

#Region "Internal Overrides Functions"
#End Region

#Region "Private Functions"
#End Region
    End Class
End Namespace
