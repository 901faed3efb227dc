' Migration handler that, for projects at model version 1, resets the SmartVue scene configuration
' when the project holds no module resources of the type that configuration names. Execute stores
' the given project before the check, because ResetSceneConfigurationIfNeeded reads the Project
' property.
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compatibility
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common

Public Class SmartVueSceneConfigurationResetHandler
	Implements Braretix.Gpl.Model.Compatibility.IProjectMigrationHandler

	Public Property Project() As Project
		Get
			Return m_Project
		End Get
		Set
			m_Project = Value
		End Set
	End Property
	Private m_Project As Project

	Public Sub New(project As Project)
		m_Project = project
	End Sub


	''' <summary>
	''' Migrates the specified project.
	''' </summary>
	''' <param name="project">The project.</param>
	Public Sub Execute(project As Project) Implements Braretix.Gpl.Model.Compatibility.IProjectMigrationHandler.Execute
		' Do migration only when coming from an older version of the format.
		Select Case project.ModelVersion
			' Any other model version leaves the project unchanged.
			Case 1
				Me.Project = project

				ResetSceneConfigurationIfNeeded()
		End Select
	End Sub

	Private Sub ResetSceneConfigurationIfNeeded()
		Dim sceneResources As List(Of ResourceUsageInfo) = Project.ResourceManager.GetResources(GetType(ISmartVueSceneConfigurationResource), True)

		If sceneResources.Count <> 0 Then
			' Only the first scene configuration resource is consulted; it supplies the module
			' resource type to look up.
			Dim moduleResources As List(Of ResourceUsageInfo) = Project.ResourceManager.GetResources(DirectCast(sceneResources(0), ISmartVueSceneConfigurationResource).GetModuleResourceType(), True)

			If moduleResources.Count <= 0 Then
				' No module in project, reset the scene configuration resource.
				DirectCast(sceneResources(0), ISmartVueSceneConfigurationResource).ResetConfiguration()
			End If
		End If
	End Sub
End Class
