' Builds the editable property view for a multi-state wireless BACnet input, on top of the shared
' wireless-input view model. Initialization adds the device's configuration properties and creates
' DefaultValue only from a Default entry in the device description. It then places Offset,
' Options, Enumeration and DefaultValue one after another behind ObjectName, with Alarm last. An
' Options value-change handler keeps DefaultValue editable only in Momentary mode. That handler is
' detached before reinitialization and on dispose. Changes to ResourceFormat or EnumID re-queue
' the DefaultValue enumeration provider.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.EnOcean
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet.ViewModel

Public Class BacnetMultiStateWirelessInputResourceViewModel
    Inherits BacnetWirelessInputResourceViewModel
    Implements IEnumerationEditable


#Region "Properties"

    Private m_Enums As Dictionary(Of String, Dictionary(Of Double, String))

    <Browsable(False)>
    <Category("Configuration")>
    <DisplayName("Enumeration")>
    <CustomEnumProvider(NameOf(OnQueryEnumMembers))>
    <ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.StringRepresentation)>
    <DefaultValue(95)>
    Public ReadOnly Property Enumeration As GenericProperty(Of Integer)
        Get
            Return DirectCast(Properties("Enumeration"), GenericProperty(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Present only when the device description supplies an "Offset" property; otherwise it is
    ''' Nothing.
    ''' </summary>
    <Category("Configuration")>
    <DisplayName("Offset")>
    <CustomEnumProvider(NameOf(OnQueryEnumMembers))>
    Public ReadOnly Property Offset As ObjectProperty
        Get
            Return Properties("Offset")
        End Get
    End Property

    <Category("Configuration")>
    <DisplayName("Units")>
    <CustomEnumProvider(NameOf(OnQueryEnumMembers))>
    <ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.StringRepresentation)>
    <DefaultValue(95)>
    Public ReadOnly Property Options As ObjectProperty
        Get
            Return Properties("Options")
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType As Braretix.Network.Data.Bacnet.ObjectType
        Get
            Return Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput
        End Get
    End Property

#End Region

#Region "Operations"

    Public Sub New(owner As BacnetWirelessInputResource)
        MyBase.New(owner)
    End Sub

    Protected Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()

        Dim model = DirectCast(ModelResource, BacnetWirelessInputResource)

        ' Handle the Bacnet configuration properties which destroy and redefine the PresentValue and Default properties.
        Dim defaultValueProp = AddConfigurationProperties()

        ' There is no Boolean fallback as in the binary variant, so DefaultValue can remain
        ' Nothing, and every later use of it is guarded.
        If defaultValueProp IsNot Nothing AndAlso DefaultValue Is Nothing Then
            AddViewModelProperty(ObjectTools.GetObjectFromQuery(model, defaultValueProp.BoundProperty), defaultValueProp, NameOf(DefaultValue))
        End If

        ' Add the Enumeration in first
        Dim propIndex As Integer = IndexOfProperty(ObjectName)

        If Offset IsNot Nothing Then
            propIndex += 1
            MovePropertyToIndex(Offset, propIndex)
        End If

        If Options IsNot Nothing Then
            propIndex += 1
            MovePropertyToIndex(Options, propIndex)
        End If

        If Enumeration IsNot Nothing Then
            propIndex += 1
            MovePropertyToIndex(Enumeration, propIndex)
        End If
        If DefaultValue IsNot Nothing Then
            propIndex += 1
            MovePropertyToIndex(DefaultValue, propIndex)
            DefaultValue.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
        End If

        ' Runs after the moves so Alarm ends up after every placed property.
        MovePropertyToIndex(Alarm, GetNextAvailablePropertyIndex)

        If Options IsNot Nothing Then
            ' Applies the current mode once before subscribing, so the initial editability matches
            ' the stored value.
            UpdateOptionsDependence(CType(Options.Value, RockerToggleMode))
            AddHandler Options.ValueChanged, AddressOf OnOptionSelectionChanged
        End If

    End Sub

    Protected Overrides Sub OnReinitializeViewProperties()
        ' Detaches before the base rebuilds the properties; otherwise the next
        ' InitializeViewProperties would subscribe a second handler.
        RemoveHandlers()

        MyBase.OnReinitializeViewProperties()
    End Sub

    Private Sub RemoveHandlers()
        If Options IsNot Nothing Then
            RemoveHandler Options.ValueChanged, AddressOf OnOptionSelectionChanged
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The Disposed guard skips handler removal on a repeated Dispose.
        If Not Disposed Then
            RemoveHandlers()
        End If
        MyBase.Dispose(disposing)
    End Sub


    Private Sub OnOptionSelectionChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        UpdateOptionsDependence(CType(e.NewValue, RockerToggleMode))
    End Sub

    Private Sub UpdateOptionsDependence(value As RockerToggleMode)
        If DefaultValue IsNot Nothing Then
            ' Momentary makes DefaultValue operational; any other mode locks it as always
            ' read-only.
            DefaultValue.AddAttribute(If(value = RockerToggleMode.Momentary,
                                         New OperationalAttribute(True),
                                         New OperationalAttribute(False, PropertyOperationState.AlwaysReadOnly)))
        End If
    End Sub

    Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        MyBase.OnModelResourcePropertyChanged(sender, e)

        Const textInputEnumUpdateRequired = True

        ' Add Enum to default value
        If e.PropertyName.Equals("ResourceFormat") = textInputEnumUpdateRequired OrElse
            e.PropertyName.Equals("EnumID") = textInputEnumUpdateRequired Then
            Using atr = PropertyAttributeBatchUpdateScope.Acquire(Me)
                atr.BatchUpdater.QueuePropertyAttributeAddition(DefaultValue, New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
            End Using
        End If
    End Sub

    Private Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
        ' Passes False as the second argument, where the binary variant passes True.
        Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(ModelResource, False)
    End Function

    Public Sub UpdateEnumeration() Implements IEnumerationEditable.UpdateEnumeration
        ' Guarded because DefaultValue exists only when the device description had a Default
        ' entry.
        If DefaultValue IsNot Nothing Then
            DefaultValue.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryDefaultValueMembers), False, True))
        End If
    End Sub

    Public Function EnumerationMode() As EnumerationMode Implements IEnumerationEditable.EnumerationMode
        Return Braretix.Gpl.Model.Configuration.Common.ViewModel.EnumerationMode.MultiValue
    End Function

    Public Function IsEnumerationOnProperty(prop As ObjectProperty) As Boolean Implements IEnumerationEditable.IsEnumerationOnProperty
        Return prop Is DefaultValue
    End Function

#End Region


End Class
End Namespace
