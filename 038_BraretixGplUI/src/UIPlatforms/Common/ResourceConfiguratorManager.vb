Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data
Imports Braretix.Network.Win

Namespace UIPlatforms.Common
    ''' <summary>
    ''' Tracks resource changes made since the last Save or Cancel. New resources go into the
    ''' project at once, while deletions of existing resources are held back until Save, so Cancel
    ''' can restore the state from before the session.
    ''' </summary>
    Public MustInherit Class ResourceConfiguratorManager

#Region "Member Variables"

        Private m_Application As GplApplication
        ''' <summary>
        ''' Both lists only hold resources changed since the last Save or Cancel.
        ''' </summary>
        Private m_CreatedResources As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()
        Private m_DeletedResources As List(Of ResourceUsageInfo) = New List(Of ResourceUsageInfo)()

#End Region

#Region "Properties"

        Public ReadOnly Property Application() As GplApplication
            Get
                Return Me.m_Application
            End Get
        End Property

        Protected ReadOnly Property CreatedResources() As List(Of ResourceUsageInfo)
            Get
                Return Me.m_CreatedResources
            End Get
        End Property

        Protected ReadOnly Property DeletedResources() As List(Of ResourceUsageInfo)
            Get
                Return Me.m_DeletedResources
            End Get
        End Property

#End Region

#Region "Events"

        Public Event LearnFinished(sender As Object, e As System.EventArgs)

#End Region

#Region " Constructors "

        Public Sub New(application As GplApplication)
            Me.m_Application = application
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Return the control used to configure the specified resource.
        ''' </summary>
        ''' <param name="resource">The resource to configure.</param>
        ''' <returns>The configuration control.</returns>
        Public MustOverride Function GetResourceControl(resource As ResourceUsageInfo) As Control

        ''' <summary>
        ''' Raise the LearnFinished event. Must be called by overriding classes when the bulk creation process is finished.
        ''' </summary>
        ''' <param name="e">The arguments for this event.</param>
        Protected Overridable Sub OnLearnFinished(e As EventArgs)
            ' Overrides must call this base method, or LearnFinished is never raised.
            RaiseEvent LearnFinished(Me, e)
        End Sub

        ''' <summary>
        ''' Return the list of resource types that support configuration through this plugin.
        ''' </summary>
        ''' <returns>The list of resource types with configuration support.</returns>
        Public Function GetConfigurableResourceTypes() As List(Of Type)

            Dim allResources = Application.DevicePlatform.GetAllResourceTypes()
            Dim resources = New List(Of Type)()

            For Each resourceType As Type In allResources
                ' The attribute is not looked up on base types, so a subclass of an eligible type
                ' is listed only if it carries the attribute itself.
                If resourceType.IsDefined(GetType(ResourceConfiguratorEligibilityAttribute), False) Then
                    resources.Add(resourceType)
                End If
            Next

            Return resources
        End Function

        ''' <summary>
        ''' Determine if the Relations Manager can potentially manipulate instances of the specified resource type. In the case of a GroupResource, the configuration panel can de
        '''   termine if the group resource present filters based on its configuration property.
        ''' </summary>
        ''' <param name="resourceType">The resource type.</param>
        ''' <returns>True to handle the specified resource type; False otherwise.</returns>
        Public Function CanManageResourceRelations(resourceType As Type) As [Boolean]
            ' Types without the attribute cannot manage relations. Only the first attribute
            ' instance is read, and base types are not searched.
            Return If(resourceType.IsDefined(GetType(ResourceConfiguratorEligibilityAttribute), False), CType(resourceType.GetCustomAttributes(GetType(ResourceConfiguratorEligibilityAttribute), False)(0), ResourceConfiguratorEligibilityAttribute).ManageRelations, False)
        End Function

        ''' <summary>
        ''' Indicate if the created ResourceUsage as returned in the Learn method is eligible to be added to the configuration list. Determine if a
        '''   resource is eligible must be peformed on a case by case basis depending on the type of the resource.
        ''' </summary>
        ''' <param name="resource">The created resource</param>
        ''' <returns>True if the resource is eligible, False otherwise</returns>
        Public Overridable Function IsResourceAddedEligible(resource As ResourceUsageInfo) As [Boolean]
            ' By default every created resource is accepted.
            Return True
        End Function

        ''' <summary>
        ''' Indicate if the type is a dynamic resource or not
        ''' </summary>
        ''' <param name="resourceType">The type of resource</param>
        ''' <returns>True if the type is dynamic, False otherwise</returns>
        Public Function IsDynamicResource(resourceType As Type) As [Boolean]
            ' A type is dynamic only when bit 64 of its DefaultResourceModeAttribute mode is set.
            ' Types without the attribute are never dynamic.
            Return If(resourceType.IsDefined(GetType(Braretix.Gpl.Model.Configuration.DefaultResourceModeAttribute), False), (CType(resourceType.GetCustomAttributes(GetType(Braretix.Gpl.Model.Configuration.DefaultResourceModeAttribute), False)(0), Braretix.Gpl.Model.Configuration.DefaultResourceModeAttribute).Mode And ResourceMode.Dynamic) = ResourceMode.Dynamic, False)
        End Function

        ''' <summary>
        ''' Create a new resource of specified type. The configuration plugin must provide a mecanism to delete the resources that were just created.
        ''' </summary>
        ''' <returns>The created resource.</returns>
        Public Function CreateResource(resourceType As Type) As ResourceUsageInfo
            ' Passing Nothing keeps the automatic default name.
            Return CreateResource(resourceType, Nothing)
        End Function

        ''' <summary>
        ''' Create a new resource of specified type. The configuration plugin must provide a mecanism to delete the resources that were just created.
        '''   The specified name is used if provided otherwise an automatic default name is used.
        ''' </summary>
        ''' <returns>The created resource.</returns>
        Public Function CreateResource(resourceType As Type, defaultName As String) As ResourceUsageInfo
            Dim resource As ResourceUsageInfo
            ' The resource gets an automatic name first. A non-empty defaultName replaces it
            ' before the resource is added to the project.
            resource = Application.ProjectManager.Project.ResourceManager.CreateNextResource(resourceType, Nothing, String.Empty, True)
            If Not String.IsNullOrEmpty(defaultName) Then
                resource.Name = defaultName
            End If

            Application.ProjectManager.Project.ResourceManager.AddResourceInfo(resource)
            Me.m_CreatedResources.Add(resource)
            Return resource
        End Function

        ''' <summary>
        ''' Delete a resource
        ''' </summary>
        ''' <param name="resource">The resource to be deleted</param>
        Public Sub DeleteResource(resource As ResourceUsageInfo)
            ' A resource created in this session did not exist before, so it is deleted now and
            ' dropped from tracking. Any other resource is only queued, so that Cancel can keep
            ' it.
            If Me.m_CreatedResources.Contains(resource) Then
                Me.m_CreatedResources.Remove(resource)
                resource.Delete()
            Else
                Me.m_DeletedResources.Add(resource)
            End If
        End Sub

        ''' <summary>
        ''' Save the modifications to the resources
        ''' </summary>
        Public Sub Save()
            ' Only queued deletions need applying here, because created resources were already
            ' added to the project when CreateResource ran.
            For Each resource As ResourceUsageInfo In Me.m_DeletedResources
                resource.Delete()
            Next

            ' Both lists are cleared so that a later Cancel does not delete resources that this
            ' Save kept, and a later Save does not delete the same resources again.
            Me.m_CreatedResources.Clear()
            Me.m_DeletedResources.Clear()
        End Sub

        ''' <summary>
        ''' Cancel the modifications to the resources
        ''' </summary>
        Public Sub Cancel()
            ' Created resources are already in the project, so they must be deleted to undo them.
            ' Queued deletions are simply forgotten, which leaves those resources in place.
            For Each resource As ResourceUsageInfo In Me.m_CreatedResources
                resource.Delete()
            Next

            ' Clearing here keeps a later Save from deleting resources whose deletion was
            ' cancelled.
            Me.m_CreatedResources.Clear()
            Me.m_DeletedResources.Clear()
        End Sub

        ''' <summary>
        ''' Base method used by child classes to register the specific resource actions that can be applied to a group of resource
        '''   The registered actions will be included into the ResourceActionCollection used by the configuration list
        '''   in the relations manager
        ''' </summary>
        ''' <param name="resourceActions">The collection of resource actions to add specific actions into</param>
        ''' <param name="configurableType">The type for which actions must be registered</param>
        Public Overridable Sub RegisterSpecialGroupActions(resourceActions As ResourceActionCollection, configurableType As Type)
        End Sub

        ''' <summary>
        ''' Base method used by child classes to register the specific resource actions that can be applied to a single resource element
        '''   The registered actions will be included into the ResourceActionCollection used by the configuration list
        '''   in the relations manager
        ''' </summary>
        ''' <param name="resourceActions">The collection of resource actions to add specific actions into</param>
        ''' <param name="resourceType">The type of resource for which actions must be registered</param>
        Public Overridable Sub RegisterSpecialResourceActions(resourceActions As ResourceActionCollection, resourceType As Type)
        End Sub

        ''' <summary>
        ''' Validate the configuration created by the user. This method should be override if the validation of certain points are necessary, like
        ''' the validation of the group resource configuration.
        ''' </summary>
        ''' <returns>True if the configuration is valid and should be saved, False otherwise</returns>
        Public Overridable Function ValidationConfiguration() As Boolean
            ' By default every configuration is considered valid.
            Return True
        End Function

        Public Shared Sub CreateNumericPropertyEditor(prop As LightAndSunblindPropertyInfo, parentControl As Control, measurementSystem As MeasurementSystem)
            Dim editor As New Braretix.Network.Win.NumericPropertyEditor()
            editor.Margin = New Padding(2)
            ' Leaves 50 pixels of the parent's width free. Only the numeric editor sets its width.
            editor.Width = parentControl.Width - 50
            editor.DisplayMode = DirectCast(prop.DisplayMode, PropertyEditorDisplayMode)
            editor.PropertyName = prop.Name & ":"
            ' A NameSize of -1 or less leaves the name label auto-sized. Otherwise the editing
            ' controls start at that fixed offset, which lets editors line up.
            If prop.NameSize > -1 Then
                editor.AutoSizePropertyName = False
                editor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            SetEditorRange(editor, prop, measurementSystem)
            ' For unit id 95 no units are shown at all. Every other unit is shown but cannot be
            ' changed by the user.
            If prop.UnitId = EngineeringUnits.NoUnits Then
                editor.UnitsDisplayMode = UnitsDisplayMode.Hidden
            Else
                editor.UnitsChangeable = False
            End If
            editor.ObjectQuery = prop.BoundProperty
            ' The editor is added to the parent's Controls, so it is disposed along with the
            ' parent.
            parentControl.Controls.Add(editor)
        End Sub

        Private Shared Sub SetEditorRange(editor As Braretix.Network.Win.NumericPropertyEditor, propertyInfo As Braretix.Gpl.Model.Configuration.Common.LightAndSunblindPropertyInfo, measurementSystem As MeasurementSystem)
            ' A bound at Double.MinValue or Double.MaxValue means that side is unbounded. The
            ' whole range is hidden then, even if the other bound is finite.
            If propertyInfo.MinimumValue = Double.MinValue OrElse propertyInfo.MaximumValue = Double.MaxValue Then
                editor.RangeVisible = False
            Else
                Dim minValue As Double = propertyInfo.MinimumValue
                Dim maxValue As Double = propertyInfo.MaximumValue

                ' The stored bounds are taken to be in the measurement system's base unit of the
                ' property's unit group, and are converted into the property's base unit. If
                ' either unit lookup gives Nothing, the raw bounds are used unconverted.
                If propertyInfo.BaseUnitId <> propertyInfo.UnitId Then
                    Dim toUnit As Braretix.Network.Data.Units.Unit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), propertyInfo.BaseUnitId))
                    Dim fromUnit As Braretix.Network.Data.Units.Unit
                    If measurementSystem = measurementSystem.Metric Then
                        fromUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), propertyInfo.UnitId)).Group.BaseSiUnit
                    Else
                        fromUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), propertyInfo.UnitId)).Group.BaseUsUnit
                    End If
                    If toUnit IsNot Nothing AndAlso fromUnit IsNot Nothing Then
                        minValue = UnitsManager.ConvertValue(propertyInfo.MinimumValue, fromUnit, toUnit)
                        maxValue = UnitsManager.ConvertValue(propertyInfo.MaximumValue, fromUnit, toUnit)
                    End If
                End If

                editor.MinimumValue = minValue
                editor.MaximumValue = maxValue
                ' Rechecks the editor's current value against the bounds just set.
                editor.PerformValidation()
            End If
        End Sub

        Public Shared Sub CreateTextPropertyEditor(prop As LightAndSunblindPropertyInfo, parentControl As Control)
            Dim editor As New Braretix.Network.Win.TextPropertyEditor()
            editor.Margin = New Padding(2)
            editor.DisplayMode = DirectCast(prop.DisplayMode, PropertyEditorDisplayMode)
            editor.PropertyName = prop.Name & ":"
            If prop.NameSize > -1 Then
                editor.AutoSizePropertyName = False
                editor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            editor.ObjectQuery = prop.BoundProperty
            parentControl.Controls.Add(editor)
        End Sub

        Public Shared Sub CreateEnumPropertyEditor(prop As LightAndSunblindPropertyInfo, parentControl As Control)
            Dim editor As New Braretix.Network.Win.EnumPropertyEditor()
            editor.Margin = New Padding(2)
            editor.DisplayMode = DirectCast(prop.DisplayMode, PropertyEditorDisplayMode)
            editor.PropertyName = prop.Name & ":"
            If prop.NameSize > -1 Then
                editor.AutoSizePropertyName = False
                editor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            For Each pair As KeyValuePair(Of Double, String) In prop.EnumerationValues
                ' The key is the stored numeric value and the text is shown for it. Items appear
                ' in the order the dictionary enumerates them.
                editor.CustomEnumItems.Add(New CustomEnumItem(pair.Key, pair.Value, pair.Value))
            Next pair
            editor.ObjectQuery = prop.BoundProperty
            parentControl.Controls.Add(editor)
        End Sub

        Public Shared Sub CreateBooleanPropertyEditor(prop As LightAndSunblindPropertyInfo, parentControl As Control)
            Dim editor As New Braretix.Network.Win.BooleanPropertyEditor()
            editor.Margin = New Padding(2)
            editor.EditingStyle = BooleanEditingStyle.CheckBox
            editor.DisplayMode = DirectCast(prop.DisplayMode, PropertyEditorDisplayMode)
            editor.PropertyName = prop.Name & ":"
            If prop.NameSize > -1 Then
                editor.AutoSizePropertyName = False
                editor.DesignEditingControlsLeftOffset = prop.NameSize
            End If
            editor.ObjectQuery = prop.BoundProperty
            parentControl.Controls.Add(editor)
        End Sub

#End Region

    End Class
End Namespace
