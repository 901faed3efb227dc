' Provides the property-grid editor for a BACnet multi-state value resource. It adds an
' enumeration id and a default value on top of the COV, commandable and alarm properties set up by
' the base class. The choices for the default value come from the resource's enumeration. The enum
' provider on DefaultValue is attached again whenever the model's EnumID changes or
' UpdateEnumeration is called, so the offered members follow the current enumeration. Validation
' of DefaultValue rejects edits while the model has no enumeration.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.CS
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel


    ''' <summary>
    ''' Defines the editor of <see cref="BacnetMultiStateValueResource"/>.
    ''' </summary>
    ''' <seealso cref="BacnetObjectValueResourceViewModel" />
    ''' <seealso cref="Braretix.Gpl.Model.Configuration.Common.ViewModel.IEnumerationEditable" />
    <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetMultiStateValue))>
    Public Class BacnetMultiStateValueResourceViewModel
        Inherits BacnetObjectValueResourceViewModel
        Implements IEnumerationEditable

        ''' <summary>
        ''' The display and enum provider attributes refer to private methods of this class by their
        ''' string names, so those methods must keep the names "GetFormattedDefaultValue" and
        ''' "OnQueryDefaultValueMembers". The validator attribute also uses a string name,
        ''' "OnValidateIPAddress".
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <Reportable(True, 25, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <CustomEnumProvider("OnQueryDefaultValueMembers")>
        <CustomValidator("OnValidateIPAddress")>
        Public ReadOnly Property DefaultValue As GenericProperty(Of Integer)
            Get
                ' The "DefaultValue" key matches the name given when the property is created in
                ' InitializeViewProperties, so this getter only works after that method has run.
                Return CType(Properties("DefaultValue"), GenericProperty(Of Integer))
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.MultiStateValue
            End Get
        End Property

        <Browsable(False)>
        <Category("BACnet Properties")>
        <DisplayName("Enumeration")>
        Public ReadOnly Property EnumID As GenericProperty(Of Integer)
            Get
                Return CType(Properties("EnumID"), GenericProperty(Of Integer))
            End Get
        End Property


        Public Sub New(owner As AdvancedConfigurableResource)

            ' The owner is cast to BacnetObjectValueResource, so passing any other kind of
            ' AdvancedConfigurableResource throws InvalidCastException here.
            MyBase.New(CType(owner, BacnetObjectValueResource))

        End Sub

        Protected Overrides Sub InitializeViewProperties()

            ' The base call must come first. It creates the COV properties, ReportableCommandable
            ' and Alarm, and the Alarm move at the end of this method depends on Alarm already
            ' existing.
            MyBase.InitializeViewProperties()

            ' This assumes ModelResource is a BacnetMultiStateValueResource; any other model fails
            ' the cast.
            Dim res = CType(ModelResource, BacnetMultiStateValueResource)
            AddViewModelPropertyWithReference(res.EnumID, New GenericProperty(Of Integer)(Me, "EnumID"))
            AddViewModelPropertyWithReference(res.DefaultValue, New GenericProperty(Of Integer)(Me, "DefaultValue"))

            ' Alarm is placed right after DefaultValue, overriding the base class, which put it at
            ' the end. For example, if DefaultValue sits at index 7, Alarm moves to index 8.
            MovePropertyToIndex(Alarm, IndexOfProperty(DefaultValue) + 1)

        End Sub

        Private Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(ModelResource, False)
        End Function

        Private Function GetFormattedDefaultValue() As String
            ' Without a resource format the default value is shown as the plain number, so 3
            ' displays as "3".
            If ModelResource.ResourceFormat IsNot Nothing Then
                Return ModelResource.ResourceFormat.GetFormattedText(DefaultValue.Value, ViewModelManager.Project)
            Else
                Return DefaultValue.Value
            End If
        End Function

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)

            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' Only a change to "EnumID" refreshes the enum provider. The comparison is
            ' case-sensitive.
            If e.PropertyName.Equals("EnumID") Then
                ' A new provider attribute is attached so the default value's member list is
                ' rebuilt from the new enumeration. UpdateEnumeration performs the same step.
                CType(DefaultValue, ObjectMember).AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True))
            End If
        End Sub

#Region "IEnumerationEditable"
        Public Sub UpdateEnumeration() Implements IEnumerationEditable.UpdateEnumeration
            CType(DefaultValue, ObjectMember).AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True))
        End Sub

        Public Function EnumerationMode() As EnumerationMode Implements IEnumerationEditable.EnumerationMode
            Return EnumerationMode.MultiValue
        End Function

        Public Function IsEnumerationOnProperty(prop As ObjectProperty) As Boolean Implements IEnumerationEditable.IsEnumerationOnProperty
            ' This is a reference comparison, so only the exact DefaultValue property instance
            ' counts as carrying the enumeration.
            Return prop Is DefaultValue
        End Function

        Protected Sub OnValidateIPAddress(prop As ObjectProperty, value As String)
            ' The value being entered is not inspected; the check depends only on whether the
            ' model, cast to IEnumerationResource, currently has an enumeration. Throwing rejects
            ' the edit with the message below.
            If CType(ModelResource, IEnumerationResource).Enumeration Is Nothing Then
                Throw New InvalidConfigurationException("A valid enumeration must be configured for the Multi State Value to work properly.")
            End If
        End Sub
#End Region
    End Class
End Namespace
