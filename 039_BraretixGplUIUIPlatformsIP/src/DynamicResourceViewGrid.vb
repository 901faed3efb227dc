' Builds a resource grid whose columns are created from the reportable properties shared by every
' supported resource type, adds caller-registered context-menu actions, and fills in live values
' before a full refresh. Setting a non-null application runs BuildResourceViewGrid, which creates
' the property columns through GetReportableResourceProperties and
' AddResourceViewGridColumnForProperty. AddContextMenuItem records each tool with its callbacks in
' m_ContextMenuActions. Those records then drive tool visibility and click handling. On a full
' refresh with the device online, OnBeforeRefresh hands the wrappers to RefreshHandler. By default
' that handler reads each BACnet object's PresentValue in one batch and stores the result on its
' DynamicResourceWrapper.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet

Public Class DynamicResourceViewer
    Inherits DynamicResourceViewGrid

    ''' <summary>
    ''' The three fixed columns are added to ResourceGridColumns before the base initialization
    ''' runs, so they already exist when it does.
    ''' </summary>
    Protected Overrides Sub Initialize()
        ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
        ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
        ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))

        MyBase.Initialize()
    End Sub
End Class

Public Class DynamicResourceViewGrid
    Inherits ResourceViewGrid

    ''' <summary>
    ''' Stays empty until SetViewerName is called, and is returned unchanged by the overridden
    ''' ViewerName.
    ''' </summary>
    Private m_ViewerName As String = System.String.Empty
    Public Overrides ReadOnly Property ViewerName As String
        Get
            Return m_ViewerName
        End Get
    End Property
    Public Sub SetViewerName(ByVal viewerName As String)
        m_ViewerName = viewerName
    End Sub

    ''' <summary>
    ''' When True, auto-created columns include properties that carry a NetworkAccessAttribute. When
    ''' False, GetReportableResourceProperties filters those properties out.
    ''' </summary>
    Private m_DisplayNetworkAccessValues As Boolean = True
    Public Property DisplayNetworkAccessValues As Boolean
        Get
            Return m_DisplayNetworkAccessValues
        End Get
        Set(value As Boolean)
            m_DisplayNetworkAccessValues = value
        End Set
    End Property

    ''' <summary>
    ''' When True, BuildResourceViewGrid appends an unsortable Fill-mode column after the property
    ''' columns, and it absorbs the remaining width.
    ''' </summary>
    Private m_DisplayFillingColumn As Boolean
    Public Property DisplayFillingColumn As Boolean
        Get
            Return m_DisplayFillingColumn
        End Get
        Set(value As Boolean)
            m_DisplayFillingColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Links a context-menu tool to the callback run on click, an optional query that decides
    ''' visibility, and whether the selection is refreshed afterwards.
    ''' </summary>
    Private Class ContextMenuToolActionInfo

        Public Property Tool As ToolBase

        Public Property Callback As DynamicResourceViewGridActionCallBack

        Public Property QueryCallback As DynamicResourceViewGridActionQueryCallBack

        Public Property AutoRefresh As Boolean

        Public Sub New()

        End Sub

        Public Sub New(tool As ToolBase, callback As DynamicResourceViewGridActionCallBack, queryCallback As DynamicResourceViewGridActionQueryCallBack)
            Me.New(tool, callback, queryCallback, False)
        End Sub

        Public Sub New(tool As ToolBase, callback As DynamicResourceViewGridActionCallBack, queryCallback As DynamicResourceViewGridActionQueryCallBack, autoRefresh As Boolean)
            Me.Tool = tool
            Me.Callback = callback
            Me.QueryCallback = queryCallback
            Me.AutoRefresh = autoRefresh
        End Sub

    End Class

    ''' <summary>
    ''' Entries are found again by tool key, compared case-insensitively in
    ''' OnContextMenuToolClicked.
    ''' </summary>
    Private m_ContextMenuActions As New List(Of ContextMenuToolActionInfo)

    ''' <summary>
    ''' The default handler reads BACnet PresentValue. Setting this to Nothing makes OnBeforeRefresh
    ''' skip the pre-refresh read.
    ''' </summary>
    Private m_RefreshHandler As IDynamicResourceViewGridRefreshHandler = New DynamicResourceViewGridBacnetRefreshHandler
    Public Property RefreshHandler As IDynamicResourceViewGridRefreshHandler
        Get
            Return m_RefreshHandler
        End Get
        Set(value As IDynamicResourceViewGridRefreshHandler)
            m_RefreshHandler = value
        End Set
    End Property

    ''' <summary>
    ''' Only AutoCreateFromReportableProperties creates property columns in BuildResourceViewGrid.
    ''' In any other mode, columns come from AddResourceViewGridColumnForProperties or
    ''' AddNetworkAccessColumn.
    ''' </summary>
    Private m_ColumnsCreationMode As DynamicResourceViewGridColumnsCreationMode = DynamicResourceViewGridColumnsCreationMode.AutoCreateFromReportableProperties
    Public Property ColumnsCreationMode As DynamicResourceViewGridColumnsCreationMode
        Get
            Return m_ColumnsCreationMode
        End Get
        Set(value As DynamicResourceViewGridColumnsCreationMode)
            m_ColumnsCreationMode = value
        End Set
    End Property

    ''' <summary>
    ''' The grid is built before the base class receives the application, and only for a non-null
    ''' application.
    ''' </summary>
    Protected Overrides Sub SetApplication(application As GplApplication)
        If Not application Is Nothing Then
            BuildResourceViewGrid()
        End If

        MyBase.SetApplication(application)
    End Sub

    Public Sub AddContextMenuItem(toolKey As String, caption As String, callback As DynamicResourceViewGridActionCallBack, queryCallback As DynamicResourceViewGridActionQueryCallBack)
        ' Defaults the priority to 0. Through the next overload, autoRefresh also defaults to
        ' False.
        AddContextMenuItem(toolKey, caption, 0, callback, queryCallback)
    End Sub

    Public Sub AddContextMenuItem(toolKey As String, caption As String, priority As Integer, callback As DynamicResourceViewGridActionCallBack, queryCallback As DynamicResourceViewGridActionQueryCallBack)
        AddContextMenuItem(toolKey, caption, priority, False, callback, queryCallback)
    End Sub

    Public Sub AddContextMenuItem(toolKey As String, caption As String, priority As Integer, autoRefresh As Boolean, callback As DynamicResourceViewGridActionCallBack, queryCallback As DynamicResourceViewGridActionQueryCallBack)
        ' The tool key is the only link back to the callbacks when the tool is clicked, so each
        ' registered key should be distinct.
        Dim tool As New ButtonTool(toolKey)
        tool.SharedProps.Caption = caption
        tool.SharedProps.Priority = priority
        MyBase.AddContextMenuItem(tool)

        m_ContextMenuActions.Add(New ContextMenuToolActionInfo(tool, callback, queryCallback, autoRefresh))
    End Sub

    Protected Overridable Sub BuildResourceViewGrid()
        ' With no supported types, nothing is added: no favorites tool, no columns and no filling
        ' column. This also guards the SupportedResourceTypes(0) access below.
        If Me.SupportedResourceTypes.Count = 0 Then
            Return
        End If

        'Add favorites context-menu tool.
        AddFavoriteContextMenuItem()


        If ColumnsCreationMode = DynamicResourceViewGridColumnsCreationMode.AutoCreateFromReportableProperties Then
            'Create columns based upon the resource types to display.
            CreateColumnsFromReportableProperties()
        End If

        If DisplayFillingColumn Then
            Dim c As New TextDataBoundGridColumn("FillingColumn", Me, String.Empty, String.Empty)
            c.DataGridColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            c.DataGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            ResourceGridColumns.Add(c)
        End If
    End Sub

    Private Sub CreateColumnsFromReportableProperties()
        ' Starts from the first type's properties and narrows the list with each further type.
        Dim reportableProperties As List(Of ObjectProperty) = Me.GetReportableResourceProperties(SupportedResourceTypes(0))

        'Find common properties
        For Each type In SupportedResourceTypes.Skip(1)
            Dim resourcePros As List(Of ObjectProperty) = Me.GetReportableResourceProperties(type)
            ' Keeps only properties whose names match case-insensitively, and keeps the later
            ' type's property objects, so their attributes win. For example, A {Name, Unit, Value}
            ' against B {value, Status} leaves only B's "value".
            reportableProperties = reportableProperties.SelectMany(Function(p1) resourcePros.Where(Function(p2) p1.Name.Equals(p2.Name, StringComparison.InvariantCultureIgnoreCase))).ToList()
        Next

        'Sort the properties by their descending weight
        reportableProperties = reportableProperties.OrderByDescending(Function(prop) prop.GetAttribute(Of ReportableAttribute).Weight).ToList()

        'Add a column for each property.
        For Each p In reportableProperties
            ' Properties are added in descending ReportableAttribute.Weight order, so weights 10,
            ' 5, 1 produce columns in that order. OrderByDescending is stable, so equal weights
            ' keep their order from the intersection.
            AddResourceViewGridColumnForProperty(p)
        Next
    End Sub

    Private Function GetReportableResourceProperties(resourceType As Type) As List(Of ObjectProperty)
        ' A throwaway instance is built only to read its Properties. The type must accept a
        ' constructor argument of 0, or Activator.CreateInstance throws.
        Dim tmpResource As AdvancedConfigurableResource = Activator.CreateInstance(resourceType, 0)

        If DisplayNetworkAccessValues Then
            ' A property qualifies only if it has a ReportableAttribute whose Reportable flag is
            ' True.
            Return tmpResource.Properties.Where(Function(prop) prop.GetAttribute(Of ReportableAttribute) IsNot Nothing AndAlso prop.GetAttribute(Of ReportableAttribute).Reportable).ToList()
        Else
            ' Same filter, but properties marked with NetworkAccessAttribute are also excluded.
            Return tmpResource.Properties.Where(Function(prop) prop.GetAttribute(Of ReportableAttribute) IsNot Nothing AndAlso prop.GetAttribute(Of ReportableAttribute).Reportable AndAlso prop.GetAttribute(Of NetworkAccessAttribute) Is Nothing).ToList()
        End If
    End Function

    Public Sub AddResourceViewGridColumnForProperties(properties As IEnumerable(Of ObjectProperty))
        'Add a column for each property.
        For Each p In properties
            AddResourceViewGridColumnForProperty(p)
        Next
    End Sub

    Public Overridable Sub AddResourceViewGridColumnForProperty(prop As ObjectProperty)
        'Get the header text.
        Dim headerText As String = System.String.Empty
        ' The header falls back to DisplayName when there is no ReportableAttribute or its
        ' CustomName is empty.
        If prop.HasAttribute(Of ReportableAttribute)(True, True) Then
            headerText = prop.GetAttribute(Of ReportableAttribute).CustomName
        End If
        If System.String.IsNullOrEmpty(headerText) Then
            headerText = prop.DisplayName
        End If

        Dim c As ResourceGridColumn = Nothing
        ' Image-valued properties get an ImageGridColumn keyed by the property name, and each
        ' cell's image is fetched on demand through GetResourceImageForProperty.
        If GetType(Image).IsAssignableFrom(prop.ValueType) Then
            c = New ImageGridColumn(prop.Name, Me, String.Empty, AddressOf GetResourceImageForProperty)
        Else
            c = New TextDataBoundGridColumn(prop.Name, Me, prop.Name, headerText)

            ' Network-access columns start hidden and ignore property-change refreshes. They are
            ' bound through a query on the wrapper; a property named Temperature gives
            ' "GetPropertyValue(Temperature, True)".
            If prop.HasAttribute(Of NetworkAccessAttribute) Then
                'Set a few properties for network access value columns.
                c.AutoDisplayWhenAdded = False
                c.RefreshOnPropertyChange = False

                CType(c, TextDataBoundGridColumn).DataBoundType = DataBoundQueryType.UseResourceWrapper
                CType(c, TextDataBoundGridColumn).ObjectQuery = String.Format("GetPropertyValue({0}, True)", prop.Name)
            End If
        End If

        If c IsNot Nothing Then
            Me.ResourceGridColumns.Add(c)
        End If
    End Sub

    Public Sub AddNetworkAccessColumn(name As String, headerText As String)
        ' Configured the same way as the network-access branch above. The given name becomes both
        ' the column key and the property named in the query.
        Dim c As New TextDataBoundGridColumn(name, Me, String.Format("GetPropertyValue({0}, True)", name), headerText)
        c.DataBoundType = DataBoundQueryType.UseResourceWrapper
        c.AutoDisplayWhenAdded = False
        c.RefreshOnPropertyChange = False
        Me.ResourceGridColumns.Add(c)
    End Sub

    Private Function GetResourceImageForProperty(column As ImageGridColumn, wrapper As ResourceWrapper) As Image
        ' Relies on the column name equalling a property name of the resource, and on that
        ' property's value being an Image.
        Return CType(CType(wrapper.Resource, AdvancedConfigurableResource).Properties(column.Name).Value, Image)
    End Function

    Protected Overrides ReadOnly Property MenuItems As System.Collections.Generic.List(Of Infragistics.Win.UltraWinToolbars.ToolBase)
        Get
            Dim items = MyBase.MenuItems
            ' Higher Priority tools come first. Equal priorities keep the base order because the
            ' sort is stable.
            Return items.OrderByDescending(Function(item) item.SharedProps.Priority).ToList()
        End Get
    End Property

    Protected Overrides Sub UpdateContextMenuToolsVisibility()
        MyBase.UpdateContextMenuToolsVisibility()

        'Update Context-menu Action tools visibility.
        For Each action In Me.m_ContextMenuActions
            Dim tool As ToolBase = GetContextMenuItem(action.Tool.Key)
            If tool Is Nothing Then
                Continue For
            End If

            ' An action tool shows only when exactly one row is selected and the query is absent
            ' or returns True for that row. The 1/0 result converts to Boolean, and selecting
            ' several rows hides every action tool.
            Dim visible = Me.SelectedRows.Count = 1 AndAlso If(action.QueryCallback Is Nothing OrElse action.QueryCallback(Me.SelectedResourceWrappers(0)), 1, 0)

            tool.SharedProps.Visible = visible
        Next
    End Sub

    Protected Overrides Sub OnContextMenuToolClicked(tool As Infragistics.Win.UltraWinToolbars.ToolBase)
        MyBase.OnContextMenuToolClicked(tool)

        ' Without a selection there is no wrapper to pass to the callback. With several rows
        ' selected, only the first is used.
        If Me.SelectedRows.Count = 0 Then
            Return
        End If

        ' SingleOrDefault throws if two registered actions share a key under case-insensitive
        ' comparison.
        Dim actionInfo = (From action In Me.m_ContextMenuActions Where action.Tool.Key.Equals(tool.Key, StringComparison.InvariantCultureIgnoreCase)).SingleOrDefault()
        If Not actionInfo Is Nothing Then
            ' The cast holds because CreateResourceWrapper always produces a
            ' DynamicResourceWrapper for this grid.
            actionInfo.Callback.Invoke(CType(Me.SelectedResourceWrappers(0), DynamicResourceWrapper))

            If actionInfo.AutoRefresh Then
                ' Only actions registered with autoRefresh re-read the selected resources after
                ' the callback.
                RefreshSelectedResources()
            End If
        End If
    End Sub

    Protected Overrides Function CreateResourceWrapper(resource As ResourceUsageInfo) As ResourceWrapper
        ' Every wrapper here is a DynamicResourceWrapper, which the click handler and the refresh
        ' handler both cast to.
        Return New DynamicResourceWrapper(resource)
    End Function

    Public Event ResourceWrapperAdding(sender As Object, e As ResourceWrapperAddingEventArgs)

    Protected Overrides Sub AddResourceWrapperInView(wrapper As ResourceWrapper)
        Dim args As New ResourceWrapperAddingEventArgs(wrapper)
        ' Subscribers to ResourceWrapperAdding can set Cancel to keep a wrapper out of the view.
        OnAddResourceWrapperInView(args)

        If Not args.Cancel Then
            MyBase.AddResourceWrapperInView(wrapper)
        End If
    End Sub

    Protected Overridable Sub OnAddResourceWrapperInView(e As ResourceWrapperAddingEventArgs)
        RaiseEvent ResourceWrapperAdding(Me, e)
    End Sub


    Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
        ' Partial refreshes never call the handler. A full refresh calls it only while the device
        ' reports being online.
        If refreshAll Then
            ' verify that device is connected
            If Not Application.DevicePlatform.DeviceIsOnline Then
                Return
            End If

            If RefreshHandler IsNot Nothing Then
                RefreshHandler.HandleRefresh(Me, resourceWrappers)
            End If
        End If
    End Sub
End Class

Public Class DynamicResourceViewGridBacnetRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    ''' <summary>
    ''' Collects one PresentValue reference per BACnet IP object and reads them all in a single
    ''' batch. Results are stored under the "PresentValue" key on each wrapper.
    ''' </summary>
    Public Sub HandleRefresh(grid As DynamicResourceViewGrid, resourceWrappers As System.Collections.Generic.IEnumerable(Of Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
        ' get the bacnet service
        Dim bacnetService = grid.Application.DevicePlatform.Device.GetService(Of IBacnetService)()
        ' Devices that expose no BACnet service get no live values.
        If bacnetService Is Nothing Then
            Return
        End If

        Dim readPropertyHelper = bacnetService.CreateReadPropertyHelper()

        ' regroup the objectPropertyReferences
        Dim wrapperDict As New Dictionary(Of ObjectPropertyReference, DynamicResourceWrapper)()
        ' Each wrapper is cast to DynamicResourceWrapper by the loop. Wrappers whose resource is
        ' not a BacnetIPObjectResource are skipped.
        For Each wrapper As DynamicResourceWrapper In resourceWrappers
            If TypeOf wrapper.Resource Is Braretix.Gpl.Model.Configuration.IP.BacnetIPObjectResource Then
                Dim r As BacnetIPObjectResource = CType(wrapper.Resource, BacnetIPObjectResource)
                Dim objPropRef As New ObjectPropertyReference(r.GetObjectIdentifier(), PropertyIdentifier.PresentValue)
                wrapperDict.Add(objPropRef, wrapper)
            End If
        Next

        If wrapperDict.Count = 0 Then
            Return
        End If

        ' read properties
        Dim propDict = readPropertyHelper.ReadObjectProperties(wrapperDict.Keys)
        For Each objPropVal In propDict
            ' Finds the matching wrapper by comparing the identifier fields. When nothing matches,
            ' the default KeyValuePair yields a Nothing value, and the row is skipped.
            Dim wrapper = (From item In wrapperDict Where item.Key.ObjectIdentifier = objPropVal.Key.ObjectIdentifier AndAlso item.Key.PropertyIdentifier = objPropVal.Key.PropertyIdentifier).SingleOrDefault().Value
            If wrapper Is Nothing Then
                Continue For
            End If

            ' A BACnet Error result is shown as the text "Read Error" instead of a value.
            If TypeOf objPropVal.Value Is Braretix.Network.Data.Bacnet.Error Then
                wrapper.AddPropertyValue("PresentValue", "Read Error")
            ElseIf Not wrapper.Resource.ResourceFormat Is Nothing Then
                ' With a ResourceFormat, the value is cast to Single and formatted against the
                ' current project. Otherwise the raw read value is stored.
                wrapper.AddPropertyValue("PresentValue", wrapper.Resource.ResourceFormat.GetFormattedText(CType(objPropVal.Value, Single), grid.Application.ProjectManager.Project))
            Else
                wrapper.AddPropertyValue("PresentValue", objPropVal.Value)
            End If
        Next
    End Sub
End Class
