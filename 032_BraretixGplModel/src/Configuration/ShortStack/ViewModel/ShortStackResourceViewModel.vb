' Presents a ShortStack resource model object as a view model for property display, with its name,
' a reportable format string, and LonWorks change-of-value (COV) timing properties taken from the
' resource's configuration property bindings. InitializeViewProperties adds the name and container
' properties and scans the bindings into LonWorksProperties, a map from network variable to bound
' resource properties. AddLonWorksProperties later turns each map entry into seconds-based view
' properties. Three handlers share the m_Manual flag to keep the view Name, ObjectName and the
' model name in step without echoing changes back. Reinitialization detaches handlers, clears the
' map and restores incoming bindings around the base rebuild.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel.Blocks
Imports Braretix.Gpl.Model.ShortStack.ViewModel.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Generated
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Shortstack.Extensions
Imports Braretix.Shared.Queries

Namespace Configuration.ShortStack.ViewModel
Public Class ShortStackResourceViewModel
    Inherits ComponentViewModel
    Implements IQueryManagerProvider
    Implements IBindingRestorationHelperProvider
#Region "Fields"
    ''' <summary>
    ''' Groups bound resource properties by the network variable they configure, so several COV
    ''' settings of one variable end up in one list.
    ''' </summary>
    Private m_LonWorksProperties As Dictionary(Of INetworkVariable, List(Of ObjectProperty))
    ''' <summary>
    ''' Set while any name handler is copying a name between the model, Name and ObjectName, so the
    ''' other handlers skip writing it back.
    ''' </summary>
    Private m_Manual As Boolean
#End Region

#Region "Properties"

    Public ReadOnly Property QueryManager As Braretix.Shared.Queries.QueryManager Implements Braretix.Shared.Queries.IQueryManagerProvider.QueryManager
        Get
            ' Returns Nothing when no model resource is attached.
            Return If(ModelResource?.QueryManager, Nothing)
        End Get
    End Property

    Public ReadOnly Property BindingRestorationHelper As IBindingRestorationHelper Implements IBindingRestorationHelperProvider.BindingRestorationHelper
        Get
            ' A new helper is created on every read, and only when both a model resource and a
            ' project exist.
            If ModelResource Is Nothing Then Return Nothing
            If ViewModelManager.Project Is Nothing Then Return Nothing

            Return New ProjectBindingRestorationHelper(ViewModelManager.Project)
        End Get
    End Property

    Public ReadOnly Property LonWorksProperties As Dictionary(Of INetworkVariable, List(Of ObjectProperty))
        Get
            ' Created on first access, so callers such as SearchAssocietedLonWorkObjects and
            ' OnReinitializeViewProperties never see Nothing.
            If m_LonWorksProperties Is Nothing Then
                m_LonWorksProperties = New Dictionary(Of INetworkVariable, List(Of ObjectProperty))
            End If
            Return m_LonWorksProperties
        End Get
    End Property

    <Category("General")>
    <DisplayName("Object name")>
    Public ReadOnly Property ObjectName As GenericProperty(Of String)
        Get
            ' Reads the entry that InitializeViewProperties registers under "ObjectName".
            Return DirectCast(Properties("ObjectName"), GenericProperty(Of String))
        End Get
    End Property

    Public ReadOnly Property ModelResource As ShortStackResource
        Get
            ' DirectCast yields Nothing when ModelObject is Nothing, and throws
            ' InvalidCastException when it holds another type.
            Return DirectCast(ModelObject, ShortStackResource)
        End Get
    End Property

    ''' <summary>
    ''' Gets the lonworks objects associated to the resource.
    ''' </summary>
    ''' <value>The lonworks objects.</value>
    <Browsable(False)>
    Public ReadOnly Property LonWorksObjects As GenericProperty(Of ObjectPropertyContainerCollection(Of ComponentViewModel))
        Get
            ' Registered in InitializeViewProperties with no model property behind it;
            ' SetAttributeToLonWorksObjects and Dispose walk its view models.
            Return DirectCast(Properties("LonWorksObjects"), GenericProperty(Of ObjectPropertyContainerCollection(Of ComponentViewModel)))
        End Get
    End Property

    <Browsable(False)>
    <Reportable(True, 10, "Format")>
    Public ReadOnly Property ReportableFormat As CustomGenericProperty(Of String)
        Get
            ' The value is computed on demand by GetFormatAsString, which is passed as the
            ' callback when the property is created.
            Return DirectCast(Properties("ReportableFormat"), CustomGenericProperty(Of String))
        End Get
    End Property
#End Region

#Region "Constructor & Initialization"
    Public Sub New(owner As ShortStackResource)
        ' A Nothing owner gets an empty display name instead of failing on owner.Name.
        MyBase.New(owner, If(owner Is Nothing, "", owner.Name))
        ' Subscribes to Name and to the model's events; RemoveHandlers must detach exactly these
        ' three.
        Addhandlers()
    End Sub

    Protected Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()

        Dim resource = DirectCast(ModelObject, ShortStackResource)
        ' ObjectName and Name both start from the model name, so the sync handlers begin with all
        ' three names equal.
        Me.AddProperty(New GenericProperty(Of String)(Me, "ObjectName", resource.Name))
        Me.Name.Value = resource.Name
        ' Passes Nothing as the reference because this container is not backed by a model
        ' property.
        AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of ObjectPropertyContainerCollection(Of ComponentViewModel))(Me, "LonWorksObjects", New ObjectPropertyContainerCollection(Of ComponentViewModel)))
        ' Must run before AddLonWorksProperties, which only turns entries that are already in the
        ' map into view properties.
        SearchAssocietedLonWorkObjects(resource)

        AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableFormat", AddressOf GetFormatAsString))
    End Sub

    Private Sub Addhandlers()
        ' Lets a rename in the view reach ObjectName and the model through OnResourceNameChanged.
        AddHandler Name.ValueChanged, AddressOf OnResourceNameChanged

        AddHandler ModelResource.ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
        AddHandler ModelResource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
    End Sub

    Protected Overrides Sub ReinitializeViewProperties()
        ' When there is no project, both stay Nothing and the rebuild runs without saving or
        ' restoring bindings.
        Dim bindingRestorationHelper As ProjectBindingRestorationHelper = Nothing
        Dim restorePoint As ObjectPropertyBindingRestorePoint = Nothing

        If ViewModelManager.Project IsNot Nothing Then
            bindingRestorationHelper = New ProjectBindingRestorationHelper(ViewModelManager.Project)
            restorePoint = New ObjectPropertyBindingRestorePoint()
            ' Bindings that point at this view model's properties are saved before the base
            ' rebuild replaces the property objects, and are reattached afterwards.
            restorePoint.BackupIncommingBindings(Me)
        End If

        MyBase.ReinitializeViewProperties()

        If restorePoint IsNot Nothing AndAlso restorePoint IsNot Nothing Then
            restorePoint.RestoreBindings(bindingRestorationHelper)
        End If
    End Sub

    Protected Overrides Sub OnReinitializeViewProperties()
        ' Handlers are detached so that events raised during the rebuild are not handled, and so
        ' that Addhandlers afterwards does not subscribe twice.
        RemoveHandlers()

        ' Cleared so the rescan during the rebuild does not append the same properties to the
        ' existing lists a second time.
        LonWorksProperties.Clear()
        MyBase.OnReinitializeViewProperties()


        Addhandlers()
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler Name.ValueChanged, AddressOf OnResourceNameChanged
        RemoveHandler ModelResource.ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
        RemoveHandler ModelResource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
    End Sub

    Protected Overridable Sub SearchAssocietedLonWorkObjects(resource As ShortStackResource)
        For Each binding In resource.ConfigurationPropertyBindings
            ' Only bindings whose resource property name contains MinSendTime, CovPeriod or
            ' CovIncrement are kept.
            If binding.ResourceProperty.Name.Contains("MinSendTime") OrElse
                binding.ResourceProperty.Name.Contains("CovPeriod") OrElse
                    binding.ResourceProperty.Name.Contains("CovIncrement") Then

                If resource.Properties.Contains(binding.ResourceProperty.Name) Then
                    ' The network variable path is the query path up to
                    ' "/ConfigurationProperties"; for "Dev/nvoA/ConfigurationProperties/x" that
                    ' gives "Dev/nvoA". A path without that segment makes IndexOf return -1, and
                    ' Substring then throws ArgumentOutOfRangeException.
                    Dim networkVariable = GetNetworkVariable(binding.ResourceProperty, binding.ConfigurationPropertyQueryPath.Substring(0, binding.ConfigurationPropertyQueryPath.IndexOf("/ConfigurationProperties")))
                    If networkVariable IsNot Nothing Then

                        ' The first property found for a variable creates its list; later ones are
                        ' appended, so the order follows the binding order.
                        If Not LonWorksProperties.ContainsKey(networkVariable) Then
                            LonWorksProperties(networkVariable) = New List(Of ObjectProperty)
                        End If
                        LonWorksProperties(networkVariable).Add(binding.ResourceProperty)
                    End If
                End If
            End If
        Next

    End Sub
#End Region

#Region "CoV Properties"
    Protected Sub AddLonWorksProperties()
        For Each key In LonWorksProperties.Keys
            ' Every direction other than Input takes the output path.
            If key.Direction = NetworkVariableDirection.Input Then
                AddInputNetworkVariableProperties(key, LonWorksProperties(key))
            Else
                AddOutputNetworkVariableProperties(key, LonWorksProperties(key))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Add the CoV properties associated to the input network variable.
    ''' </summary>
    Protected Sub AddInputNetworkVariableProperties(nv As INetworkVariable, items As List(Of ObjectProperty))
        Dim MaxReceiveTimeProperty As ObjectProperty = Nothing

        For Each prop In items
            ' DisplayName is matched after removing spaces and lowercasing ("Max Receive Time"
            ' becomes "maxreceivetime"). Exit For keeps the first match.
            If prop.Name.Contains("CovPeriod") OrElse prop.DisplayName.Replace(" ", "").ToLower.Contains("maxreceivetime") Then
                MaxReceiveTimeProperty = prop
                Exit For
            End If
        Next

        If MaxReceiveTimeProperty IsNot Nothing Then
            ' Shown in seconds; the range upper bound 65535 / 10 is a floating-point division, so
            ' it is 6553.5.
            Dim maxReceiveTimeViewProperty As New PropertyWithUnits(Of Double)(Me, MaxReceiveTimeProperty.Name, UnitsManager.GetUnit(EngineeringUnits.Seconds))

            AddViewModelPropertyWithReference(MaxReceiveTimeProperty, maxReceiveTimeViewProperty,
                                                  New Attribute() {
                                              New CategoryAttribute($"LonWorks Properties - {nv.ProgrammaticName}"),
                                              New DisplayNameAttribute($"COV max receive time"),
                                              New RangeAttribute(0, 65535 / 10)
                                                  }
                                              )

            ' Set after registration so the user cannot switch this value to other units.
            maxReceiveTimeViewProperty.FreezeUnits = True
        End If
    End Sub

    ''' <summary>
    ''' Add the CoV properties associated to the output network variable.
    ''' </summary>
    Protected Sub AddOutputNetworkVariableProperties(nv As INetworkVariable, items As List(Of ObjectProperty))
        Dim MinSendTimeProperty As ObjectProperty = Nothing
        Dim CovPeriod As ObjectProperty = Nothing
        Dim CovIncrement As ObjectProperty = Nothing

        For Each prop In items
            ' Each later match overwrites the earlier one. Because of the ElseIf order, a property
            ' that matches the CovPeriod test is never considered as min send time or increment.
            If prop.Name.Contains("CovPeriod") OrElse prop.DisplayName.Replace(" ", "").ToLower.Contains("maxsendtime") Then
                CovPeriod = prop
            ElseIf prop.Name.Contains("MinSendTime") OrElse prop.DisplayName.Replace(" ", "").ToLower.Contains("mminsendtime") Then
                MinSendTimeProperty = prop
            ElseIf prop.Name.Contains("CovIncrement") OrElse prop.DisplayName.Replace(" ", "").ToLower.Contains("covincrement") Then
                CovIncrement = prop
            End If
        Next


        If MinSendTimeProperty IsNot Nothing Then
            Dim minSendTimeViewProperty As New PropertyWithUnits(Of Double)(Me, MinSendTimeProperty.Name, UnitsManager.GetUnit(EngineeringUnits.Seconds))
            AddViewModelPropertyWithReference(MinSendTimeProperty, minSendTimeViewProperty,
                                                  New Attribute() {
                                                    New CategoryAttribute($"LonWorks Properties - {nv.ProgrammaticName}"),
                                                  New DisplayNameAttribute($"COV min send time"),
                                                  New RangeAttribute(0, 65535 / 10)}
                                              )
            minSendTimeViewProperty.FreezeUnits = True
        End If

        If CovPeriod IsNot Nothing Then
            Dim covPeriodViewProperty As New PropertyWithUnits(Of Double)(Me, CovPeriod.Name, UnitsManager.GetUnit(EngineeringUnits.Seconds))
            AddViewModelPropertyWithReference(CovPeriod, covPeriodViewProperty,
                                              New Attribute() {New CategoryAttribute($"LonWorks Properties - {nv.ProgrammaticName}"),
                                              New DisplayNameAttribute($"COV max send time"),
                                              New RangeAttribute(0, 65535 / 10)}
                                              )
            covPeriodViewProperty.FreezeUnits = True
        End If

        If CovIncrement IsNot Nothing Then
            ' Unlike the timing properties, this one gets no seconds unit and no range.
            Dim covIncrementViewProperty As New PropertyWithUnits(Of Double)(Me, CovIncrement.Name)
            ' Requires the property to be a DrfConfigurationProperty, otherwise DirectCast throws.
            ' For a structured value, the value is refreshed first and the view then binds to the
            ' structure's first child node instead of the whole property.
            If TypeOf (DirectCast(CovIncrement, DrfConfigurationProperty).ValueNode) Is StructureTreeNode Then
                DirectCast(CovIncrement, DrfConfigurationProperty).RefreshValue()
                CovIncrement = DirectCast(CovIncrement, DrfConfigurationProperty).ValueNode.Nodes(0)
            End If

            AddViewModelPropertyWithReference(CovIncrement, covIncrementViewProperty,
                                              New Attribute() {New CategoryAttribute($"LonWorks Properties - {nv.ProgrammaticName}"),
                                              New DisplayNameAttribute($"COV increment")}
                                              )
            covIncrementViewProperty.FreezeUnits = True
        End If

    End Sub

    Private Function GetRange(prop As ObjectProperty) As RangeAttribute
        Dim rangeAttribute As RangeAttribute = Nothing
        ' Select Case True runs the first case whose type test holds. Owners that match no case
        ' produce no range.
        Select Case True
            Case TypeOf prop.Owner Is ShortStackHardwareOutputResource
                rangeAttribute = New RangeAttribute(DirectCast(prop.Owner, ShortStackHardwareOutputResource).Minimum.Value, DirectCast(prop.Owner, ShortStackHardwareOutputResource).Maximum.Value)
            Case TypeOf prop.Owner Is ShortStackHardwareInputResource
                rangeAttribute = New RangeAttribute(DirectCast(prop.Owner, ShortStackHardwareInputResource).Minimum.Value, DirectCast(prop.Owner, ShortStackHardwareInputResource).Maximum.Value)
            Case TypeOf prop.Owner Is ShortStackVavActuatorResource, TypeOf prop.Owner Is ShortStackVavDiffPressureResource
                rangeAttribute = New RangeAttribute(0, 65535 / 10)
            Case TypeOf prop.Owner Is ShortStackNetworkVariableOutputResource
                Dim nvoResource = DirectCast(prop.Owner, ShortStackNetworkVariableOutputResource)
                If TypeOf nvoResource.Type.TypeRootNode Is ScalarTreeNode Then
                    Dim node = DirectCast(nvoResource.Type.TypeRootNode, ScalarTreeNode)
                    rangeAttribute = New RangeAttribute(node.AbsoluteMinimum, node.AbsoluteMaximum)
                End If
        End Select

        If rangeAttribute IsNot Nothing Then
            ' An empty or inverted range, such as minimum 5 and maximum 5, is dropped, and Nothing
            ' is returned.
            If rangeAttribute.MaximumValue <= rangeAttribute.MinimumValue Then
                Return Nothing
            End If
        End If

        Return rangeAttribute
    End Function

#End Region

#Region "Methodes"
    Protected Overridable Function GetNetworkVariable(prop As ResourceProperty, queryPath As String) As INetworkVariable
        Dim relativeQueryPath = queryPath
        ' The path is resolved through the device's ILonService. The result is cast directly, so
        ' an object of another type throws, while Nothing passes through to the caller's null
        ' check.
        Dim absoluteQueryPath = prop.ResourceOwner.DevicePlatform.Device.GetService(Of ILonService).GetObjectFromQuery(relativeQueryPath, False)
        Return DirectCast(absoluteQueryPath, INetworkVariable)
    End Function


    Protected Sub SetAttributeToLonWorksObjects(att As Attribute)
        ' Attribute additions are queued on the scope's batch updater, and the Using block
        ' disposes the scope at the end.
        Using scope = PropertyAttributeBatchUpdateScope.Acquire(Me)

            For Each viewmodel As ComponentViewModel In LonWorksObjects.Value
                For Each prop In viewmodel.Properties
                    ' Name and ObjectName are left out so they do not receive the attribute.
                    If prop.Name <> "Name" AndAlso prop.Name <> "ObjectName" Then
                        scope.BatchUpdater.QueuePropertyAttributeAddition(prop, att)
                    End If
                Next
            Next
        End Using
    End Sub

    Protected Overrides Function GetViewModelManager() As ViewModelManager
        ' Depends on ModelResource and its Project being set.
        Return ModelResource.Project.ViewModelManager
    End Function

    ''' <summary>
    ''' m_Manual guards against re-entry: while this handler sets ObjectName, OnPropertyChanged does
    ''' not write the name back to the model, so the handler names the model itself (a rename in the
    ''' tree's details). Finally resets the flag even if the set throws.
    ''' </summary>
    Private Sub OnResourceNameChanged(sender As Object, e As PropertyValueChangedEventArgs)

        If e.ValueChanged Then
            If Not m_Manual Then
                m_Manual = True
                Try
                    ObjectName.Value = CStr(e.NewValue)
                    ModelResource.Name = CStr(e.NewValue)
                Finally
                    m_Manual = False
                End Try
            End If
        End If

    End Sub
#End Region

    Protected Overrides Sub Dispose(disposing As Boolean)

        ' Handlers are detached and child view models are disposed only on the first call; the
        ' base Dispose runs on every call.
        If Not Disposed Then
            RemoveHandlers()

            ' Dispose and remove all LonWorks objects.
            If LonWorksObjects IsNot Nothing AndAlso LonWorksObjects.Value IsNot Nothing Then
                For Each objectViewModel In LonWorksObjects.Value
                    objectViewModel.Dispose()
                Next

                ' Clearing after disposal leaves no disposed view models in the collection.
                LonWorksObjects.Value.Clear()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private Sub OnCovIncrementValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
        ' Reapplies the project's current measurement system to refresh unit-dependent values.
        ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
    End Sub

    Public Overrides Sub Unregister(recursive As Boolean)
        ' Removes the registration for this model resource. With recursive, nested
        ' ComponentViewModel values are unregistered in turn.
        ViewModelManager.RemoveViewModelObject(ModelResource)

        If recursive Then
            For Each prop In Properties
                If TypeOf prop.Value Is ComponentViewModel Then
                    DirectCast(prop.Value, ComponentViewModel).Unregister(recursive)
                End If
            Next
        End If
    End Sub


#Region "Model changes"
    ''' <summary>
    ''' Overridable hook for subclasses; the base does nothing with resource property changes.
    ''' </summary>
    Protected Overridable Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
        ' Do nothing.
    End Sub


    Protected Overridable Sub OnModelResourcePropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "Name" Then
            ' Intermediate renumbering steps are ignored, so only the final name reaches the view.
            If ModelResource.ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep Then
                ' Still runs during a sync if ObjectName differs from the model name. For example,
                ' a model renamed to "B" while ObjectName is "A" still updates the view.
                If Not m_Manual OrElse (ObjectName IsNot Nothing AndAlso String.Equals(ModelResource.Name, ObjectName.Value) = False) Then
                    m_Manual = True

                    Try
                        If ObjectName IsNot Nothing Then ObjectName.Value = ModelResource.Name
                        Name.Value = ModelResource.Name

                    Finally
                        m_Manual = False
                    End Try
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        ' Edits that come from the sync handlers are ignored here while m_Manual is set, so they
        ' are not written back to the model. The base call below runs in every case.
        If Not m_Manual AndAlso e.ValueChanged AndAlso ModelResource IsNot Nothing Then
            If e.Property.Name = "ObjectName" AndAlso ObjectName IsNot Nothing Then
                m_Manual = True
                Try
                    ' The model is renamed before Name, so OnModelResourcePropertyChanged sees the
                    ' flag set and finds ObjectName already equal to the model name.
                    ModelResource.Name = ObjectName.Value
                    Name.Value = ObjectName.Value

                Finally
                    m_Manual = False
                End Try
            ElseIf e.Property.Name = "CommonNetworkName" AndAlso Properties.Contains("CommonNetworkName") Then
                ' Raises a value-changed notification for CommonNetworkName again with Nothing as
                ' the event data.
                Properties("CommonNetworkName").NotifyValueChanged(Properties("CommonNetworkName"), Nothing)
            End If
        End If

        MyBase.OnPropertyChanged(e)
    End Sub

    Private Function GetFormatAsString() As String
        Dim format = ModelResource.ResourceFormat

        ' Resources without a format report an empty string.
        If format IsNot Nothing Then
            Return format.ToString(ViewModelManager.Project)
        End If

        Return String.Empty
    End Function
#End Region

    Public Overrides Function FilterErrorWhenViewModelValueChanged(ex As Exception, e As PropertyValueChangedEventArgs) As Boolean
        ' Returns True only for an OverflowException on a property whose name contains "SendTime"
        ' when the new value converts to NaN. CSng can itself throw if NewValue is not numeric.
        If TypeOf ex Is OverflowException AndAlso Single.IsNaN(CSng(e.NewValue)) AndAlso e.Property.Name.Contains("SendTime") Then
            Return True
        End If

        Return False
    End Function
End Class
End Namespace
