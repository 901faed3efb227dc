' Supplies the property descriptions for a DALI light output and keeps its fade time in step with
' its dimming management. AdjustProperties merges color management, dimming management and fade
' time descriptions into the list it is given, and replaces entries that have the same bound
' property in place. The fade time description is built one of two ways. When the resource is new
' or dimming management equals 3, it is a fixed enum of transition steps; otherwise it copies the
' FadeTime entry from LightOutputInfo. HandlePropertyChanged reacts to a DimmingManagement change
' and rebuilds the fade time description only when that change crosses into or out of value 3.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Text
Imports System.Xml

Namespace Configuration.IP

	Public Class BacnetIPLightOutputDaliPropertyChangeHandler
		Inherits LightAndSunblindResourcePropertyChangeHandler

		''' <summary>
		''' Dimming management value labelled "Dali transition" in the enum built below; fade time
		''' switches to the step enum only while this value is selected.
		''' </summary>
		Private Const DaliTransitionDimmingManagement As Integer = 3

		''' <summary>
		''' True only while AdjustProperties runs on a new resource; it makes
		''' GetFadeTimePropertyInfo pick the step enum even before DimmingManagement holds 3.
		''' </summary>
		Private m_InitializingProperties As Boolean

		''' <summary>
		''' Ordered step table used both to list the enum choices and to snap a value to the closest
		''' step; the entry at index 0 is labelled separately as no dimming.
		''' </summary>
		Private Shared DaliTransitionEnumValues As Single() = {0.0F, 700.0F, 1000.0F, 1400.0F, 2000.0F, 2800.0F, 4000.0F, 5700.0F, 8000.0F, 11300.0F, 16000.0F, 22600.0F, 32000.0F, 45300.0F, 64000.0F, 90500.0F}

		Public Overloads ReadOnly Property Resource As BacnetIPLightOutputResource
			Get
				Return DirectCast(MyBase.Resource, BacnetIPLightOutputResource)
			End Get
		End Property

		Public Sub New(lightOutputResource As BacnetIPLightOutputResource)
			MyBase.New(lightOutputResource)
		End Sub

		''' <summary>
		''' Only FadeTime is offered for enum treatment, which matches the enum form
		''' GetFadeTimePropertyInfo can give it.
		''' </summary>
		Public Overrides Function GetEnumTypeEligibleProperties() As List(Of ObjectProperty)
			Return New List(Of ObjectProperty) From {Me.Resource.FadeTime}
		End Function

		Public Overrides Sub AdjustProperties(propertiesInfo As List(Of LightAndSunblindPropertyInfo))
			Try
				Me.m_InitializingProperties = Me.Resource.IsNew

				Dim newProperties As New List(Of LightAndSunblindPropertyInfo)
				newProperties.Add(Me.GetColorManagementPropertyInfo())
				newProperties.Add(Me.GetDimmingManagementPropertyInfo())
				' -1 means there is no current value, so the step enum defaults to 700.
				newProperties.Add(Me.GetFadeTimePropertyInfo(-1.0F))

				For Each newProp As LightAndSunblindPropertyInfo In newProperties
					' A Nothing entry comes from GetFadeTimePropertyInfo when there is no FadeTime
					' description to copy; it is skipped rather than added.
					If newProp IsNot Nothing Then
						Dim existingProp As LightAndSunblindPropertyInfo = propertiesInfo.FirstOrDefault(Function(pi) String.Equals(pi.BoundProperty, newProp.BoundProperty))
						If existingProp Is Nothing Then
							propertiesInfo.Add(newProp)
						Else
							' Removing and then inserting at the same index lets the replacement
							' keep the position of the entry it supersedes.
							Dim index As Integer = propertiesInfo.IndexOf(existingProp)
							propertiesInfo.RemoveAt(index)
							propertiesInfo.Insert(index, newProp)
						End If
					End If
				Next
			Finally
				' Reset in Finally so a later change handler never sees the initializing state,
				' even if merging throws.
				Me.m_InitializingProperties = False
			End Try
		End Sub

		Public Overrides Sub HandlePropertyChanged(e As ResourcePropertyChangedEventArgs)
			If CBool(Me.Resource.ShouldHandleChange(e)) Then
				' The previous flag is saved and restored in Finally, so ManualChange is True only
				' while the handler below runs.
				Dim manualChange As Boolean = Me.Resource.ManualChange
				Me.Resource.ManualChange = True
				Try
					Select Case True
						Case e.RootEvent.Property Is Me.Resource.DimmingManagement
							Me.OnDimmingManagementChanged(e)
					End Select
				Finally
					Me.Resource.ManualChange = manualChange
				End Try
			End If
		End Sub

		Private Sub OnDimmingManagementChanged(e As ResourcePropertyChangedEventArgs)
			' Both flags compare against 3, and the description is rebuilt only when they differ,
			' so a switch between 1 and 2 leaves fade time alone.
			Dim wasDaliTransition As Object = e.OldValue = DaliTransitionDimmingManagement
			Dim isDaliTransition As Object = e.NewValue = DaliTransitionDimmingManagement
			If wasDaliTransition <> isDaliTransition Then
				' The existing FadeTime value is passed in, so entering Dali transition snaps it
				' to the nearest step; for example, 1.1 becomes 1100, and the nearest step is
				' 1000.
				BacnetIPLightAndSunblindResourceHelper.ConfigureProperty(Me.Resource, Me.GetFadeTimePropertyInfo(Me.Resource.FadeTime.Value))
			End If
		End Sub

		Private Function GetColorManagementPropertyInfo() As LightAndSunblindPropertyInfo
			Dim node As XmlNode = XmlTools.AppendElement(New XmlDocument(), "UserProperty")
			XmlTools.SetAttributeValue("type", node, "enum")
			XmlTools.SetAttributeValue("name", node, "Color management")
			XmlTools.SetAttributeValue("bindTo", node, "ColorManagement")
			XmlTools.SetAttributeValue("values", node, "0=No color;1=RGB;2=RGBW;3=Tunable white")
			XmlTools.SetAttributeValue("value", node, "0")
			Return New LightAndSunblindPropertyInfo(node)
		End Function

		Private Function GetDimmingManagementPropertyInfo() As LightAndSunblindPropertyInfo
			Dim node As XmlNode = XmlTools.AppendElement(New XmlDocument(), "UserProperty")
			XmlTools.SetAttributeValue("type", node, "enum")
			XmlTools.SetAttributeValue("name", node, "Dimming management")
			XmlTools.SetAttributeValue("bindTo", node, "DimmingManagement")
			XmlTools.SetAttributeValue("values", node, "1=From 0 to 100%;2=From actual to next value;3=Dali transition")
			XmlTools.SetAttributeValue("value", node, "3")
			Return New LightAndSunblindPropertyInfo(node)
		End Function

		Private Function GetFadeTimePropertyInfo(currentvalue As Single) As LightAndSunblindPropertyInfo
			Dim node As XmlNode = XmlTools.AppendElement(New XmlDocument(), "UserProperty")
			XmlTools.SetAttributeValue("name", node, "Dimming time")
			XmlTools.SetAttributeValue("bindTo", node, "FadeTime")

			' Because m_InitializingProperties is checked first, new resources always get the step
			' enum, whatever DimmingManagement holds.
			If Me.m_InitializingProperties OrElse Me.Resource.DimmingManagement.Value = DaliTransitionDimmingManagement Then
				XmlTools.SetAttributeValue("baseUnitId", node, "159")
				XmlTools.SetAttributeValue("unitId", node, "159")
				XmlTools.SetAttributeValue("configUnitId", node, "159")
				XmlTools.SetAttributeValue("type", node, "enum")
				XmlTools.SetAttributeValue("values", node, GetEncodedDaliTransitionEnumValues())
				' A negative value means none was given, and 700 is used. Otherwise the value is
				' multiplied by 1000 before snapping, so 2.9 gives 2900 and selects 2800.
				XmlTools.SetAttributeValue("value", node, If(currentvalue < 0.0F, "700", CObj(Me.GetNearestValueInEnum(currentvalue * 1000.0F))))
				XmlTools.SetAttributeValue("forceValue", node, "True")
			Else
				' Outside Dali transition the FadeTime entry of LightOutputInfo is copied; without
				' LightOutputInfo or such an entry the method returns Nothing.
				Dim fadeTimeInfo As LightAndSunblindPropertyInfo = Me.Resource.LightOutputInfo?.LightOutputProperties.FirstOrDefault(Function(p) String.Equals(p.BoundProperty, "FadeTime"))
				If fadeTimeInfo Is Nothing Then
					Return Nothing
				End If

				XmlTools.SetAttributeValue("type", node, fadeTimeInfo.Type)
				XmlTools.SetAttributeValue("baseUnitId", node, fadeTimeInfo.BaseUnitId)
				XmlTools.SetAttributeValue("unitId", node, fadeTimeInfo.UnitId)
				XmlTools.SetAttributeValue("configUnitId", node, fadeTimeInfo.ConfigUnitId)
				XmlTools.SetAttributeValue("minValue", node, fadeTimeInfo.MinimumValue)
				XmlTools.SetAttributeValue("maxValue", node, fadeTimeInfo.MaximumValue)
				XmlTools.SetAttributeValue("value", node, fadeTimeInfo.DefaultValue)
				XmlTools.SetAttributeValue("forceValue", node, "False")
			End If

			Return New LightAndSunblindPropertyInfo(node)
		End Function

		Private Function GetNearestValueInEnum(currentValue As Single) As Single
			Dim nearestValue As Single = currentValue
			' Starting at Single.MaxValue makes sure the first step is taken. The strict less-than
			' keeps the earlier step on a tie, so 1200 returns 1000 rather than 1400.
			Dim minDifference As Double = Single.MaxValue
			For Each enumValue As Single In DaliTransitionEnumValues
				Dim difference As Single = Math.Abs(currentValue - enumValue)
				If difference < minDifference Then
					minDifference = difference
					nearestValue = enumValue
				End If
			Next
			Return nearestValue
		End Function

		''' <summary>
		''' Builds the values attribute as value=label pairs joined by ';'. The first step is
		''' written as "No dimming", and each later one as its value divided by 1000 with one
		''' decimal, for example 700=0.7 sec.
		''' </summary>
		Private Shared Function GetEncodedDaliTransitionEnumValues() As String
			Dim builder As New StringBuilder()
			builder.Append("0=No dimming")
			For Each enumValue As Single In DaliTransitionEnumValues.Skip(1)
				builder.Append(";")
				builder.Append(String.Format("{0}={1:0.0} sec.", enumValue, enumValue / 1000.0F))
			Next
			Return builder.ToString()
		End Function
	End Class

End Namespace
