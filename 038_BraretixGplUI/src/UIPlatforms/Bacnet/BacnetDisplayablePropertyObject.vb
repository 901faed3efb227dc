' Represents a resource property as a tree node that shows its container's component image and
' adds an alarm badge while the container has alarms enabled. The constructor registers the badge
' with a predicate that the image attribute consults on each check. The node reports that it
' cannot be removed.
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet
Public Class BacnetDisplayablePropertyObject
    Inherits PropertyContainerDisplayableObject
    Implements IRemovableObject
    ''' <summary>
    ''' Shared, so the alarm image is loaded once for the type and reused by every node.
    ''' </summary>
    Private Shared _AlarmImage As Image = BacnetUIPlatform.GetResourcesImage("Alarm")

    Public Sub New(parent As IDisplayableObject, prop As ResourcePropertyViewModel)
        MyBase.New(parent, prop)
        RegisterImageAttributes()

    End Sub

    Protected Overrides Function InternalGetImage() As Image
        ' The cast throws if the container is not a ComponentViewModel, so this node only suits
        ' properties whose container is a component.
        Return CType(Container, ComponentViewModel).GetImage()
    End Function

    Private Sub RegisterImageAttributes()
        ImageAttributes.Add(New DisplayableObjectImageAttribute("Alarm", _AlarmImage, AddressOf ShouldDisplayImageAttribute))
    End Sub

    Private Function ShouldDisplayImageAttribute(imageAttrib As DisplayableObjectImageAttribute, obj As IDisplayableObject) As Boolean
        Select Case imageAttrib.Key
            Case "Alarm"
                ' The badge appears only when the container implements IBacnetAlarmProvider and
                ' its AlarmEnabled is True; any other key never shows.
                Return TypeOf Container Is IBacnetAlarmProvider AndAlso CType(Container, IBacnetAlarmProvider).AlarmEnabled
            Case Else
                Return False
        End Select
    End Function

    Public Sub Remove(allowedToAskConfirmation As Boolean) Implements IRemovableObject.Remove

    End Sub

    Public Property SupportsRemove As Boolean Implements IRemovableObject.SupportsRemove
        Get
            ' Always False, and the setter ignores the value, so callers treat this node as
            ' non-removable.
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class
End Namespace
