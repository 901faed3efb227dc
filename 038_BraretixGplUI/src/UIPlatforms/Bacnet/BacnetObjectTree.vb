' Builds the configuration tree nodes for BACnet resources. A resource node wraps one resource,
' refreshes when its object name, alarm or controller-specific properties change, shows an alarm
' image, handles renaming and opens an enumeration editor for Binary or MultiValue formats. A
' resource group picks which node class wraps each resource, and a derived group also gathers
' resources of extra types, both at construction and as the resource manager adds them later.
' Constructors attach event handlers that only Dispose removes, so nodes and groups must be
' disposed when dropped from the tree.
Imports System.ComponentModel
Imports Braretix.Controls.SmartVue
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Configuration
Imports Braretix.Network.Win.ObjectTree
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Bacnet

    ''' <summary>
    ''' Tree node for a single AdvancedConfigurableResource: the base class gets a bound view of it,
    ''' while the resource itself is kept here.
    ''' </summary>
    Public Class BacnetDisplayableResource
        Inherits DisplayableResource
        Private m_Resource As AdvancedConfigurableResource
        ''' <summary>
        ''' Shared, so the alarm image is loaded once for the class and reused by every node.
        ''' </summary>
        Private Shared _AlarmImage As Image = BacnetUIPlatform.GetResourcesImage("Alarm")

        Public Overrides ReadOnly Property Resource As AdvancedConfigurableResource
            Get
                Return m_Resource
            End Get
        End Property

        Public Sub New(ByVal parent As IDisplayableObject, ByVal resource As AdvancedConfigurableResource)
            ' The parent's TreeManager must be a BacnetResourceConfigurationTreeManager or the
            ' CType throws; the base receives the binding view, not the raw resource.
            MyBase.New(parent, CType(parent.TreeManager, BacnetResourceConfigurationTreeManager).GetBindingResourceView(resource))
            Me.m_Resource = resource

            InitializationResource()

            RegisterImageAttributes()
            '18755, displayed resources need a trigger properties dependence as well.
            If TypeOf Resource Is BacnetObjectResource Then
                ' A BacnetObjectResource supplies its own ObjectName property; other resources
                ' fall back to a generic "ObjectName" entry if one exists.
                RefreshTriggerProperties.Add(CType(Resource, BacnetObjectResource).ObjectName)
            ElseIf Resource.Properties.Contains("ObjectName") Then
                ' for a new name given by a scale sensor for example, we need to refresh the displayed resource
                RefreshTriggerProperties.Add(Resource.Properties("ObjectName"))
            End If

            ' special case for ai value resource which do not have a name 
            'nor a object name, we need to know about name change among these resources
            If Not Resource.Properties.Contains("Name") AndAlso Not Resource.Properties.Contains("ObjectName") Then
                ' register the name change (change of multi-state state, change of 'ai resource value')
                AddHandler CType(Resource, ResourceUsageInfo).PropertyChanged, AddressOf OnResourceMemberPropertyChanged
            End If

            ' Adding the alarm property as a trigger lets the node refresh, and so re-evaluate the
            ' alarm image, when alarming is switched on or off.
            If TypeOf Container Is IBacnetAlarmProvider Then
                RefreshTriggerProperties.Add(CType(Container, IBacnetAlarmProvider).AlarmProperty)
            End If

            If TypeOf Resource Is BacnetObjectValueResource Then
                RefreshTriggerProperties.Add(CType(Resource, BacnetObjectValueResource).ControllerSpecific)
            End If
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            ' Matches the AddHandler in the constructor; removing a handler that was never added
            ' does nothing in VB.
            RemoveHandler CType(Resource, ResourceUsageInfo).PropertyChanged, AddressOf OnResourceMemberPropertyChanged
        End Sub

        Protected Overrides Function CreateDisplayableResource(ByVal resource As AdvancedConfigurableResource) As DisplayableResource
            ' Child nodes created under this node use this same class rather than the group's
            ' type-based choice.
            Return New BacnetDisplayableResource(Me, resource)
        End Function

        Private Sub RegisterImageAttributes()
            ' The key "Alarm" must match the Select Case in ShouldDisplayImageAttribute, otherwise
            ' the image is never shown.
            ImageAttributes.Add(New DisplayableObjectImageAttribute("Alarm", _AlarmImage, AddressOf ShouldDisplayImageAttribute))
        End Sub

        Private Function ShouldDisplayImageAttribute(ByVal imageAttrib As DisplayableObjectImageAttribute, ByVal obj As IDisplayableObject) As Boolean
            Select Case imageAttrib.Key
                Case "Alarm"
                    ' Shown only when the container provides alarms and has them enabled; any
                    ' other key falls through to False.
                    Return TypeOf Container Is IBacnetAlarmProvider AndAlso DirectCast(Container, IBacnetAlarmProvider).AlarmEnabled
            End Select
            Return False
        End Function
        '04-272 always display the name of the device in the device name box
        Public Sub OnResourceMemberPropertyChanged(ByVal sender As Object, ByVal e As Global.Braretix.Gpl.Model.PropertyChangedEventArgs)
            ' Notifies only for real "Name" changes, so an event going from "State1" to "State1"
            ' is ignored, and nothing happens while no tree manager is attached.
            If e.PropertyName = "Name" AndAlso Not Equals(e.OldValue, e.NewValue) AndAlso Parent.TreeManager IsNot Nothing Then
                Parent.TreeManager.NotifyObjectChanged(Me)
            End If
        End Sub

        Public Overrides Sub Rename(ByVal newName As String)
            ' When renaming is not allowed the new name is silently dropped.
            If AllowRename Then
                ' The ObjectName property wins over ResourceUsageInfo.Name, so a resource with
                ' both is renamed through ObjectName.
                If Resource.Properties.Contains("ObjectName") Then
                    Resource.Properties("ObjectName").Value = newName
                Else
                    CType(Resource, ResourceUsageInfo).Name = newName
                End If
            End If
        End Sub

        'override resources as source relations only
        'as in other UIPlatform
        Public Overrides Sub AddResourceRelationToDisplayableObjects()
            ' Only relations where this resource is the source are walked, and the manager filters
            ' each one before its target becomes a child node.
            For Each relationInfo As ResourceRelationship In CType(Resource, ResourceUsageInfo).GetRelationsAsSource()
                If CType(TreeManager, DisplayableResourceManager).CanAddResourceToDisplayableObjects(relationInfo) Then
                    AddResourceToDisplayableObjects(relationInfo.ToResource)
                End If
            Next
        End Sub

        Protected Overrides Sub OnChangeResourceFormat(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
            ' object can have enumeration 
            If TypeOf Container Is IEnumerationEditable Then
                ' uses generic code
                ' total duplication on iUI platform , but Binary/Multistate...
                Select Case CType(Container, IEnumerationEditable).EnumerationMode()
                    ' Binary and MultiValue are handled here and end with Exit Sub, so the base
                    ' handler runs only for other modes or containers without enumerations.
                    Case EnumerationMode.Binary, EnumerationMode.MultiValue
                        ' The first EnumPropertyEditor is bound to the view model's ModelResource
                        ' through the "EnumID" query; Using disposes the helper once formatting is
                        ' done.
                        Using enumerationEditor As BacnetEnumerationEditorHelper = New BacnetEnumerationEditorHelper(CType(TreeManager, DisplayableResourceManager).Application, DirectCast(Resource, IEnumerationResource), CType(Container, BacnetResourceViewModel), New Global.Braretix.Network.Win.EnumPropertyEditor() With {
                                               .ObjectQuery = "EnumID",
                                               .ObjectToBind = CType(Container, BacnetResourceViewModel).ModelResource
                                               }, New Global.Braretix.Network.Win.EnumPropertyEditor(), New System.Windows.Forms.LinkLabel)
                            ' Binary mode is used only for the Binary enumeration mode. MultiValue
                            ' runs the editor with binary mode off.
                            enumerationEditor.BinaryMode = CType(Container, IEnumerationEditable).EnumerationMode() = EnumerationMode.Binary
                            ' Run comes before ConfigureFormat, so the format is configured after
                            ' the editor has run.
                            enumerationEditor.Run()
                            enumerationEditor.ConfigureFormat()
                        End Using
                        Exit Sub
                End Select
            End If
            MyBase.OnChangeResourceFormat(action, obj)
        End Sub

        Protected Overrides Function InternalGetImage() As Image
            ' Container must be a ComponentViewModel; the node's image comes straight from it.
            Return CType(Container, ComponentViewModel).GetImage()
        End Function

    End Class
    ''' <summary>
    ''' Resource group that also lists resources of the extra types passed in, besides the base
    ''' resource type.
    ''' </summary>
    Public Class BacnetDisplayableMultipleTypeResourceGroup
        Inherits BacnetDisplayableResourceGroup

        Private m_ExtraObjectType As List(Of System.Type) = Nothing
        Public ReadOnly Property ExtraObjectType As List(Of System.Type)
            Get
                ' Created on first access, so the property never returns Nothing.
                If m_ExtraObjectType Is Nothing Then
                    m_ExtraObjectType = New List(Of Type)()
                End If
                Return m_ExtraObjectType
            End Get
        End Property

        Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal resourceType As Type, ByVal resourceManager As ResourceManager, ByVal extraTypes() As System.Type)
            MyBase.New(parent, displayName, resourceType, resourceManager)
            ' A Nothing extraTypes array makes this For Each throw; an empty array just adds no
            ' extra types.
            For Each type As System.Type In extraTypes
                ExtraObjectType.Add(type)
            Next
            For Each type As Type In extraTypes
                For Each res As ResourceUsageInfo In resourceManager.GetResources(type, True)
                    AddResourceToDisplayableObjects(res)
                Next
            Next
            ' Subscribed after the initial load, so only resources added later arrive through
            ' OnAResourceAdded.
            AddHandler resourceManager.ResourceAdded, AddressOf OnAResourceAdded
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            RemoveHandler Me.ResourceManager.ResourceAdded, AddressOf OnAResourceAdded
        End Sub

        Private Sub OnAResourceAdded(sender As Object, e As ResourceEventArgs)
            For Each type As Type In ExtraObjectType
                ' Exact type comparison: a resource of a class derived from an extra type is not
                ' picked up.
                If e.Resource.GetType() Is type Then
                    ' Skips resources already wrapped by a node, so no resource is added twice.
                    If Not DisplayableObjects.OfType(Of DisplayableResource)().Any(Function(obj) obj.Resource Is e.Resource) Then
                        AddResourceToDisplayableObjects(e.Resource)
                    End If
                End If
            Next
        End Sub

    End Class
    ''' <summary>
    ''' Group that decides which node class wraps each resource it lists.
    ''' </summary>
    Public Class BacnetDisplayableResourceGroup
        Inherits DisplayableResourceGroup

        Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal resourceType As Type, ByVal resourceManager As ResourceManager)
            MyBase.New(parent, displayName, resourceType, resourceManager)
        End Sub

        Protected Overrides Function CreateDisplayableResource(ByVal resource As AdvancedConfigurableResource) As DisplayableResource
            ' SmartVue module resources get their own node class, LCD screens get
            ' BacnetLcdDisplayableResource, and everything else gets BacnetDisplayableResource.
            If TypeOf resource Is BacnetSmartVueModuleResource Then
                Return New BacnetSmartVueModelDisplayableResource(Me, resource)
                'Add UI element for every specific object type 
            ElseIf TypeOf resource Is BacnetLcdScreenResource Then
                Return New BacnetLcdDisplayableResource(Me, CType(resource, BacnetLcdScreenResource))
            Else
                Return New BacnetDisplayableResource(Me, resource)
            End If
        End Function

    End Class

End Namespace
