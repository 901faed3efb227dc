' Shows the M-Bus points of one device in a selectable list and tells the user which of them the
' resource already holds. The constructor defines the columns. When a discovery manager is
' supplied, it also adds a toolbar button that starts point discovery for DeviceInfo. The
' manager's state events update the title and re-enable that button. Points inserted into or
' removed from DeviceInfo.Points are mirrored into the list, and each update is marshalled to the
' UI thread with BeginInvoke.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Network.Win
Imports Braretix.[Shared].Collections

Namespace UI.UIPlatforms.IP.MBus

	Public Class MBusPointSelectionForm
		Inherits GenericSelectionForm

		Private Const DefaultFormTitle As String = "M-Bus Point Selector"

		Private Const DiscoveryText As String = "Start Discovery"
		Private Const DiscoveryActionText As String = "StartDiscovery"

		''' <summary>
		''' Used by IsAlreadyInProject to look up whether a listed point already exists in this
		''' resource.
		''' </summary>
		Private m_Resource As MBusDeviceResource

		Private m_DiscoveryButtonTool As Infragistics.Win.UltraWinToolbars.ButtonTool

		''' <summary>
		''' Created once from the manager and reused on every discovery start; Nothing when the form
		''' has no manager.
		''' </summary>
		Private m_DiscoveryParameters As MBusDevicePointsDiscoveryRequestParameters

		''' <summary>
		''' WithEvents is required for the Handles clause on OnDiscoveryStateChanged; m_DeviceInfo
		''' instead gets its list handlers attached by hand in the DeviceInfo setter.
		''' </summary>
		Private WithEvents m_DiscoveryManager As MBusDiscoveryManager
		Private WithEvents m_DeviceInfo As MBusDeviceInfo

		Public Property Resource As MBusDeviceResource
			Get
				Return m_Resource
			End Get
			Set(value As MBusDeviceResource)
				m_Resource = value
			End Set
		End Property

		Protected Overrides ReadOnly Property SelectableObjects As System.Collections.Generic.IList(Of Object)
			Get
				' Exposes Points as a list of Object without copying it into a new list;
				' DeviceInfo must be set before the base form reads this property.
				Return New GenericListElementInheritedTypeProxy(Of MBusPointInfo, Object)(DeviceInfo.Points)
			End Get
		End Property

		Public Property DeviceInfo As MBusDeviceInfo
			Get
				Return m_DeviceInfo
			End Get
			Set(value As MBusDeviceInfo)
				' Detaching from the previous list first stops it from still adding or removing
				' rows after the switch; assigning Nothing only detaches.
				If m_DeviceInfo IsNot Nothing Then
					RemoveHandler m_DeviceInfo.Points.Inserted, AddressOf OnPointInfoInserted
					RemoveHandler m_DeviceInfo.Points.Removed, AddressOf OnPointInfoRemoved
				End If

				m_DeviceInfo = value

				If m_DeviceInfo IsNot Nothing Then
					AddHandler m_DeviceInfo.Points.Inserted, AddressOf OnPointInfoInserted
					AddHandler m_DeviceInfo.Points.Removed, AddressOf OnPointInfoRemoved
				End If
			End Set
		End Property

		Public Sub New()
			' With no manager there is no discovery button and no selection predicate.
			Me.New(Nothing)
		End Sub

		Public Sub New(discoveryManager As MBusDiscoveryManager)
			m_DiscoveryManager = discoveryManager
			m_DiscoveryParameters = If(discoveryManager IsNot Nothing, discoveryManager.CreateDevicePointsDiscoveryParameters(), Nothing)

			If m_DiscoveryManager IsNot Nothing Then
				' Only points the manager reports as discovered count as selectable; Add relies on
				' this through IsObjectSelectable.
				Me.SelectionPredicate = Function(e As Object) discoveryManager.IsPointDiscovered(DirectCast(e, MBusPointInfo))
			End If

			Me.Text = DefaultFormTitle

			' Runs after m_DiscoveryManager is assigned because IsPointInfoPropertySupported reads
			' it.
			InitializeColumns()

			'The discovery manager is null when the selection form is used in the search manager dialog
			'In that case, we don't add the discovery tool
			If m_DiscoveryManager IsNot Nothing Then
				CreateDiscoveryTool()

				Me.Toolbars.Visible = True
			End If
		End Sub

		Private Sub InitializeColumns()
			' Without a manager, the lookup throws and falls back to True, so the Index and
			' Physical Unit columns are always shown.
			If IsPointInfoPropertySupported(NameOf(MBusPointInfo.Index)) Then
				Dim indexColumn As New ObjectSelectionColumnDefinition("index") With {
					.Text = "Index",
					.PreferedWidth = 30
				}
				indexColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.Index)))
				ColumnDefinitions.Add(indexColumn)
			End If

			Dim functionFieldColumn As New ObjectSelectionColumnDefinition("functionfield") With {
				.Text = "Function Field",
				.PreferedWidth = 40
			}
			functionFieldColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.FunctionFieldAsString)))
			ColumnDefinitions.Add(functionFieldColumn)

			Dim tariffColumn As New ObjectSelectionColumnDefinition("tariff") With {
				.Text = "Tariff",
				.PreferedWidth = 30
			}
			tariffColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.Tariff)))
			ColumnDefinitions.Add(tariffColumn)

			Dim storageNumberColumn As New ObjectSelectionColumnDefinition("storagenumber") With {
				.Text = "Storage Number",
				.PreferedWidth = 40
			}
			storageNumberColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.StorageNumber)))
			ColumnDefinitions.Add(storageNumberColumn)

			Dim deviceSubunitColumn As New ObjectSelectionColumnDefinition("deviceSubunit") With {
				.Text = "Device Subunit",
				.PreferedWidth = 40
			}
			deviceSubunitColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.DeviceSubunit)))
			ColumnDefinitions.Add(deviceSubunitColumn)

			If IsPointInfoPropertySupported(NameOf(MBusPointInfo.UnitAsString)) Then
				Dim unitColumn As New ObjectSelectionColumnDefinition("unit") With {
					.Text = "Physical Unit",
					.PreferedWidth = 60
				}
				unitColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.UnitAsString)))
				ColumnDefinitions.Add(unitColumn)
			End If

			Dim vifColumn As New ObjectSelectionColumnDefinition("vif") With {
				.Text = "VIF",
				.PreferedWidth = 60
			}
			vifColumn.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(MBusPointInfo), NameOf(MBusPointInfo.VifAsString)))
			ColumnDefinitions.Add(vifColumn)

			Dim inDeviceColumn As New ObjectSelectionColumnDefinition("indevice") With {
				.Text = "In Project?",
				.PreferedWidth = 70
			}
			' Computed per row through a callback rather than a member binding, because the answer
			' depends on Resource and not on the point itself.
			inDeviceColumn.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(GetType(MBusPointInfo), Function(a) IsAlreadyInProject(a)))
			ColumnDefinitions.Add(inDeviceColumn)
		End Sub

		Private Sub CreateDiscoveryTool()
			' The same key names the tool, places it on the "Main" toolbar and maps it to
			' StartDiscovery; all three uses must match for a click to start discovery.
			m_DiscoveryButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool(DiscoveryActionText)

			m_DiscoveryButtonTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Zoom")
			m_DiscoveryButtonTool.SharedProps.Caption = DiscoveryText
			m_DiscoveryButtonTool.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText

			Toolbars.Tools.Add(m_DiscoveryButtonTool)

			Toolbars.Toolbars("Main").Tools.AddTool(DiscoveryActionText)

			Actions.Add(DiscoveryActionText, AddressOf StartDiscovery)
		End Sub

		Private Function IsPointInfoPropertySupported(propertyName As String) As Boolean
			Try
				' Reflection calls a shared IsPropertySupported method on the point-info type the
				' manager reports; the Nothing target makes it a static call.
				Return CBool(m_DiscoveryManager.MBusPointInfoType.GetMethod("IsPropertySupported").Invoke(Nothing, {propertyName}))
			Catch ex As Exception
				' There are cases where the dictionary is null and therefore throwing a NullRef Exception
				' At this point, we ignore this situation as MBusPointInfo now
				' handles this situation internally by guaranteeing that IsPropertySupported will return true.
				Return True
			End Try
		End Function

		Private Sub OnDiscoveryStateChanged(sender As Object, e As MBusDiscoveryStateChangedEventArgs) Handles m_DiscoveryManager.DiscoveryStateChanged
			' The event may arrive off the UI thread; SetState handles the marshalling.
			SetState(e.State, e.Percentage)
		End Sub

		Protected Sub Add(discoveredPoint As MBusPointInfo)
			If InvokeRequired Then
				' Posts asynchronously and re-enters Add on the UI thread, where InvokeRequired is
				' False and the node is inserted.
				BeginInvoke(Sub(d) Add(d), discoveredPoint)
			Else
				' Points that fail the selection predicate never get a row.
				If IsObjectSelectable(discoveredPoint) Then
					InsertObjectNode(discoveredPoint)
				End If
			End If
		End Sub

		Protected Sub Remove(discoveredPoint As MBusPointInfo)
			If InvokeRequired Then
				BeginInvoke(Sub(d) Remove(d), discoveredPoint)
			Else
				RemoveObjectNode(discoveredPoint)
			End If
		End Sub

		Private Sub OnPointInfoInserted(ByVal sender As Object, e As PowerListEventArgs(Of MBusPointInfo))
			Add(e.Element)
		End Sub

		Private Sub OnPointInfoRemoved(ByVal sender As Object, e As PowerListEventArgs(Of MBusPointInfo))
			Remove(e.Element)
		End Sub

		Private Sub StartDiscovery()
			' Stays disabled until the manager reports Idle, so a second discovery cannot be
			' started while one is running.
			m_DiscoveryButtonTool.SharedProps.Enabled = False

			m_DiscoveryManager.StartPointsDiscovery(m_DiscoveryParameters, DeviceInfo)
		End Sub

		Protected Sub SetState(state As MBusDiscoverState, progressPercentage As Int32)
			If InvokeRequired Then
				BeginInvoke(Sub(s, p) SetState(s, p), state, progressPercentage)
			Else
				' Any state other than Idle or InProgress leaves the title and button as they are.
				' For example, InProgress at 45 gives "M-Bus Point Selector - Points discovery in
				' progress - 45%".
				Select Case state
					Case MBusDiscoverState.Idle
						Me.Text = DefaultFormTitle

						' The button exists here because state events only come from a manager,
						' and the tool is created whenever a manager is present.
						m_DiscoveryButtonTool.SharedProps.Enabled = True

					Case MBusDiscoverState.InProgress
						Me.Text = String.Format("{0} - Points discovery in progress - {1}%", DefaultFormTitle, progressPercentage)
				End Select
			End If
		End Sub

		Private Function IsAlreadyInProject(pointInfo As MBusPointInfo) As String
			Dim existingPoint = MBusPointHelper.GetExistingPointFromInfo(Resource, pointInfo)

			' Returns a display string for the "In Project?" column rather than a Boolean.
			Return If(existingPoint Is Nothing, "No", "Yes")
		End Function

	End Class

End Namespace
