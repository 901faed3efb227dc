' Builds the editable property view for a binary wireless BACnet input, on top of the shared
' wireless-input view model. During initialization it first lets the base add the device's
' configuration properties, then makes sure a DefaultValue property exists, attaches an
' enumeration provider to it, and orders Enumeration or DefaultValue directly after ObjectName
' with Alarm last. When the model's ResourceFormat changes, the provider is queued again through a
' batch scope. The IEnumerationEditable members report binary mode and treat DefaultValue as the
' one enumerated property.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel

Public Class BacnetBinaryWirelessInputResourceViewModel
    Inherits BacnetWirelessInputResourceViewModel
    Implements IEnumerationEditable


#Region "Properties"

    Public Overrides ReadOnly Property ObjectType As Braretix.Network.Data.Bacnet.ObjectType
        Get
            Return Braretix.Network.Data.Bacnet.ObjectType.BinaryInput
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property browser; its values are shown as text through the base
    ''' OnQueryEnumMembers lookup on Enums.
    ''' </summary>
    <Browsable(False)>
    <Category("Configuration")>
    <DisplayName("Enumeration")>
    <CustomEnumProvider(NameOf(OnQueryEnumMembers))>
    <ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.StringRepresentation)>
    <DefaultValue(95)>
    Public ReadOnly Property Enumeration As GenericProperty(Of Integer)
        Get
            ' Only present when the device description contributed an "Enumeration" property;
            ' otherwise this cast yields Nothing and the ordering code below falls back to
            ' DefaultValue.
            Return DirectCast(Properties("Enumeration"), GenericProperty(Of Integer))
        End Get
    End Property

#End Region

#Region "Operations"

    Public Sub New(owner As BacnetWirelessInputResource)
        MyBase.New(owner)
    End Sub

    ''' <summary>
    ''' Calls the base first so the COV properties exist before the configuration properties and the
    ''' ordering steps run.
    ''' </summary>
    Protected Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()

        Dim model = DirectCast(ModelResource, BacnetWirelessInputResource)

        ' Handle the Bacnet configuration properties which COULD destroy and redefine the PresentValue and Default properties.
        Dim defaultValueProp = AddConfigurationProperties()

        ' The Default property does not have any Enumeration unless specified from the configuration.
        ' Therefore, we should set the default value to a GenericProperty(Of Boolean), but keep the possibility to set it to an enumeration.
        If DefaultValue Is Nothing Then
            ' A StateTextEnum entry may already have created DefaultValue inside
            ' AddConfigurationProperties, which is why creation here is guarded by the Nothing
            ' check.
            If defaultValueProp IsNot Nothing Then
                AddViewModelProperty(model.[Default], defaultValueProp, NameOf(DefaultValue))
            Else
                ' Without a Default entry in the device description, the value is still bound to
                ' the model's Default as a plain Boolean property.
                Me.AddViewModelPropertyWithReference(DirectCast(ModelResource, BacnetWirelessInputResource).[Default], New GenericProperty(Of Boolean)(Me, "DefaultValue"),
                                                      New CategoryAttribute("Configuration"), New DisplayNameAttribute("Default value"))
            End If
        End If

        ' The provider is attached whichever branch created the property, so the default can show
        ' enumeration text whenever the model supplies one.
        DefaultValue.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))

        ' Add the enumeration in first
        If Enumeration IsNot Nothing Then
            ' Enumeration wins the slot right after ObjectName; DefaultValue is only moved there
            ' when there is no Enumeration.
            MovePropertyToIndex(Enumeration, IndexOfProperty(ObjectName) + 1)
        ElseIf DefaultValue IsNot Nothing Then
            MovePropertyToIndex(DefaultValue, IndexOfProperty(ObjectName) + 1)
        End If

        ' Runs after the other moves so Alarm ends up after every placed property.
        MovePropertyToIndex(Alarm, GetNextAvailablePropertyIndex)
    End Sub

    Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Const textInputEnumUpdateRequired = True

        MyBase.OnModelResourcePropertyChanged(sender, e)

        ' Comparing with the constant True is the same as testing whether the changed property is
        ' ResourceFormat.
        If e.PropertyName.Equals("ResourceFormat") = textInputEnumUpdateRequired Then
            ' The attribute is queued, and the scope opened here is released when the Using block
            ' ends.
            Using atr = PropertyAttributeBatchUpdateScope.Acquire(Me)
                atr.BatchUpdater.QueuePropertyAttributeAddition(DefaultValue, New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
            End Using
        End If
    End Sub

    Private Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
        ' Differs from the multi-state variant only in passing True as the second argument.
        Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(ModelResource, True)
    End Function

    Public Sub UpdateEnumeration() Implements IEnumerationEditable.UpdateEnumeration
        DefaultValue.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
    End Sub

    Public Function EnumerationMode() As EnumerationMode Implements IEnumerationEditable.EnumerationMode
        Return Braretix.Gpl.Model.Configuration.Common.ViewModel.EnumerationMode.Binary
    End Function

    Public Function IsEnumerationOnProperty(prop As ObjectProperty) As Boolean Implements IEnumerationEditable.IsEnumerationOnProperty
        ' Reference comparison, so only this exact DefaultValue instance counts as enumerated.
        Return prop Is DefaultValue
    End Function

#End Region


End Class

End Namespace
