' Provides an abstract grid that builds its columns from the reportable properties shared by all
' its supported resource types, plus a wrapper that holds values fetched separately and the
' cancellable arguments used when rows are added. Setting the application builds the grid:
' BuildResourceViewGrid creates one column per common property, ordered by weight, and can add a
' filling column last. Columns for network-access properties bind through a query string to
' DynamicResourceWrapper.GetPropertyValue. Their values come only from the refresh handler, which
' OnBeforeRefresh calls on full refreshes while the device is online. Each wrapper added to the
' view first raises ResourceWrapperAdding, and a handler can cancel the add.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinToolbars

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties

Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers


Namespace UIPlatforms.ResourceViewers

    Public MustInherit Class DynamicResourceViewGrid
        Inherits ResourceViewGrid

#Region "Fields"
        Private m_ViewerName As String = String.Empty
        Private m_DisplayNetworkAccessValues As Boolean = True
        Private m_DisplayFillingColumn As Boolean
        ''' <summary>
        ''' The derived class's factory supplies the handler when the instance is constructed; the
        ''' property can replace it, and setting it to Nothing makes OnBeforeRefresh skip
        ''' refreshing.
        ''' </summary>
        Private m_RefreshHandler As IDynamicResourceViewGridRefreshHandler = CreateDynamicResourceViewRefreshHandler()
        ''' <summary>
        ''' With any other mode, no property columns are created automatically, so callers must add
        ''' them through AddResourceViewGridColumnForProperty or
        ''' AddResourceViewGridColumnForProperties.
        ''' </summary>
        Private m_ColumnsCreationMode As DynamicResourceViewGridColumnsCreationMode = DynamicResourceViewGridColumnsCreationMode.AutoCreateFromReportableProperties
#End Region 'Fields

#Region "Abstract Methods"
        Protected MustOverride Function CreateDynamicResourceViewRefreshHandler()
#End Region 'Abstract Methods

#Region "Properties"
        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return m_ViewerName
            End Get
        End Property
        Public Property DisplayNetworkAccessValues() As Boolean
            Get
                Return m_DisplayNetworkAccessValues
            End Get
            Set(ByVal value As Boolean)
                m_DisplayNetworkAccessValues = value
            End Set
        End Property
        Public Property DisplayFillingColumn() As Boolean
            Get
                Return m_DisplayFillingColumn
            End Get
            Set(ByVal value As Boolean)
                m_DisplayFillingColumn = value
            End Set
        End Property
        Public Property RefreshHandler() As IDynamicResourceViewGridRefreshHandler
            Get
                Return m_RefreshHandler
            End Get
            Set(ByVal value As IDynamicResourceViewGridRefreshHandler)
                m_RefreshHandler = value
            End Set
        End Property
        Public Property ColumnsCreationMode() As DynamicResourceViewGridColumnsCreationMode
            Get
                Return m_ColumnsCreationMode
            End Get
            Set(ByVal value As DynamicResourceViewGridColumnsCreationMode)
                m_ColumnsCreationMode = value
            End Set
        End Property
#End Region 'Properties

#Region "Events"
        Public Event ResourceWrapperAdding(ByVal sender As Object, ByVal e As ResourceWrapperAddingEventArgs)
#End Region 'Events

#Region "Methods"
        Protected Overrides Sub SetApplication(ByVal application As GplApplication)
            MyBase.SetApplication(application, False)
            ' The grid is built only for a non-null application, but resources are reloaded in
            ' either case. DisplayNetworkAccessValues, DisplayFillingColumn and
            ' ColumnsCreationMode must be set before this call, because they are read while
            ' columns are built.
            If application IsNot Nothing Then BuildResourceViewGrid()
            ReloadAllResources()
        End Sub
        Public Sub SetViewerName(ByVal viewerName As String)
            m_ViewerName = viewerName
        End Sub
        Protected Overridable Sub BuildResourceViewGrid()
            ' Besides skipping everything else, this guard is required because
            ' CreateColumnsFromReportableProperties reads SupportedResourceTypes(0).
            If SupportedResourceTypes.Count = 0 Then Return
            AddFavoriteContextMenuItem()
            If ColumnsCreationMode = DynamicResourceViewGridColumnsCreationMode.AutoCreateFromReportableProperties Then
                CreateColumnsFromReportableProperties()
            End If
            If DisplayFillingColumn Then
                ' The filling column has no data member and no header; with Fill sizing it takes
                ' the leftover width, and being added last it sits after all property columns.
                Dim fillingColumn As New TextDataBoundGridColumn("FillingColumn", Me, String.Empty, String.Empty)
                fillingColumn.DataGridColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                fillingColumn.DataGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ResourceGridColumns.Add(fillingColumn)
            End If
        End Sub
        Protected Overridable Sub CreateColumnsFromReportableProperties()
            ' Each pass keeps only the properties whose names, ignoring case, also exist on the
            ' next type. Example: A has Name, Speed, Ip and B has name, Ip, so the result is Name,
            ' Ip in A's order, holding B's ObjectProperty instances.
            Dim properties As List(Of ObjectProperty) = GetReportableResourceProperties(SupportedResourceTypes(0))
            For Each resourceType In SupportedResourceTypes.Skip(1)
                Dim currentProps As List(Of ObjectProperty) = GetReportableResourceProperties(resourceType)
                properties = properties.SelectMany(Function(p1) currentProps.Where(Function(p2) p1.Name.Equals(p2.Name, StringComparison.InvariantCultureIgnoreCase))).ToList
            Next
            ' Higher weight comes first, so weights 5, 10, 1 become 10, 5, 1; OrderByDescending is
            ' stable, so equal weights keep the intersection order.
            properties = properties.OrderByDescending(Function(prop) prop.GetAttribute(Of ReportableAttribute).Weight).ToList
            For Each prop In properties
                AddResourceViewGridColumnForProperty(prop)
            Next
        End Sub
        Private Function GetReportableResourceProperties(ByVal resourceType As Type) As List(Of ObjectProperty)
            ' An empty list here empties the whole intersection, so one abstract or interface type
            ' among the supported types leaves the grid without property columns.
            If resourceType.IsAbstract OrElse resourceType.IsInterface Then Return New List(Of ObjectProperty)
            ' This throwaway instance is used only to read property metadata; the type needs a
            ' public constructor taking one argument that accepts 0, or Activator throws.
            Dim resource As AdvancedConfigurableResource = CType(Activator.CreateInstance(resourceType, New Object() {0}), AdvancedConfigurableResource)
            If DisplayNetworkAccessValues Then
                Return resource.Properties.Where(Function(prop) prop.GetAttribute(Of ReportableAttribute) IsNot Nothing AndAlso prop.GetAttribute(Of ReportableAttribute).Reportable).ToList
            Else
                ' When network values are hidden, properties carrying NetworkAccessAttribute are
                ' dropped, so no columns are created for them.
                Return resource.Properties.Where(Function(prop) prop.GetAttribute(Of ReportableAttribute) IsNot Nothing AndAlso prop.GetAttribute(Of ReportableAttribute).Reportable _
                 AndAlso prop.GetAttribute(Of NetworkAccessAttribute) Is Nothing).ToList
            End If
        End Function
        Public Sub AddResourceViewGridColumnForProperties(ByVal properties As IEnumerable(Of ObjectProperty))
            For Each prop In properties
                AddResourceViewGridColumnForProperty(prop)
            Next
        End Sub
        Public Overridable Sub AddResourceViewGridColumnForProperty(ByVal prop As ObjectProperty)
            Dim headerText As String = String.Empty
            If prop.HasAttribute(Of ReportableAttribute)(True, True) Then
                headerText = prop.GetAttribute(Of ReportableAttribute).CustomName
            End If
            ' The header falls back to DisplayName when the attribute is absent or its CustomName
            ' is empty.
            If String.IsNullOrEmpty(headerText) Then headerText = prop.DisplayName

            Dim column As ResourceGridColumn = Nothing
            If GetType(Image).IsAssignableFrom(prop.ValueType) Then
                ' Image properties get an image column with no header; its cell value is read from
                ' the live resource by GetResourceImageForProperty, using the column name, which
                ' is the property name.
                column = New ImageGridColumn(prop.Name, Me, String.Empty, AddressOf GetResourceImageForProperty)
            Else
                column = New TextDataBoundGridColumn(prop.Name, Me, prop.Name, headerText)
                ' Network-access columns stay hidden when added and ignore property-change
                ' refreshes. Their cells query the wrapper, so a property named Temperature
                ' becomes "GetPropertyValue(Temperature, True)". They show values only after
                ' AddPropertyValue has stored one.
                If prop.HasAttribute(Of NetworkAccessAttribute)() Then
                    column.AutoDisplayWhenAdded = False
                    column.RefreshOnPropertyChange = False
                    CType(column, TextDataBoundGridColumn).DataBoundType = DataBoundQueryType.UseResourceWrapper
                    CType(column, TextDataBoundGridColumn).ObjectQuery = String.Format("GetPropertyValue({0}, True)", prop.Name)
                End If
            End If
            If column IsNot Nothing Then ResourceGridColumns.Add(column)
        End Sub
        Public Sub AddNetworkAccessColumn(ByVal name As String, ByVal headerText As String)
            ' This sets up the same kind of column as a network-access property column, without
            ' needing an ObjectProperty. The query string goes in the argument position where
            ' property columns pass the property name.
            Dim ipColumn As TextDataBoundGridColumn = New TextDataBoundGridColumn(name, Me, String.Format("GetPropertyValue({0}, True)", name), headerText)
            ipColumn.DataBoundType = DataBoundQueryType.UseResourceWrapper
            ipColumn.AutoDisplayWhenAdded = False
            ipColumn.RefreshOnPropertyChange = False
            ResourceGridColumns.Add(ipColumn)
        End Sub
        Private Function GetResourceImageForProperty(ByVal column As ImageGridColumn, ByVal wrapper As ResourceWrapper) As Image
            ' CType throws if the wrapped resource is not an AdvancedConfigurableResource.
            Return CType(CType(wrapper.Resource, AdvancedConfigurableResource).Properties(column.Name).Value, Image)
        End Function
        Protected Overrides ReadOnly Property MenuItems() As List(Of Infragistics.Win.UltraWinToolbars.ToolBase)
            Get
                Dim items As List(Of ToolBase) = MyBase.MenuItems
                ' Base menu items are reordered so that higher Priority values come first.
                Return items.OrderByDescending(Function(item) item.SharedProps.Priority).ToList
            End Get
        End Property
        Protected Overrides Function CreateResourceWrapper(ByVal resource As Braretix.Gpl.Model.Configuration.ResourceUsageInfo) As ResourceWrapper
            ' Each wrapper must be a DynamicResourceWrapper, because the network-access column
            ' queries call its GetPropertyValue.
            Return New DynamicResourceWrapper(resource)
        End Function
        Protected Overrides Sub AddResourceWrapperInView(ByVal wrapper As ResourceWrapper)
            Dim args As New ResourceWrapperAddingEventArgs(wrapper)
            OnAddResourceWrapperInView(args)
            ' Cancel starts as False, so the wrapper is added unless a ResourceWrapperAdding
            ' subscriber sets it.
            If Not args.Cancel Then MyBase.AddResourceWrapperInView(wrapper)
        End Sub
        ''' <summary>
        ''' An override that does not call the base method suppresses the ResourceWrapperAdding
        ''' event.
        ''' </summary>
        Protected Overridable Sub OnAddResourceWrapperInView(ByVal e As ResourceWrapperAddingEventArgs)
            RaiseEvent ResourceWrapperAdding(Me, e)
        End Sub
        Protected Overrides Sub OnBeforeRefresh(ByVal resourceWrappers As System.Collections.Generic.List(Of ResourceWrapper), ByVal refreshAll As Boolean)
            'refresh process needs a lot of network access => not done if device is offline
            If refreshAll AndAlso Application.DevicePlatform.DeviceIsOnline AndAlso RefreshHandler IsNot Nothing Then
                ' Partial refreshes never reach the handler, so network-access values change only
                ' on full refreshes.
                RefreshHandler.HandleRefresh(Me, resourceWrappers)
            End If
        End Sub
#End Region 'Methods

    End Class
    Public Class DynamicResourceWrapper
        Inherits ResourceWrapper

#Region "Fields"
        ''' <summary>
        ''' Keys ignore case, so "IP" and "ip" share one entry.
        ''' </summary>
        Private m_DynamicProperties As New Dictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)
#End Region 'Fields

#Region "Properties"
        Protected ReadOnly Property DynamicProperties() As Dictionary(Of String, Object)
            Get
                Return m_DynamicProperties
            End Get
        End Property
#End Region 'Properties

#Region "Methods"
        Public Sub New(ByVal resource As ResourceUsageInfo)
            MyBase.New(resource)
        End Sub
        Public Sub AddPropertyValue(ByVal propertyName As String, ByVal propertyValue As Object)
            ' The value is inserted if the name is new and overwritten otherwise; both paths leave
            ' one entry per name.
            If Not m_DynamicProperties.ContainsKey(propertyName) Then
                m_DynamicProperties.Add(propertyName, propertyValue)
            Else
                m_DynamicProperties(propertyName) = propertyValue
            End If
        End Sub
        Public Overridable Function GetPropertyValue(ByVal propertyName As String, ByVal applyResourceFormat As Boolean) As Object
            If m_DynamicProperties.ContainsKey(propertyName) Then
                Dim value As Object = m_DynamicProperties(propertyName)
                Dim floatValue As Single
                ' Formatting applies only when the value's string form parses as a Single and the
                ' resource has both a format and a project. A stored "12.5" returns formatted
                ' text, while "offline", or Nothing (which CStr turns into an empty string), is
                ' returned unchanged.
                If applyResourceFormat AndAlso Single.TryParse(CStr(value), floatValue) AndAlso Me.Resource.ResourceFormat IsNot Nothing AndAlso Me.Resource.Project IsNot Nothing Then
                    Return Me.Resource.ResourceFormat.GetFormattedText(CSng(value), Me.Resource.Project)
                Else
                    Return value
                End If
            Else
                ' An unknown name yields Nothing rather than throwing, so columns show empty cells
                ' until the refresh handler supplies a value.
                Return Nothing
            End If
        End Function
#End Region 'Methods

    End Class

    ''' <summary>
    ''' Carries the wrapper being added; the Cancel flag inherited from CancelEventArgs lets
    ''' subscribers keep it out of the view.
    ''' </summary>
    Public Class ResourceWrapperAddingEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_ResourceWrapper As ResourceWrapper
        Public ReadOnly Property ResourceWrapper() As ResourceWrapper
            Get
                Return m_ResourceWrapper
            End Get
        End Property

        Public Sub New(ByVal resourceWrapper As ResourceWrapper)
            m_ResourceWrapper = resourceWrapper
        End Sub

    End Class
End Namespace
