' Fills dynamic resource-view grid rows with live device values through three refresh handlers.
' The first one uses BACnet: columns are registered per resource type and property ahead of time,
' all object/property pairs are read in one batch through the device's BACnet service, and each
' result is turned into column text. The other two ask the device's Gfx service for
' internal-variable or network-value memory elements in one call. They match each result back to
' its row by resource index. Every handler writes its results through
' DynamicResourceWrapper.AddPropertyValue.
Imports System.Globalization
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Tools

#Region "Refresh handlers"

Public Class BacnetIPDynamicResourceViewGridRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    ''' <summary>
    ''' Maps a resource type to the BACnet properties read for it, and each property to the grid
    ''' column names that display it. Lookups also match subclasses of a registered type.
    ''' </summary>
    ReadOnly m_ResourceViewerColumnRefreshInfo As New Dictionary(Of Type, Dictionary(Of PropertyIdentifier, List(Of String)))

    ''' <summary>
    ''' Calls merge without duplicates, so one property can feed several columns and repeated
    ''' registration is harmless. Columns must be registered before HandleRefresh runs, otherwise
    ''' that handler reads nothing.
    ''' </summary>
    Public Sub RegisterResourceViewerColumnRefreshInfo(ByVal resourceType As Type, ByVal bacnetObjectId As PropertyIdentifier, ByVal associetedColumnNames As String())
        If Not m_ResourceViewerColumnRefreshInfo.ContainsKey(resourceType) Then
            m_ResourceViewerColumnRefreshInfo(resourceType) = New Dictionary(Of PropertyIdentifier, List(Of String))
        End If

        If Not m_ResourceViewerColumnRefreshInfo(resourceType).ContainsKey(bacnetObjectId) Then
            m_ResourceViewerColumnRefreshInfo(resourceType)(bacnetObjectId) = New List(Of String)
        End If

        For Each associetedColumnName As String In associetedColumnNames
            If Not m_ResourceViewerColumnRefreshInfo(resourceType)(bacnetObjectId).Contains(associetedColumnName) Then
                m_ResourceViewerColumnRefreshInfo(resourceType)(bacnetObjectId).Add(associetedColumnName)
            End If
        Next
    End Sub

    Public Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
        ' Without a BACnet service on the device the rows are left as they are.
        Dim bacnetService = grid.Application.DevicePlatform.Device.GetService(Of IBacnetService)()
        If bacnetService Is Nothing Then
            Return
        End If

        ' Create dictionancy of object/resourceWrappers having m_ResourceViewerColumnRefreshInfo
        Dim refreshedResources = New Dictionary(Of ObjectPropertyReference, DynamicResourceWrapper)
        ' Each item is cast to DynamicResourceWrapper, so a wrapper of another type throws
        ' InvalidCastException here.
        For Each resourceWrapper As DynamicResourceWrapper In resourceWrappers
            If (TypeOf resourceWrapper.Resource Is BacnetIPObjectResource) Then
                Dim bacnetIPObjectResource As BacnetIPObjectResource = CType(resourceWrapper.Resource, BacnetIPObjectResource)
                ' Return bacnet object property from m_ResourceViewerColumnRefreshInfo registered value matching resourceWrapper.Resource type keys.
                For Each propertyId As PropertyIdentifier In If(GetResourceViewerColumnRefreshInfo(resourceWrapper.Resource.GetType())?.Keys, Enumerable.Empty(Of PropertyIdentifier)())
                    ' Rows whose type has no registration contribute nothing through the empty
                    ' fallback. Dictionary.Add throws if the same object/property pair is produced
                    ' twice, for example by two rows for the same BACnet object.
                    refreshedResources.Add(New ObjectPropertyReference(bacnetIPObjectResource.GetObjectIdentifier(), propertyId), resourceWrapper)
                Next
            End If
        Next

        ' No registered rows means no read request is sent.
        If refreshedResources.Count = 0 Then
            Return
        End If

        ' Read all objects bacnet properties
        Dim readPropertyHelper = bacnetService.CreateReadPropertyHelper()
        ' A single batched read covers every object/property pair collected above.
        Dim values = readPropertyHelper.ReadObjectProperties(refreshedResources.Keys)

        For Each resourceValue In values
            ' Find potential corresponding resource.
            Dim resourceWrapper = refreshedResources.SingleOrDefault(Function(p) p.Key.ObjectIdentifier = resourceValue.Key.ObjectIdentifier AndAlso p.Key.PropertyIdentifier = resourceValue.Key.PropertyIdentifier).Value
            If resourceWrapper Is Nothing Then
                Continue For
            End If
            ' Return property column name list from m_ResourceViewerColumnRefreshInfo registered value matching resourceWrapper.Resource type keys.
            Dim resourceViewerColumnRefreshInfo = GetResourceViewerColumnRefreshInfo(resourceWrapper.Resource.GetType())

            Dim columnValues = New Dictionary(Of String, Object)
            If TypeOf resourceValue.Value Is Braretix.Network.Data.Bacnet.Error Then
                ' An error result shows "Read Error" in every column registered for that property.
                For Each columnName In resourceViewerColumnRefreshInfo(resourceValue.Key.PropertyIdentifier)
                    columnValues(columnName) = "Read Error"
                Next
            ElseIf resourceValue.Value Is Nothing Then
                For Each columnName In resourceViewerColumnRefreshInfo(resourceValue.Key.PropertyIdentifier)
                    columnValues(columnName) = "null"
                Next
            Else
                For Each columnName In resourceViewerColumnRefreshInfo(resourceValue.Key.PropertyIdentifier)
                    Select Case resourceValue.Key.PropertyIdentifier
                        Case PropertyIdentifier.PresentValue ' Property is dynamic
                            ' The value is converted to Single for the resource's format. Without
                            ' a format, the raw value is shown unchanged.
                            columnValues(columnName) = If(resourceWrapper.Resource.ResourceFormat IsNot Nothing, resourceWrapper.Resource.ResourceFormat.
                                GetFormattedText(CSng(resourceValue.Value), grid.Application.ProjectManager.Project), resourceValue.Value)
                        Case PropertyIdentifier.PriorityArray
                            ' Shows the priority array's effective priority, converted to
                            ' CommandPriority and rendered by GetPriorityDisplayText.
                            columnValues(columnName) = GetPriorityDisplayText(CType(DirectCast(resourceValue.Value, PriorityArray).GetEffectivePriority(), CommandPriority))
                        Case PropertyIdentifier.Reliability
                            columnValues(columnName) = GetReliabilityDisplayText(resourceValue.Value, grid.Application.ProjectManager.Project)
                        Case PropertyIdentifier.StatusFlags
                            ' Every column registered for StatusFlags starts as "False". The loop
                            ' below then sets the columns named after each set flag to "True". For
                            ' example, with columns "InAlarm" and "Fault" and only Fault set, the
                            ' result is InAlarm "False" and Fault "True".
                            columnValues(columnName) = "False"
                        Case Else
                            columnValues(columnName) = resourceValue.Value
                    End Select
                Next
                If resourceValue.Key.PropertyIdentifier = PropertyIdentifier.StatusFlags Then
                    ' A set flag without a registered column still adds an entry keyed by its
                    ' name.
                    For Each flag As StatusFlags In DirectCast(resourceValue.Value, BitString(Of StatusFlags))
                        columnValues(flag.ToString()) = "True"
                    Next
                End If
            End If

            ' Values are pushed only after all columns for this property are built.
            For Each pair In columnValues
                resourceWrapper.AddPropertyValue(pair.Key, pair.Value)
            Next
        Next
    End Sub

    Private Function GetReliabilityDisplayText(ByVal value As Object, ByVal project As Project) As String
        ' Reliability is rendered through the enumeration format registered under this name, which
        ' is cast to PortFormat. The raw value goes through CSng first.
        Dim format As PortFormat = CType(GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability"), PortFormat)
        Return format.GetFormattedText(CSng(value), project)
    End Function

    Private Function GetPriorityDisplayText(ByVal value As CommandPriority) As String
        ' Any priority at or below Invalid is shown as the default entry.
        If value <= CommandPriority.Invalid Then
            Return "0 - Default"
        Else
            ' Uses the enum member's Description attribute when present. A value with no named
            ' member has no field, so its numeric text is shown instead.
            Dim fieldInfo = value.GetType().GetField(value.ToString)
            If fieldInfo Is Nothing Then
                Return value.ToString
            Else
                Dim descriptionAttribute = TryCast(Attribute.GetCustomAttribute(fieldInfo, GetType(System.ComponentModel.DescriptionAttribute)), System.ComponentModel.DescriptionAttribute)
                Return If(descriptionAttribute IsNot Nothing, descriptionAttribute.Description, value.ToString)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the entry of the first registered type that equals typeKey or is assignable from it.
    ''' When several registered types match, the dictionary's enumeration order decides. The
    ''' function returns Nothing when no type matches.
    ''' </summary>
    Private Function GetResourceViewerColumnRefreshInfo(ByVal typeKey As Type) As Dictionary(Of PropertyIdentifier, List(Of String))
        For Each key In m_ResourceViewerColumnRefreshInfo.Keys
            If typeKey Is key OrElse key.IsAssignableFrom(typeKey) Then
                Return m_ResourceViewerColumnRefreshInfo(key)
            End If
        Next
        Return Nothing
    End Function
End Class

' Handle UI refresh of bacnet object internal variable
Public Class BacnetIPDynamicResourceViewGridInternalVariableRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    ''' <summary>
    ''' Adds one internal-variable request per matching row, keyed by the row index, and sends them
    ''' to the Gfx service in one call.
    ''' </summary>
    Public Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
        Dim gfxService = grid.Application.DevicePlatform.Device.GetService(Of IGfxService)
        Dim resourceValueSpecifications As New List(Of ResourceValueSpecification)
        For Each resourceWrapper In resourceWrappers
            If TypeOf resourceWrapper.Resource Is InternalVariableResource Then
                resourceValueSpecifications.Add(New ResourceValueSpecification(resourceWrapper.Index, IPMemoryElement.InternalVariable))
            End If
        Next
        Dim resourceValues = gfxService.ReadMultipleResourceValues(resourceValueSpecifications)
        For Each resourceValue In resourceValues
            ' Results go back to rows by index. Results whose value type is not InternalVariable
            ' are ignored.
            Dim resourceWrapper = DirectCast(resourceWrappers.FirstOrDefault(Function(item) item.Index = resourceValue.Specification.ResourceIndex), DynamicResourceWrapper)
            If resourceWrapper Is Nothing OrElse Not resourceValue.Specification.ValueType = IPMemoryElement.InternalVariable Then
                Continue For
            End If

            ' The value is formatted with the resource's own format in the context of the current
            ' project.
            resourceWrapper.AddPropertyValue("Value", resourceValue.GetFormattedValue(resourceWrapper.Resource.ResourceFormat, grid.Application.ProjectManager.Project))
        Next
    End Sub
End Class

' Handle UI refresh of bacnet network value
Public Class BacnetIPDynamicResourceViewGridNetworkValueRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    Public Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
        Dim gfxService = grid.Application.DevicePlatform.Device.GetService(Of IGfxService)
        Dim resourceValueSpecifications As New List(Of ResourceValueSpecification)
        For Each resourceWrapper In resourceWrappers
            If TypeOf resourceWrapper.Resource Is BacnetIPNetworkValueResource Then
                ' Each network-value row asks for two elements under the same index. The results
                ' are later told apart by ValueType.
                resourceValueSpecifications.Add(New ResourceValueSpecification(resourceWrapper.Index, IPMemoryElement.NetworkValue))
                resourceValueSpecifications.Add(New ResourceValueSpecification(resourceWrapper.Index, IPMemoryElement.NetworkValueStatus))
            End If
        Next
        Dim resourceValues = gfxService.ReadMultipleResourceValues(resourceValueSpecifications)
        For Each resourceValue In resourceValues
            Dim resourceWrapper = DirectCast(resourceWrappers.FirstOrDefault(Function(item) item.Index = resourceValue.Specification.ResourceIndex), DynamicResourceWrapper)
            If resourceWrapper IsNot Nothing Then
                If resourceValue.Specification.ValueType = IPMemoryElement.NetworkValue Then
                    ' A "NaN" reading, in any letter case, is shown as "null".
                    resourceWrapper.AddPropertyValue("Value", If(resourceValue.Value.ToLower() = "nan", "null", resourceValue.Value))
                Else

                    Dim intStatus As Integer
                    ' A status that parses as an integer in invariant culture is shown as the
                    ' description of the matching BacnetIPNetworkValueStatus member.
                    If Integer.TryParse(resourceValue.Value, NumberStyles.Any, CultureInfo.InvariantCulture, intStatus) Then
                        resourceWrapper.AddPropertyValue("Status", EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueStatus), CType(intStatus, BacnetIPNetworkValueStatus)))
                    Else
                        ' A non-integer status falls back to "null" for NaN, or else to the
                        ' resource-formatted value.
                        resourceWrapper.AddPropertyValue("Status", If(resourceValue.Value.ToLower() = "nan", "null", resourceValue.GetFormattedValue(resourceWrapper.Resource.ResourceFormat, grid.Application.ProjectManager.Project)))
                    End If
                End If
            End If
        Next
    End Sub
End Class
#End Region
