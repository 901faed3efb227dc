' Represents one configuration resource as an IP-platform node in the object tree. The constructor
' registers three badge images (Alarm, TrendLog, ControllerSpecific). Each badge is shown only
' when the resource implements the matching interface and that feature is enabled. The constructor
' also adds the properties behind those badges, and the object name, to RefreshTriggerProperties.
' Resources that have neither a Name nor an ObjectName property get a PropertyChanged handler,
' which asks the tree manager to redraw the node when "Name" changes. Dispose removes that
' handler. Child nodes are created as IPDisplayableResource, and renaming writes ObjectName when
' the resource has it.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>
''' This class defines an IP <see cref="DisplayableResource"/> object
''' </summary>
Public Class IPDisplayableResource
    Inherits Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree.DisplayableResource

#Region "Class Fields"

    ''' <summary>
    ''' These images are Shared, so every node reuses the same three Image instances, loaded once
    ''' when the class is first used.
    ''' </summary>
    Private Shared _AlarmImage As Image = IPUIPlatform.GetResourcesIPImage("Alarm")
    Private Shared _TrendLogImage As Image = IPUIPlatform.GetResourcesIPImage("TrendLog")
    Private Shared _ControllerSpecificImage As Image = IPUIPlatform.GetResourcesIPImage("ControllerSpecific")

#End Region

#Region "Constructors"


    ''' <summary>
    ''' Constructs a new <see cref="IPDisplayableResource"/> object given a parent <see cref="IDisplayableObject"/> and a <see cref="AdvancedConfigurableResource"/> object
    ''' </summary>
    ''' <param name="parent">An <see cref="IDisplayableObject"/> object.</param>
    ''' <param name="resource">A <see cref="AdvancedConfigurableResource"/> object.</param>
    Public Sub New(ByVal parent As IDisplayableObject, ByVal resource As AdvancedConfigurableResource)
        MyBase.New(parent, resource)
        RegisterImageAttributes()

        ' BacnetIPObjectResource exposes ObjectName directly. Other resources fall back to looking
        ' it up by key in the property collection. If neither applies, no name property is added
        ' as a trigger.
        If TypeOf Me.Resource Is BacnetIPObjectResource Then
            Me.RefreshTriggerProperties.Add(CType(Me.Resource, BacnetIPObjectResource).ObjectName)
        ElseIf Me.Resource.Properties.Contains("ObjectName") Then
            Me.RefreshTriggerProperties.Add(Me.Resource.Properties("ObjectName"))
        End If

        ' The handler is attached only when the resource has neither property, so the ObjectName
        ' trigger above and this handler never both apply to one resource.
        If (Not Me.Resource.Properties.Contains("Name")) AndAlso (Not Me.Resource.Properties.Contains("ObjectName")) Then
            AddHandler Me.Resource.PropertyChanged, AddressOf Me.OnResourceMemberPropertyChanged
        End If

        ' Each feature property added here matches a key checked in ShouldDisplayImageAttribute,
        ' so changing it can toggle that badge.
        If TypeOf Me.Resource Is IBacnetIPAlarmProvider Then
            Me.RefreshTriggerProperties.Add(DirectCast(Me.Resource, IBacnetIPAlarmProvider).AlarmProperty)
        End If

        If TypeOf Me.Resource Is ITrendLogResourceOwner Then
            Me.RefreshTriggerProperties.Add(DirectCast(Me.Resource, ITrendLogResourceOwner).GenerateTrendLogProperty)
        End If

        If TypeOf Me.Resource Is IControllerSpecificConfigurable Then
            Me.RefreshTriggerProperties.Add(DirectCast(Me.Resource, IControllerSpecificConfigurable).ControllerSpecificProperty)

        End If
    End Sub

#End Region

#Region "Methods"

    ''' <inheritdoc/>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' RemoveHandler does nothing when the handler was never attached, so Dispose works the
        ' same for every resource.
        RemoveHandler Me.Resource.PropertyChanged, AddressOf Me.OnResourceMemberPropertyChanged
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function CreateDisplayableResource(resource As AdvancedConfigurableResource) As Common.Configuration.ObjectTree.DisplayableResource
        ' Children get this node as their parent, so IP-specific behaviour carries down the tree.
        Return New IPDisplayableResource(Me, resource)
    End Function

    Private Sub RegisterImageAttributes()
        Me.ImageAttributes.Add(New DisplayableObjectImageAttribute("Alarm", _AlarmImage, AddressOf Me.ShouldDisplayImageAttribute))
        Me.ImageAttributes.Add(New DisplayableObjectImageAttribute("TrendLog", _TrendLogImage, AddressOf Me.ShouldDisplayImageAttribute))
        Me.ImageAttributes.Add(New DisplayableObjectImageAttribute("ControllerSpecific", _ControllerSpecificImage, AddressOf Me.ShouldDisplayImageAttribute))
    End Sub

    Private Function ShouldDisplayImageAttribute(ByVal imageAttrib As DisplayableObjectImageAttribute, ByVal obj As IDisplayableObject) As Boolean
        ' An unknown key falls through to False. A known key is true only if the resource
        ' implements the interface and its flag is set. For example, an IBacnetIPAlarmProvider
        ' with AlarmEnabled False shows no Alarm badge.
        Select Case imageAttrib.Key
            Case "Alarm"
                Return (TypeOf Me.Resource Is IBacnetIPAlarmProvider AndAlso DirectCast(Me.Resource, IBacnetIPAlarmProvider).AlarmEnabled)

            Case "TrendLog"
                Return (TypeOf Me.Resource Is ITrendLogResourceOwner AndAlso DirectCast(Me.Resource, ITrendLogResourceOwner).TrendLogEnabled)

            Case "ControllerSpecific"
                Return (TypeOf Me.Resource Is IControllerSpecificConfigurable AndAlso DirectCast(Me.Resource, IControllerSpecificConfigurable).ControllerSpecificEnabled)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Handles a resource member Property changed
    ''' </summary>
    ''' <param name="sender">The sender as an <see cref="Object"/>.</param>
    ''' <param name="e">The <see cref="PropertyChangedEventArgs"/>.</param>
    Public Sub OnResourceMemberPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

        ' Equals(a, b) copes with Nothing on either side. A rename from Nothing to Nothing raises
        ' no notification, and nothing happens while the parent has no tree manager.
        If e.PropertyName = "Name" AndAlso Not Equals(e.OldValue, e.NewValue) AndAlso Parent.TreeManager IsNot Nothing Then
            Parent.TreeManager.NotifyObjectChanged(Me)
        End If

    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Rename(newName As String)
        ' When AllowRename is False the call is ignored. Otherwise an ObjectName property takes
        ' precedence: a resource with both Name and ObjectName gets only ObjectName set, and the
        ' base rename is skipped.
        If Me.AllowRename Then
            If Me.Resource.Properties.Contains("ObjectName") Then
                Me.Resource.Properties("ObjectName").Value = newName
            Else
                MyBase.Rename(newName)
            End If
        End If
    End Sub

#End Region

End Class
