' Provides a SmartSense value whose content comes from a custom enumeration. It adds two
' configuration properties: an enumeration holder and a default value. The default value's choices
' are built on demand from the current enumeration's members. Property-change handling ties them
' together. When the data source changes, the enumeration key is filled from the resource's enum
' format if still empty. When the enumeration XML changes, the default-value choices and
' visibility are rebuilt. A ManualChange flag keeps the changes these handlers make from being
' handled again. After deserialization or copying, the holder is fixed up again.
Imports Braretix.Gpl.Model.Configuration.IP.CschBase
Imports Braretix.Gpl.Model.Configuration.IP.Et2
Imports Braretix.Gpl.Model.Configuration.IP.Halley
Imports Braretix.Gpl.Model.Configuration.IP.Sair
Imports Braretix.Gpl.Model.Configuration.IP.Cx9907

Namespace Configuration.IP.SmartSense
    <Serializable>
    <Global.Braretix.Shared.Properties.XmlElementName("Value")>
    <Global.Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(SmartSenseEnumerationValueXmlWriter))>
    Public Class SmartSenseEnumerationValue
        Inherits SmartSenseValue

#Region "Properties"
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property EnumerationManager As SmartSenseEnumerationManager
            Get
                ' The manager is reached through the value's ValueManager and its common resource.
                ' Nothing is returned if either is missing.
                Dim manager = ValueManager
                If manager IsNot Nothing AndAlso manager.CommonResource IsNot Nothing Then
                    Return manager.CommonResource.EnumerationManager
                End If
                Return Nothing
            End Get
        End Property

        <System.ComponentModel.Category("Configuration")>
        <Global.Braretix.Shared.Properties.MergeInParent(True)>
        <System.ComponentModel.MergableProperty(False)>
        <Global.Braretix.Shared.Properties.BindableProperty(False)>
        Public ReadOnly Property Enumeration As Global.Braretix.Shared.Properties.GenericProperty(Of SmartSenseEnumerationHolder)
            Get
                Return Properties("Enumeration")
            End Get
        End Property

        <System.ComponentModel.Category("Configuration")>
        <System.ComponentModel.DisplayName("Default value")>
        <System.ComponentModel.DefaultValue(-1)>
        <Global.Braretix.Shared.Properties.CustomEnumProvider("OnQuerySmartSenseDefaultValue", False, True, True)>
        <Global.Braretix.Shared.Properties.XmlRepresentation(Global.Braretix.Shared.Properties.XmlRepresentation.XmlAttributeMember)>
        <Global.Braretix.Shared.Properties.BindableProperty(False)>
        Public ReadOnly Property DefaultValue As Global.Braretix.Shared.Properties.GenericProperty(Of Double)
            Get
                Return Properties("DefaultValue")
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Identifies this value as the enumeration kind of SmartSense value.
        ''' </summary>
        Public Overrides ReadOnly Property Type As SmartSenseValueType
            Get
                Return SmartSenseValueType.Enumeration
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The holder starts as a new, empty holder. DefaultValue starts with the
            ' GenericProperty default.
            AddProperty(New Global.Braretix.Shared.Properties.GenericProperty(Of SmartSenseEnumerationHolder)(Me, "Enumeration", New SmartSenseEnumerationHolder()))
            AddProperty(New Global.Braretix.Shared.Properties.GenericProperty(Of Double)(Me, "DefaultValue"))

            'Overwrite default bindable attribute to prevent  binding on itself 
            Enumeration.Value.EnumerationName.AddAttribute(New Global.Braretix.Shared.Properties.BindablePropertyAttribute(False))
            ' Called after both properties are added and the enumeration name has been marked
            ' non-bindable.
            Save()
        End Sub

        ''' <summary>
        ''' Skips changes made while a handler is already running, changes that keep the same value,
        ''' and changes raised while deserializing.
        ''' </summary>
        Private Function ShouldHandleChange(e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs) As Boolean
            If ManualChange Then
                Return False
            End If
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If
            If InDeserializationProcess Then
                Return False
            End If
            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            If ShouldHandleChange(e) Then
                Try
                    Select Case True
                        Case e.Property Is DataSource
                            ' The flag is set before handling. Properties the handler sets, such
                            ' as the enumeration key, then do not re-enter this logic. The Finally
                            ' block always clears the flag.
                            ManualChange = True
                            HandleDataSourceChange()
                        Case e.Property Is Enumeration
                            ' Only a change to the enumeration's XML rebuilds the default-value
                            ' choices. Other sub-property changes only reach the next line.
                            If e.RootEvent.Property Is Enumeration.Value.EnumerationXml Then 'Fired when a property of the Enumeration changes
                                ManualChange = True
                                HandleEnumerationChange()
                            End If
                            ' The non-bindable attribute is applied again after every enumeration
                            ' change, so the name never becomes bindable to this value.
                            Enumeration.Value.EnumerationName.AddAttribute(New Global.Braretix.Shared.Properties.BindablePropertyAttribute(False))
                    End Select
                Finally
                    ManualChange = False
                End Try
            End If
            ' The base handler runs for every change, including those skipped above.
            MyBase.OnPropertyChanged(e)
        End Sub

        Private Sub HandleEnumerationChange()
            UpdateDefaultValueAttributes()
        End Sub

        Private Sub HandleDataSourceChange()
            UpdateEnumerationFullKey()
        End Sub

        Protected Overrides Sub InternalSetupValue()
            MyBase.InternalSetupValue()
            If Enumeration IsNot Nothing Then
                ' The holder finds the project (and so its enumeration) through the value that holds it.
                Enumeration.Value.SetOwner(Enumeration)
                Enumeration.Value.SetupComponent()
            End If
        End Sub

        Protected Overrides Sub UpdateConfigurationAttributes()
            MyBase.UpdateConfigurationAttributes()

            ' The enumeration attributes are refreshed before the default-value attributes, both
            ' after the base attributes.
            UpdateEnumerationAttributes()
            UpdateDefaultValueAttributes()
        End Sub

        Protected Overridable Sub UpdateEnumerationAttributes()
            If Enumeration Is Nothing OrElse Enumeration.Value.EnumerationName Is Nothing Then
                Exit Sub
            End If
            ' The old OperationalAttribute is removed before a new one is added, so repeated
            ' updates never stack attributes. Non-configurable values are hidden.
            Enumeration.Value.EnumerationName.RemoveAttribute(Of Global.Braretix.Shared.Properties.OperationalAttribute)()
            If IsConfigurableByUser Then
                Enumeration.Value.EnumerationName.AddAttribute(New Global.Braretix.Shared.Properties.OperationalAttribute(True))
            Else
                Enumeration.Value.EnumerationName.AddAttribute(New Global.Braretix.Shared.Properties.OperationalAttribute(False, Global.Braretix.Shared.Properties.PropertyOperationState.Hidden))
            End If
        End Sub

        Protected Overridable Sub UpdateDefaultValueAttributes()
            If DefaultValue Is Nothing Then
                Exit Sub
            End If
            DefaultValue.RemoveAttribute(Of Global.Braretix.Shared.Properties.CustomEnumProviderAttribute)()
            DefaultValue.RemoveAttribute(Of Global.Braretix.Shared.Properties.OperationalAttribute)()
            ' The provider calls OnQuerySmartSenseDefaultValue each time it is queried. The
            ' offered choices therefore follow the current enumeration, not the one present when
            ' the attribute was added.
            DefaultValue.AddAttribute(New Global.Braretix.Shared.Properties.CustomEnumProviderAttribute(Function(op) OnQuerySmartSenseDefaultValue(), True, True))
            If IsConfigurableByUser Then
                DefaultValue.AddAttribute(New Global.Braretix.Shared.Properties.OperationalAttribute(True))
            Else
                DefaultValue.AddAttribute(New Global.Braretix.Shared.Properties.OperationalAttribute(False, Global.Braretix.Shared.Properties.PropertyOperationState.Hidden))
            End If
        End Sub

        Protected Overridable Sub UpdateEnumerationFullKey()
            ' The key is filled only while it is empty, so a key the user has set is never
            ' overwritten by the data source.
            If Enumeration IsNot Nothing AndAlso Enumeration.Value.EnumerationFullKey IsNot Nothing AndAlso String.IsNullOrEmpty(Enumeration.Value.EnumerationFullKey.Value) Then
                Dim dataSourceResource As SmartSenseValueDataSourceResource = TryCast(DataSource.Value, SmartSenseValueDataSourceResource)
                If dataSourceResource IsNot Nothing Then
                    Dim resourceInfo As ResourceUsageInfo = dataSourceResource.GetResourceInfo()
                    If resourceInfo IsNot Nothing Then
                        Dim resourceOutputE As Shapes.Blocks.EnumFormat = TryCast(resourceInfo.ResourceFormat, Shapes.Blocks.EnumFormat)
                        If resourceOutputE IsNot Nothing Then
                            ' The key is built from the enum format's manager key and enumeration
                            ' key. The attributes are then refreshed so they match the new
                            ' enumeration.
                            Enumeration.Value.EnumerationFullKey.Value = CustomEnumerations.EnumerationHelper.GetEnumerationFullKey(resourceOutputE.ManagerKey, resourceOutputE.EnumerationKey)
                            UpdateConfigurationAttributes()
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when there is no holder. Otherwise the holder resolves the enumeration.
        ''' </summary>
        Public Function GetEnumeration() As CustomEnumerations.Enumeration
            If Enumeration IsNot Nothing Then
                Return Enumeration.Value.GetEnumeration()
            End If

            Return Nothing
        End Function

        Protected Function OnQuerySmartSenseDefaultValue() As Generic.List(Of Global.Braretix.Shared.Properties.PropertyEnumMember)
            Dim enumMembersList = New Generic.List(Of Global.Braretix.Shared.Properties.PropertyEnumMember)

            If Enumeration IsNot Nothing Then
                Dim currentEnumeration = GetEnumeration()
                If currentEnumeration IsNot Nothing Then
                    For Each enumItem In currentEnumeration.Members
                        ' A fixed-value member offers its numeric value. A range member offers its
                        ' start value. For example, a range member starting at 10 with text
                        ' "Medium" appears as 10/"Medium". Other member kinds are not offered. An
                        ' empty list is returned when there is no enumeration.
                        If TypeOf (enumItem) Is CustomEnumerations.FixedValueEnumerationMember Then
                            enumMembersList.Add(New Global.Braretix.Shared.Properties.PropertyEnumMember(DirectCast(enumItem, CustomEnumerations.FixedValueEnumerationMember).NumericValue,
                                                                                     enumItem.TextValue))
                        ElseIf TypeOf (enumItem) Is CustomEnumerations.RangeEnumerationMember Then
                            enumMembersList.Add(New Global.Braretix.Shared.Properties.PropertyEnumMember(DirectCast(enumItem, CustomEnumerations.RangeEnumerationMember).StartValue,
                                                                                     enumItem.TextValue))
                        End If
                    Next
                End If
            End If

            Return enumMembersList
        End Function

        Protected Overrides Sub OnDeserializationProcessCompleted(context As Global.Braretix.Shared.Serialization.DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
            ' The non-bindable mark on the enumeration name is restored once deserialization
            ' completes.
            Enumeration?.Value?.EnumerationName.AddAttribute(New Global.Braretix.Shared.Properties.BindablePropertyAttribute(False))
        End Sub

        Protected Overrides Sub EndCopyFrom(source As Global.Braretix.Shared.Properties.Component)
            MyBase.EndCopyFrom(source)
            ' After copying from another component, the holder re-resolves its enumeration.
            Enumeration.Value.RefreshEnumeration()
        End Sub
    End Class
End Namespace
