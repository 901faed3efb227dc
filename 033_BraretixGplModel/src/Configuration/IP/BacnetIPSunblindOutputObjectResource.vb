' Configures one BACnet sunblind output, exposed as an analog output whose OutputObjectType
' selects translation or rotation. All settings live in the Properties collection under string
' keys registered in InitializeProperties, and each accessor casts its key back to the typed
' property. The unit setting drives the others. Picking a type sets ObjectUnit. A unit change
' rewrites ResourceFormat and pushes base units to DefaultValue, CovIncrement and the alarm
' limits. A ResourceFormat change writes ObjectUnit back, with m_ManualChange breaking the loop.
' Module lookup walks relationships from this object to its sunblind output resource and then to
' the light and sunblind module.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.ObjectRead.Xml

Namespace Configuration.IP
	''' <summary>
	''' BACnet Configuration Resource : Sunblind Output object.
	''' </summary>
	<Serializable()>
	<Common.ResourceConfigurationInfo("BacnetSunblindOutputObject")>
	<System.ComponentModel.Description("Sunblind Output Object")>
    <DefaultResourceMode(ResourceMode.OutputPhysical Or ResourceMode.TestingConfiguration Or ResourceMode.OutputExposed)>
	<ResourceBlockInfo(GetType(BacnetIPSunblindOutput))>
	<ObjectXmlReader(GetType(BacnetIPSunblindOutputObjectResourceXmlReader))>
	<ObjectXmlWriter(GetType(BacnetIPSunblindOutputObjectResourceXmlWriter))>
	Public Class BacnetIPSunblindOutputObjectResource
		Inherits BacnetIPObjectResource
        Implements Common.ICovSubscribableObject
		Implements IBacnetIPAlarmProvider

#Region " Private Members "

		'''<summary>
		''' Indicates if a change is currently manually done.
		''' </summary>
		<NonSerialized()>
		Private m_ManualChange As Boolean

#End Region

#Region " Properties "

		#Region " Enumeration "

        ''' <summary>
        ''' Unit explicit property to enable unit field in Object Property window.
        ''' </summary>
        Private ReadOnly Property braretix_gpl_model_configuration_common_ICovSubscribableObject_CovMinSendTime As ObjectProperty _
         Implements Common.ICovSubscribableObject.CovMinSendTime
            Get
                ' Checks the key first so the interface member yields Nothing when the property is
                ' not registered, whereas the public CovMinSendTime indexes the key directly.
                Return If(Me.Properties.Contains("CovMinSendTime") = True, Me.Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Unit explicit property to enable unit field in Object Property window.
        ''' </summary>
        Private ReadOnly Property braretix_gpl_model_configuration_common_ICovSubscribableObject_CovPeriod As ObjectProperty _
         Implements Common.ICovSubscribableObject.CovPeriod
            Get
                ' Reads the same stored object as the public CovPeriod, so the interface and the
                ' property grid always see one value.
                Return If(Me.Properties.Contains("CovPeriod") = True, Me.Properties("CovPeriod"), Nothing)
            End Get
        End Property


		''' <summary>
		''' Returns the Object Type property.
		''' </summary>
		<System.ComponentModel.Browsable(False)>
		<ValueRepresentation(ValueRepresentation.Enumeration)>
        <XmlVisible(False)>
		Public ReadOnly Property OutputObjectType() As GenericProperty(Of BacnetIPSunblindOutputObjectType)
			Get
				' Translation or Rotation decides the default unit (InternalSetupResource,
				' OnOutputObjectTypePropertyChanged) and the SOR/SOT prefix of
				' SummarizedObjectIdentification; it is hidden from the grid and from XML.
				Return CType(Me.Properties("OutputObjectType"), GenericProperty(Of BacnetIPSunblindOutputObjectType))
			End Get
		End Property

		<System.ComponentModel.Category("BACnet Properties")>
		<System.ComponentModel.DisplayName("Broadcast mode")>
        <System.ComponentModel.DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.Enumeration)>
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property BroadcastMode() As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return CType(Me.Properties("BroadcastMode"), GenericProperty(Of BacnetIPNetworkValueBroadcastMode))
            End Get
        End Property

        <System.ComponentModel.Category("BACnet Properties")>
        <System.ComponentModel.DisplayName("COV min send time")>
        <System.ComponentModel.DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Integer)
            Get
                ' Stored in seconds with its unit frozen in InitializeProperties, so users edit
                ' only the number; default 5.
                Return CType(Me.Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

		<System.ComponentModel.Category("BACnet Properties")>
		<System.ComponentModel.DisplayName("COV max send time")>
        <XmlElementName("CovMaxSendTime")>
		<System.ComponentModel.DefaultValue(300)>
        Public Overridable ReadOnly Property CovPeriod() As PropertyWithUnits(Of Integer)
            Get
                ' Stored under the key CovPeriod but shown as "COV max send time" and written to
                ' XML as CovMaxSendTime; default 300 seconds.
                Return CType(Me.Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

#End Region

#Region " BACnet properties "

		''' <summary>
		''' Returns the Object Type.
		''' </summary>
		Public Overrides ReadOnly Property ObjectType() As ObjectType
			Get
				' Fixed to AnalogOutput for both translation and rotation; only OutputObjectType
				' tells the two apart.
				Return ObjectType.AnalogOutput
			End Get
		End Property

		<System.ComponentModel.Category("BACnet Properties")>
		<System.ComponentModel.DisplayName("Units")>
        <System.ComponentModel.DefaultValue(EngineeringUnits.NoUnits)>
        <XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.Enumeration)>
        Public ReadOnly Property ObjectUnit() As GenericProperty(Of EngineeringUnits)
            Get
                ' Holds a raw EngineeringUnits value written to XML as Units; NoUnits means
                ' dependent properties get no base unit (see GetObjectUnit).
                Return CType(Me.Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

		<System.ComponentModel.Category("BACnet Properties")>
		<System.ComponentModel.DisplayName("COV increment")>
		<System.ComponentModel.DefaultValue(1)>
		Public ReadOnly Property CovIncrement() As PropertyWithUnits(Of Single)
			Get
				' Its base unit is not fixed here but follows ObjectUnit through
				' UpdateDefaultValueUnitAndRange.
				Return CType(Me.Properties("CovIncrement"), PropertyWithUnits(Of Single))
			End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        <XmlVisible(False)>
        <System.ComponentModel.Category("BACnet Properties")>
        <System.ComponentModel.DisplayName("Default value")>
        <XmlElementName("RelinquishDefault")>
        <Reportable(True, 25, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <System.ComponentModel.DefaultValue(0)>
        Public ReadOnly Property DefaultValue() As PropertyWithUnits(Of Single)
            Get
                ' Hidden from the grid and from XML, yet reportable as "Default Value" and
                ' displayed through GetFormattedDefaultValue; its base unit follows ObjectUnit.
                Return CType(Me.Properties("DefaultValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

        <System.ComponentModel.Category("Alarm")>
        <XmlElementName("")>
        <MergeInParent(True)>
        Public ReadOnly Property AlarmProperty() As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                ' Stored under the key "Alarm" while exposed as AlarmProperty, so code indexing
                ' Properties must use "Alarm".
                Return CType(Properties("Alarm"), GenericProperty(Of BacnetIPAlarm))
            End Get
        End Property

        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' Returns False when no alarm object is assigned, so callers need no separate
                ' Nothing check.
                Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property


        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                If Me.OutputObjectType.Value = BacnetIPSunblindOutputObjectType.Rotation Then
                    ' Index is zero-based, so index 0 with Rotation yields "SOR1"; every other
                    ' type, Translation included, gets the "SOT" prefix.
                    Return "SOR" & CStr(Me.Index + 1)
                Else
                    Return "SOT" & CStr(Me.Index + 1)
                End If
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(index As Integer)
		    MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			' m_ManualChange is NonSerialized, so a deserialized instance always starts with it
			' False.
			MyBase.New(info, context)
		End Sub

#End Region

#Region " Initialize "

		''' <summary>
		''' Initialize the properties.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			' Base properties are added first; the keys added below must match the strings the
			' accessors above index.
			MyBase.InitializeProperties()

			' Each key here is the one its accessor reads, e.g. "OutputObjectType" for
			' OutputObjectType; a mismatch breaks that accessor.
			Me.Properties.Add(New GenericProperty(Of BacnetIPSunblindOutputObjectType)(Me, "OutputObjectType"))
            Me.Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))

            ' Both COV timings carry Seconds as their unit, which FreezeUnits below keeps fixed.
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' CovIncrement and DefaultValue start without a unit; UpdateDefaultValueUnitAndRange
            ' later gives them the object's unit.
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))

            Me.Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))

            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "DefaultValue"))

            ' The default alarm is a BacnetIPAnalogAlarm, which UpdateAlarmUnitAndRange relies on
            ' when it casts the value.
            Me.Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))
            ' Links the initial alarm to this resource; OnResourcePropertyChanged keeps that link
            ' when the alarm object is replaced.
            Me.AlarmProperty.Value.SetResource(Me)

            ' Freezing happens after all four properties exist, since the accessors index the
            ' collection.
            Me.CovPeriod.FreezeUnits = True
            Me.CovMinSendTime.FreezeUnits = True
            Me.DefaultValue.FreezeUnits = True
            Me.CovIncrement.FreezeUnits = True

            ' Trending properties are added last, after the BACnet and alarm properties.
            Me.InitializeTrendingProperties()

        End Sub

#End Region

#Region " Setup "

        ''' <summary>
        ''' Setup the resource function of new template object default values.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
			' Runs after base setup; only a unit still at NoUnits is replaced, so a unit already
			' chosen survives.
			MyBase.InternalSetupResource()

			'check if the object unit property is the default one
			If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
				' Translation gives Percent and Rotation gives DegreesAngular; any other type
				' leaves NoUnits, which is still saved.
				Select Case Me.OutputObjectType.Value
					Case BacnetIPSunblindOutputObjectType.Translation
						Me.ObjectUnit.Value = EngineeringUnits.Percent

					Case BacnetIPSunblindOutputObjectType.Rotation
						Me.ObjectUnit.Value = EngineeringUnits.DegreesAngular
				End Select

                ' Saves the unit even when the Select matched no case.
                Me.ObjectUnit.Save()
			End If

		End Sub

#End Region

#Region " Private Methods "

		''' <summary>
		''' Handle the changed property if wished or not.
		''' </summary>
		Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean

			'Do not handle the change, due to manual change
			If Me.m_ManualChange Then Return False

			'Do not handle the change, due to no change
			If (Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then Return False

			'Handle the change
			Return True
		End Function

#End Region

#Region " Value Changed "

		''' <summary>
		''' Operates changes if some are required.
		''' </summary>
		''' <param name="e">Provides data for the <see cref="Braretix.Shared.Properties.PropertyValueChangedEventArgs" /> event</param>
		Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
			' Base handling runs first, before the format is mirrored into ObjectUnit.
			MyBase.OnPropertyChanged(e)

			'handle format change for unit linked with caption, unit and format ComboBoxes
			If e.PropertyName = NameOf(Me.ResourceFormat) AndAlso Me.m_ManualChange = False Then
				' Set before writing ObjectUnit so the resulting ObjectUnit change is rejected by
				' ShouldHandleChange instead of rebuilding ResourceFormat again.
				Me.m_ManualChange = True

				Try
					' Formats that are not EngineeringUnitsFormat, and a cleared format, leave
					' ObjectUnit untouched.
					If e.NewValue IsNot Nothing AndAlso TypeOf e.NewValue Is EngineeringUnitsFormat Then
						Dim unitFormat As EngineeringUnitsFormat = CType(e.NewValue, EngineeringUnitsFormat)
                        ' Only unit ids up to 255 are copied into ObjectUnit; a larger id leaves
                        ' the unit and its dependents as they were.
                        If unitFormat.Units.Id <= 255 Then
                            'engineering units
                            Me.ObjectUnit.Value = unitFormat.Units.Id
                            Me.ObjectUnit.Save()
                            ' Called here directly because the ObjectUnit branch in
                            ' OnResourcePropertyChanged is skipped while m_ManualChange is True.
                            Me.UpdateConfigurationUnitsAndRanges()
                        End If
                    End If

                Finally
                    ' Reset in Finally so a failing assignment or Save cannot leave later changes
                    ' ignored.
                    Me.m_ManualChange = False
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Operates changes if some are required.
        ''' </summary>
        ''' <param name="e">Provides data for the <see cref="Braretix.Shared.Properties.PropertyValueChangedEventArgs" /> event</param>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
			' The alarm relinking below runs before ShouldHandleChange, so it happens even during
			' a manual change.
			MyBase.OnResourcePropertyChanged(e)

			'Change parent for Alarm property
			If e.RootEvent.Property Is Me.AlarmProperty AndAlso _
			Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then

				' Detaches the replaced alarm so it no longer points at this resource.
				If e.RootEvent.OldValue IsNot Nothing Then
                    DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
				End If

				If e.RootEvent.NewValue IsNot Nothing Then
                    ' Attaches the new alarm so its owner is this resource, as in
                    ' InitializeProperties.
                    DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
				End If

			End If

			' Skips changes made while m_ManualChange is set and changes whose old and new values
			' are equal.
			If Me.ShouldHandleChange(e) = True Then
				Select Case True

					' A new output type resets ObjectUnit to that type's unit.
					Case e.RootEvent.Property Is Me.OutputObjectType
						Me.OnOutputObjectTypePropertyChanged()

					Case e.RootEvent.Property Is Me.ObjectUnit
						'Change format with unit
						If Me.ShouldAutoUpdateProperties Then
                            ' NoUnits clears the format; any other unit builds a format from
                            ' UnitsManager's Unit for that value.
                            If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                                Me.ResourceFormat = Nothing
                            Else
                                Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
                            End If
                        End If

                        ' Runs even when auto-update is off, so dependent units always follow
                        ' ObjectUnit.
                        Me.UpdateConfigurationUnitsAndRanges()

				End Select

			End If

		End Sub

        ''' <summary>
        ''' Occurs when the output object type property changed
        ''' </summary>
        Protected Overridable Sub OnOutputObjectTypePropertyChanged()
            Select Me.OutputObjectType.Value
                ' Unlike InternalSetupResource, this overwrites any unit the user picked and does
                ' not Save; other types keep the current unit.
                Case BacnetIPSunblindOutputObjectType.Translation
                    Me.ObjectUnit.Value = EngineeringUnits.Percent

                Case BacnetIPSunblindOutputObjectType.Rotation
                    Me.ObjectUnit.Value = EngineeringUnits.DegreesAngular
            End Select

        End Sub

		#End Region

#Region " Properties Tables "

		''' <summary>
		''' Indicates if the object needs a Priority Table or not.
		''' </summary>
		Public Overrides Function HasPriorityTable() As Boolean
            ' Always True for this output object.
            Return True
        End Function

#End Region

#Region " Units and Ranges "

        ''' <summary>
        ''' Returns the object unit if it is different than NoUnits
        ''' </summary>
        Private Function GetObjectUnit() As Unit
            ' Returns Nothing for NoUnits, and SetBaseUnits receives that Nothing.
            Dim unit As Unit = Nothing
            If Me.ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                unit = UnitsManager.GetUnit(Me.ObjectUnit.Value)
            End If

            Return unit
        End Function

        ''' <summary>
        ''' Updates precise Units and range for object properties with units
        ''' </summary>
        Private Sub UpdateConfigurationUnitsAndRanges()
            'Update Property[ObjectUnit]
            Me.UpdateDefaultValueUnitAndRange()

            'Update Alarm
            Me.UpdateAlarmUnitAndRange()

        End Sub

        ''' <summary>
        ''' Updates precise Units and range for Property[DefaultValue]
        ''' </summary>
        Private Sub UpdateDefaultValueUnitAndRange()
            ' Both properties take the object's unit, or Nothing when ObjectUnit is NoUnits.
            Me.DefaultValue.SetBaseUnits(Me.GetObjectUnit)
            Me.CovIncrement.SetBaseUnits(Me.GetObjectUnit)
        End Sub

        ''' <summary>
        ''' Updates precise Units and range for Alarm.
        ''' </summary>
        Private Sub UpdateAlarmUnitAndRange()
            ' DirectCast of Nothing gives Nothing, so an unassigned alarm is skipped by the check
            ' below.
            Dim analogAlarm As BacnetIPAnalogAlarm = DirectCast(Me.AlarmProperty.Value, BacnetIPAnalogAlarm)
            If analogAlarm Is Nothing Then Return
            ' High limit, low limit and dead band all share the object's unit.
            analogAlarm.HighLimit.SetBaseUnits(Me.GetObjectUnit)
            analogAlarm.LowLimit.SetBaseUnits(Me.GetObjectUnit)
            analogAlarm.DeadBand.SetBaseUnits(Me.GetObjectUnit)
        End Sub

#End Region

#Region " Module "

		''' <summary>
		''' Returns the Module resource.
		''' </summary>
		Public Function GetModuleResource() As BacnetIPLightAndSunblindModuleResource
			' The module is reached only through the output resource; without that relation the
			' result is Nothing.
			Dim outputResource As BacnetIPSunblindOutputResource = Me.GetOutputResource()
			If outputResource IsNot Nothing Then
				' Only the first relation to a module is used if several exist.
				Dim moduleRelation As ResourceRelationship = outputResource.GetRelationsAsTarget(GetType(BacnetIPLightAndSunblindModuleResource)).FirstOrDefault()

				If moduleRelation IsNot Nothing Then
					Return CType(moduleRelation.FromResource, BacnetIPLightAndSunblindModuleResource)
				End If
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Returns the Module number of the Module which is using the sunblind output resource.
        ''' If the block is not configured into the solution to be produced, it returns 0
		''' </summary>
		Public Function GetModuleNumber() As Integer
			Dim moduleResource As BacnetIPLightAndSunblindModuleResource = Me.GetModuleResource()
			If moduleResource IsNot Nothing Then
				' Converts the zero-based module index to a one-based number, e.g. index 2 gives
				' 3, leaving 0 to mean no module.
				Return moduleResource.Index + 1
			Else
                Return 0
			End If
		End Function

		#End Region

		#Region " Output Resource "

		''' <summary>
		''' Returns the sunblind output resource.
		''' </summary>
		Public Function GetOutputResource() As BacnetIPSunblindOutputResource
			' Takes the first relation in which this object is the target and a
			' BacnetIPSunblindOutputResource is the source; Nothing when none exists.
			Dim relation As ResourceRelationship = Me.GetRelationsAsTarget(GetType(BacnetIPSunblindOutputResource)).FirstOrDefault()

			If relation IsNot Nothing Then
				Return CType(relation.FromResource, BacnetIPSunblindOutputResource)
			End If

			Return Nothing
		End Function

#End Region

    End Class
End Namespace
