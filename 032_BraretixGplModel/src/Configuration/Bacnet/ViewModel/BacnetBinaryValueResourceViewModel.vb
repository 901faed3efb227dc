' Exposes a binary value resource's default value as a Boolean view property, even though the
' model stores it as the integer 1 or 0. It also exposes a hidden EnumID bound to the model's
' enumeration id. Two named callbacks convert between the two forms in each direction. The names
' shown for the two states come from BacnetEnumerationResourceHelper. That list is rebuilt by
' re-adding the CustomEnumProviderAttribute, either when the model's ResourceFormat changes or
' when the IEnumerationEditable contract calls UpdateEnumeration.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Info
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
<ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetBinaryValue))>
Public Class BacnetBinaryValueResourceViewModel
    Inherits BacnetObjectValueResourceViewModel
    Implements IEnumerationEditable

    <Category("BACnet Properties")>
    <DisplayName("Default value")>
    <DefaultValue(False)>
    <Reportable(True, 25, "Default Value")>
    <DisplayValueProvider("GetFormattedDefaultValue")>
    <CustomEnumProvider("OnQueryDefaultValueMembers", False, True)>
    Public ReadOnly Property DefaultValue As GenericProperty(Of Boolean)
        Get
            Return Properties("DefaultValue")
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType As ObjectType
        Get
            Return ObjectType.BinaryValue
        End Get
    End Property

    <Browsable(False)>
    <Category("BACnet Properties")>
    <DisplayName("Enumeration")>
    Public ReadOnly Property EnumID As GenericProperty(Of Integer)
        Get
            Return Properties("EnumID")
        End Get
    End Property

    Public Sub New(ByVal owner As AdvancedConfigurableResource)
        MyBase.New(CType(owner, BacnetObjectValueResource))

    End Sub

    Protected Overloads Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()

        Dim Resource = DirectCast(Me.ModelResource, BacnetBinaryValueResource)
        Dim DefaultViewModelValue = New GenericProperty(Of Boolean)(Me, NameOf(DefaultValue))

        AddViewModelPropertyWithReference(Resource.EnumID, New GenericProperty(Of Integer)(Me, NameOf(EnumID)))
        ' The two trailing names select the model-to-view and view-to-model conversion callbacks,
        ' so the Boolean view value and the integer model value are never copied across directly.
        AddViewModelPropertyWithReference(Resource.DefaultValue, DefaultViewModelValue, NameOf(OnModelDefaultValueChanged), NameOf(OnViewDefaultValueChanged))
        MovePropertyToIndex(Alarm, IndexOfProperty(DefaultValue) + 1)

    End Sub

    ''' <summary>
    ''' A model value of 1 becomes True, and every other value, such as 0 or 2, becomes False.
    ''' FastSetValue writes the view side directly instead of relying on the model's own callback
    ''' path.
    ''' </summary>
    Private Sub OnModelDefaultValueChanged(ViewProp As ObjectProperty, ModelProp As ObjectProperty)
        'dynamic enum need to set the check box manually as it obey to callbacks.
        ' Eaven if we set the Resource.DefaultValue.value = True,
        ' the model does in calback and the true does not match.
        ViewProp.FastSetValue(CInt(ModelProp.Value) = 1)
    End Sub

    Private Sub OnViewDefaultValueChanged(ViewProp As ObjectProperty, ModelProp As ObjectProperty)
        ' The Boolean is written back as an integer: True gives 1 and False gives 0.
        ModelProp.FastSetValue(If(CBool(ViewProp.Value), 1, 0))
    End Sub

    Private Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
        ' The member list is built from the model resource, so its entries follow the resource's
        ' current enumeration and format.
        Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(Me.ModelResource, True)
    End Function

    Private Function GetFormattedDefaultValue() As String
        ' The Boolean selects an index into the member list: False shows the name at index 0 and
        ' True the name at index 1. The prop argument is unused by OnQueryDefaultValueMembers, so
        ' Nothing is passed.
        Return OnQueryDefaultValueMembers(Nothing).Item(If(Me.DefaultValue.Value, 1, 0)).Name
    End Function

    Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        MyBase.OnModelResourcePropertyChanged(sender, e)
        Select Case True
            Case e.PropertyName.Equals("ResourceFormat")
                ' The formatter property has changed,
                ' so update the combobox
                DefaultValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True))

        End Select
    End Sub

#Region "IEnumerationEditable"

    Public Sub UpdateEnumeration() Implements IEnumerationEditable.UpdateEnumeration
        ' This is the same attribute refresh as the ResourceFormat branch, triggered from outside
        ' through the interface.
        DefaultValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True))
    End Sub

    Public Function EnumerationMode() As EnumerationMode Implements IEnumerationEditable.EnumerationMode
        ' Binary mode matches the two-entry member list that GetFormattedDefaultValue indexes with
        ' 0 and 1.
        Return Braretix.Gpl.Model.Configuration.Common.ViewModel.EnumerationMode.Binary
    End Function

    Public Function IsEnumerationOnProperty(prop As ObjectProperty) As Boolean Implements IEnumerationEditable.IsEnumerationOnProperty
        ' This is a reference comparison, so only the view model's own DefaultValue instance
        ' counts as the enumerated property.
        Return prop Is DefaultValue
    End Function

#End Region

End Class
End Namespace
