' Builds grid columns for one or more resource types from their public properties marked with
' ReportableAttribute, reading them from the registered view-model type where there is one. Fixed
' Number and Name columns come first. Column creation keeps only the properties whose names appear
' in every loadable supported type, orders them by attribute weight, and adds one column per
' property. Image-valued properties get image columns whose pictures come from the subclass's
' GetResourceImageForProperty. All other properties get text columns bound through a
' GetPropertyValue query on the resource wrapper. Rows are gathered from every supported type that
' CanLoadInView accepts.
Imports System.ComponentModel
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace UIPlatforms.Common.ViewModel
	Public MustInherit Class DynamicResourceViewModelViewer
		Inherits DynamicResourceViewGrid

		''' <summary>
		''' Must provide the image wainting to be put in grid
		''' </summary>
		Protected MustOverride Function GetResourceImageForProperty(ByVal column As ImageGridColumn, ByVal wrapper As ResourceWrapper) As Image

		''' <summary>
		''' Constructor
		''' </summary>
		Protected Sub New()
		End Sub


		''' <summary>
		''' Number and Name are added before the base initialization runs, so they are already in
		''' the column collection ahead of anything added later.
		''' </summary>
		Protected Overrides Sub Initialize()
			ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
			ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
			MyBase.Initialize()
		End Sub

		Protected Overrides Sub CreateColumnsFromReportableProperties()
			' The first supported type is taken without a CanLoadInView check and seeds the list.
			' An empty SupportedResourceTypes throws here.
			Dim props = GetReportableResourceProperties(GetAssocietedResourceType(SupportedResourceTypes(0)))
			For Each type As Type In SupportedResourceTypes.Skip(1)
				If CanLoadInView(type) Then
					Dim currentProps = GetReportableResourceProperties(GetAssocietedResourceType(type))
					' This acts as a case-insensitive intersection by name, keeping the current
					' type's PropertyInfo objects. For example, if the list holds A, B, C and
					' currentProps holds b, C, D, the result is b and C.
					props = props.SelectMany(Function(p1)
						Return (From p2 In currentProps
								Where p1.Name.Equals(p2.Name, StringComparison.InvariantCultureIgnoreCase))
					End Function).ToList()
				End If
			Next

			' Higher Weight comes first. With weights 5 and 10, the weight-10 property becomes the
			' earlier column. Equal weights keep their previous order because OrderByDescending is
			' stable.
			props = props.OrderByDescending(Of Integer)(Function(prop) GetAttribute(Of ReportableAttribute)(prop).Weight).ToList()
			AddResourceViewGridColumnForPropertiesByReflection(props)
		End Sub

		''' <summary>
		''' Falls back to the resource type itself when no view-model type is registered for it.
		''' </summary>
		Private Function GetAssocietedResourceType(ByVal value As Type) As Type
			Dim type = Application.ProjectManager.Project.ViewModelManager.GetViewModelObjectType(value)
			If type Is Nothing Then
				Return value
			End If
			Return type
		End Function


		Private Function GetReportableResourceProperties(ByVal resourceType As Type) As List(Of PropertyInfo)
			' When DisplayNetworkAccessValues is False, properties also marked with
			' NetworkAccessAttribute are left out.
			If DisplayNetworkAccessValues Then
				Return (From prop In resourceType.GetProperties()
						Where IsSupportedAttribute(Of ReportableAttribute)(prop) AndAlso GetAttribute(Of ReportableAttribute)(prop).Reportable
						).ToList()
			Else
				Return (From prop In resourceType.GetProperties()
						Where IsSupportedAttribute(Of ReportableAttribute)(prop) AndAlso GetAttribute(Of ReportableAttribute)(prop).Reportable AndAlso Not (IsSupportedAttribute(Of NetworkAccessAttribute)(prop))
						).ToList()
			End If
		End Function


		''' <summary>
		''' Matching is by exact attribute type, so an attribute derived from T is not counted.
		''' </summary>
		Private Function IsSupportedAttribute(Of T As Attribute)(ByVal value As PropertyInfo) As Boolean
			Return (From member In value.GetCustomAttributes(True)
					Where member.GetType() Is GetType(T)).ToList().Count > 0
		End Function


		''' <summary>
		''' Returns the first attribute whose type is exactly T, or Nothing when none exists.
		''' </summary>
		Private Function GetAttribute(Of T As Attribute)(ByVal value As PropertyInfo) As T
			Dim attributes As Object = (From member In value.GetCustomAttributes(True)
										Where member.GetType() Is GetType(T)).ToList()

			If attributes IsNot Nothing AndAlso attributes.count > 0 Then
				Return attributes(0)
			End If

			Return Nothing
		End Function


		Public Sub AddResourceViewGridColumnForPropertiesByReflection(ByVal properties As IEnumerable(Of PropertyInfo))
			For Each item As PropertyInfo In properties
				AddResourceViewGridColumnForPropertyByReflection(item)
			Next item
		End Sub


		Private Sub AddResourceViewGridColumnForPropertyByReflection(ByVal value As PropertyInfo)
			Dim column As ResourceGridColumn = Nothing
			Dim supportsDisplayName As Boolean = IsSupportedAttribute(Of DisplayNameAttribute)(value)
			Dim supportsReportable As Boolean = IsSupportedAttribute(Of ReportableAttribute)(value)
			' Header text is chosen in this order: the ReportableAttribute's CustomName if
			' non-empty, then the DisplayName, then the property name.
			Dim propertyName As String = If(supportsReportable, GetAttribute(Of ReportableAttribute)(value).CustomName, String.Empty)
			If String.IsNullOrEmpty(propertyName) Then
				propertyName = If(supportsDisplayName, GetAttribute(Of DisplayNameAttribute)(value).DisplayName, value.Name)
			End If

			' This is true when the property type is built on CustomGenericProperty and its first
			' generic argument is Image or a subclass of Image.
			If CBool(IsPropertyOfType(Of Image)(value, GetType(CustomGenericProperty(Of )))) Then
				column = New ImageGridColumn(value.Name, Me, String.Empty, AddressOf GetResourceImageForProperty)
			Else
				column = New TextDataBoundGridColumn(value.Name, Me, value.Name, propertyName)
				CType(column, TextDataBoundGridColumn).DataBoundType = DataBoundQueryType.UseResourceWrapper
				' For a property named Speed, the query becomes "GetPropertyValue(Speed, True)".
				CType(column, TextDataBoundGridColumn).ObjectQuery = String.Format("GetPropertyValue({0}, True)", value.Name)
			End If
			If column IsNot Nothing Then
				ResourceGridColumns.Add(column)
			End If
		End Sub

		''' <summary>
		''' Has no declared return type, so it returns an Object. The caller converts it with CBool.
		''' </summary>
		Private Function IsPropertyOfType(Of T)(ByVal value As PropertyInfo, ByVal genericConstructedType As Type)
			Dim type = ReflectionTools.TryGetGenericConstructedTypeOf(value.PropertyType, genericConstructedType)
			If type IsNot Nothing Then
				Return GetType(T).IsAssignableFrom(type.GetGenericArguments()(0))
			End If
			Return False
		End Function

		Protected Overrides Function GetAllResourceWrappers() As List(Of ResourceWrapper)
			Dim ret As New List(Of ResourceWrapper)()
			Dim wrapper As ResourceWrapper

			For Each item As Type In Me.SupportedResourceTypes
				If CanLoadInView(item) Then
					' Passes True to GetResources only when the view mode is All. Resources with
					' no wrapper are skipped.
					For Each reference In ResourceManager.GetResources(item, ViewMode = ResourceViewMode.All)
						wrapper = GetResourceWrapper(reference)
						If wrapper IsNot Nothing Then ret.Add(wrapper)
					Next
				End If
			Next item

			Return ret
		End Function


		''' <summary>
		''' Returns true or false depending on whether or not a resource of a particular configurable Type can be loaded in this view
		''' </summary>
		Protected Overridable Function CanLoadInView(ByVal value As Type) As Boolean
			' The default accepts every type. Subclasses override it to filter both row collection
			' and the column intersection for every type after the first.
			Return True
		End Function

	End Class



End Namespace
