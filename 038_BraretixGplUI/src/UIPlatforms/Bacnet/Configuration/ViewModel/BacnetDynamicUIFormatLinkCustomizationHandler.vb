' Adds a "Configure..." link to the editor of a BACnet resource's enumeration property when that
' enumeration is in Binary or MultiValue mode. CanCustomizePropertyEditor filters properties
' through IEnumerationEditable. CustomizePropertyEditor adds the link only when the resource view
' model has a ModelResource. Clicking the link runs ConfigureEnumIDProperty, which opens
' BacnetEnumerationEditorHelper with multiple-selection replication suspended. When a format was
' configured, ReplcateResourceFormatChanged copies the resulting enumeration to every affected
' container, and the failures it collects go to SetWarningMessage.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
	Public Class BacnetDynamicUIFormatLinkCustomizationHandler
		Inherits DynamicUICustomizationHandler

		#Region "Fields"
		''' <summary>
		''' The helper class that is performing the enumeration edition.
		''' </summary>
		Private m_EnumHelper As BacnetEnumerationEditorHelper
		''' <summary>
		''' Each CanCustomizePropertyEditor call overwrites this with whether the last accepted
		''' enumeration property was Binary. ConfigureEnumIDProperty computes the mode again instead
		''' of reading this field.
		''' </summary>
		Private m_BinaryMode As Boolean

		#End Region

		#Region "Properties"
		''' <summary>
		''' Indicates whether this handler customizes the property editors .
		''' </summary>
		Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
			Get
				Return True
			End Get
		End Property

		#End Region

		#Region "Constructors"

		Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
			MyBase.New(dynamicUIControl)

			m_BinaryMode = False
		End Sub

		#End Region

		#Region "Methods"

		''' <summary>
		''' Determines whether or not the provided property editor may be customized given the provided property
		''' </summary>
		''' <param name="prop">The property</param>
		''' <param name="editor">The editor</param>
		''' <returns></returns>
		Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean

			Dim enumerationEditable As IEnumerationEditable = TryCast(prop.Owner, IEnumerationEditable)

			' Skips owners that are not IEnumerationEditable, and properties that the owner does
			' not report as its enumeration property.
			If enumerationEditable Is Nothing OrElse Not enumerationEditable.IsEnumerationOnProperty(prop) Then
				Return False
			Else
				m_BinaryMode = enumerationEditable.EnumerationMode() = EnumerationMode.Binary
				' Only Binary and MultiValue modes get the link; any other mode returns False and
				' leaves m_BinaryMode False.
				Return m_BinaryMode OrElse enumerationEditable.EnumerationMode() = EnumerationMode.MultiValue
			End If

		End Function

		''' <summary>
		''' Customizes the provided editor
		''' </summary>
		''' <param name="prop">The owning property</param>
		''' <param name="editor">The editor to customize</param>
		Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
			If NotifyPropertyEditorCustomizing(prop, editor) Then
				' CType throws if the owner is not a BacnetResourceViewModel. Without a
				' ModelResource no link is added, since the editor helper is built on that
				' resource.
				If Not (CType(prop.Owner, BacnetResourceViewModel).ModelResource Is Nothing) Then
					Dim link As New LinkLabel()
					link.AutoSize = True
					link.Cursor = Cursors.Hand
					link.Text = "Configure..."
					link.Font = New Font("Tahoma", 8.0F)
					link.LinkColor = Color.CornflowerBlue
					link.Enabled = True

					' The lambda captures prop and reads its owner again when the link is clicked,
					' so each link configures the resource of its own property.
					AddHandler link.Click, Sub(clickSender As Object, clickEvent As EventArgs) ConfigureEnumIDProperty(CType(prop.Owner, BacnetResourceViewModel), prop)

					editor.ExtraControls.Add(link)
				End If
			End If
		End Sub

		''' <summary>
		''' Targets every container of a multiple-selection configuration, otherwise just the
		''' property's owner. Each BacnetResourceViewModel among them gets its own clone of the
		''' source enumeration, or Nothing. A failure is caught and recorded under that container so
		''' the loop continues, and an empty result means every assignment succeeded.
		''' </summary>
		Private Function ReplcateResourceFormatChanged(ByVal prop As ObjectProperty) As Dictionary(Of IObjectPropertyContainer, Exception)
			Dim result As New Dictionary(Of IObjectPropertyContainer, Exception)
			Dim containers As New List(Of IObjectPropertyContainer)()

			If TypeOf Me.DynamicUIControl Is BacnetMultiplePropertyContainerConfiguration Then
				containers.AddRange(CType(Me.DynamicUIControl, BacnetMultiplePropertyContainerConfiguration).PropertyContainers)
			ElseIf TypeOf prop.Owner Is IObjectPropertyContainer Then
				containers.Add(CType(prop.Owner, IObjectPropertyContainer))
			End If

			' Read after the helper has finished, so this is the newly configured enumeration. The
			' cast is outside the Try, so a resource that is not an IEnumerationResource throws to
			' the caller.
			Dim resource As IEnumerationResource = CType(CType(prop.Owner, BacnetResourceViewModel).ModelResource, IEnumerationResource)

			Dim sourceEnumeration As Enumeration = resource.Enumeration

			For Each objectPropertyContainer As IObjectPropertyContainer In containers
				Dim resourceVM As BacnetResourceViewModel = TryCast(objectPropertyContainer, BacnetResourceViewModel)
				If Not resourceVM Is Nothing Then
					Try
						Dim ienumResource As IEnumerationResource = CType(resourceVM.ModelResource, IEnumerationResource)
						' Cloning gives each resource an independent enumeration. If the source
						' resource is also among the containers, it too receives a clone.
						ienumResource.Enumeration = If(sourceEnumeration Is Nothing, Nothing, sourceEnumeration.Clone())
					Catch ex As Exception
						result(objectPropertyContainer) = ex
					End Try
				End If
			Next objectPropertyContainer

			Return result
		End Function

		''' <summary>
		''' Configures the enumID.
		''' </summary>
		Private Sub ConfigureEnumIDProperty(ByVal resourceViewModel As BacnetResourceViewModel, ByVal prop As ObjectProperty)
			If TypeOf resourceViewModel Is IEnumerationEditable Then
				Dim mode As EnumerationMode = CType(resourceViewModel, IEnumerationEditable).EnumerationMode()
				If mode = EnumerationMode.MultiValue OrElse mode = EnumerationMode.Binary Then
					' Resume sits in the Finally block, so it runs even when the helper or the
					' replication throws.
					Me.DynamicUIControl.TreeManager.SuspendMultipleSelectionReplicatePropertyChange()

					Try
						Dim enumPropertyeditor As New EnumPropertyEditor With {
							.ObjectQuery = "EnumID",
							.ObjectToBind = resourceViewModel.ModelResource
						}

						Using enumHelper As New BacnetEnumerationEditorHelper(CType(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application, DirectCast(resourceViewModel.ModelResource, IEnumerationResource), resourceViewModel, enumPropertyeditor, New EnumPropertyEditor(), New LinkLabel())
							enumHelper.BinaryMode = CType(resourceViewModel, IEnumerationEditable).EnumerationMode() = EnumerationMode.Binary
							enumHelper.Run()

							' Replication and the warning happen only when ConfigureFormat returns
							' True.
							If enumHelper.ConfigureFormat() Then
								Dim exceptions As Dictionary(Of IObjectPropertyContainer, Exception) = ReplcateResourceFormatChanged(prop)
								Me.DynamicUIControl.TreeManager.SetWarningMessage(prop, exceptions)
							End If
						End Using
					Finally
						Me.DynamicUIControl.TreeManager.ResumeMultipleSelectionReplicatePropertyChange()
					End Try
				End If
			End If
		End Sub
		#End Region

	End Class
End Namespace
