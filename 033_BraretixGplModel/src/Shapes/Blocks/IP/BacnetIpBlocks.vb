' Defines three serializable generic blocks: a PID loop, a timer and a network value, each a Block
' that also implements IGenericBlock. Each block builds its ports by name in a private
' CreatePorts. Both the default constructor and the deserialization constructor call it, and the
' read-only accessors fetch those ports back by the same strings. Inside CreatePorts, Number is
' made dependency-only and other ports list it as a dependency, many ports are hidden, and Output
' is marked primary. Clone builds a fresh instance through the default constructor before copying
' shape properties, and GetPrimeBlockType names the concrete block type each generic maps to.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Ports

Namespace Shapes.Blocks.IP

#Region "Generic"
	''' <summary>
	''' Generic PID loop block limited to the "IP.Bacnet" platform; its seventeen analog inputs and
	''' six analog outputs all depend on the Number input, and GetPrimeBlockType maps it to
	''' BacnetIPPidLoop.
	''' </summary>
	<Serializable(), Shapes.SinglePlatformRequirement("IP.Bacnet"), Shapes.ContextualHelp(552)> _
  Public Class GenericBacnetIPPidLoop : Inherits Block : Implements IGenericBlock

#Region "Basic"

		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "Generic Pid Loop"
			End Get
		End Property


		Protected Overrides Function InternalGetImage() As System.Drawing.Image
			' The picture comes from the base GetBlockImage under the "Pid" key; the other two
			' blocks use their own keys the same way.
			Return GetBlockImage("Pid")
		End Function


		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Generics
			End Get
		End Property

#End Region

#Region "Ports"

		''' <summary>
		''' Each port accessor indexes the collection by the exact name used in CreatePorts, so
		''' renaming a port means changing both places; the accessors are only meaningful after
		''' CreatePorts has run. Browsable(False) keeps them out of property grids.
		''' </summary>
		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property NumberInput() As InputPort
			Get
				Return InputPorts("Number")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property InputInput() As InputPort
			Get
				Return InputPorts("Input")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property SetpointInput() As InputPort
			Get
				Return InputPorts("Setpoint")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property FeedbackInput() As InputPort
			Get
				Return InputPorts("Feedback")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property ProportionalBandInput() As InputPort
			Get
				Return InputPorts("ProportionalBand")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property IntegralTimeInput() As InputPort
			Get
				Return InputPorts("IntegralTime")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property DerivativeTimeInput() As InputPort
			Get
				Return InputPorts("DerivativeTime")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property DeadbandInput() As InputPort
			Get
				Return InputPorts("Deadband")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property BiasInput() As InputPort
			Get
				Return InputPorts("Bias")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property RampTimeInput() As InputPort
			Get
				Return InputPorts("RampTime")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property SaturationTimeInput() As InputPort
			Get
				Return InputPorts("SaturationTime")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property EnabledInput() As InputPort
			Get
				Return InputPorts("Enabled")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property SaturationTimeHighLimitEnableInput() As InputPort
			Get
				Return InputPorts("SaturationTimeHighLimitEnable")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property SaturationTimeLowLimitEnableInput() As InputPort
			Get
				Return InputPorts("SaturationTimeLowLimitEnable")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property ActionInput() As InputPort
			Get
				Return InputPorts("Action")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property TriggerBroadcastInput() As InputPort
			Get
				Return InputPorts("TriggerBroadcast")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property TriggerTrendLogInput() As InputPort
			Get
				Return InputPorts("TriggerTrendLog")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property OutputOutput() As OutputPort
			Get
				Return OutputPorts("Output")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property SaturationStatusOutput() As OutputPort
			Get
				Return OutputPorts("SaturationStatus")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property OutOfServiceOutput() As OutputPort
			Get
				Return OutputPorts("OutOfService")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property FaultOutput() As OutputPort
			Get
				Return OutputPorts("Fault")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property OverriddenOutput() As OutputPort
			Get
				Return OutputPorts("Overridden")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property ReliabilityOutput() As OutputPort
			Get
				Return OutputPorts("Reliability")
			End Get
		End Property

#End Region

#Region "Constructors & Init"

		Public Sub New()
			' CreatePorts must run before the format assignments below, because OutputOutput and
			' the other accessors look their ports up by name.
			MyBase.New()
			CreatePorts()

			Width = 120
			' Output is shown as a percentage, the three status outputs as booleans, and
			' Reliability through the enumeration format registered under
			' "Bacnet.Standard.Reliability" in the shared GeneralEnumerationManager.
			OutputOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Percent)
			OutOfServiceOutput.Format = New BooleanFormat()
			FaultOutput.Format = New BooleanFormat()
			OverriddenOutput.Format = New BooleanFormat()
			ReliabilityOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
		End Sub

		''' <summary>
		''' Deserialization path: the base restores saved state from info, then CreatePorts rebuilds
		''' the same named ports; no width or formats are set here.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
			CreatePorts()
		End Sub


		''' <summary>
		''' Registers the ports in a fixed order; the accessors and the dependency wiring below rely
		''' on these exact strings. Every port is PortType.Analog, even ones such as Enabled, and
		''' Number alone gets the extra True argument.
		''' </summary>
		Private Sub CreatePorts()
			InputPorts.Add(New InputPort(Me, "Number", PortType.Analog, True))
			InputPorts.Add(New InputPort(Me, "Input", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Setpoint", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Feedback", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "ProportionalBand", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "IntegralTime", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "DerivativeTime", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Deadband", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Bias", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "RampTime", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "SaturationTime", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Action", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "SaturationTimeHighLimitEnable", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "SaturationTimeLowLimitEnable", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Enabled", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Analog))

			OutputPorts.Add(New OutputPort(Me, "Output", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "SaturationStatus", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "Overridden", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Analog))



			' Number is flagged dependency-only with an offset value of -1; CType throws if
			' Configuration is not an InputPortConfiguration.
			CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
			CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
			' Each other input lists Number as a dependency, one line per port, so an input added
			' to CreatePorts needs its own line here.
			InputInput.Configuration.InputDependencies.Add(NumberInput)
			SetpointInput.Configuration.InputDependencies.Add(NumberInput)
			FeedbackInput.Configuration.InputDependencies.Add(NumberInput)
			ProportionalBandInput.Configuration.InputDependencies.Add(NumberInput)
			IntegralTimeInput.Configuration.InputDependencies.Add(NumberInput)
			DerivativeTimeInput.Configuration.InputDependencies.Add(NumberInput)
			DeadbandInput.Configuration.InputDependencies.Add(NumberInput)
			BiasInput.Configuration.InputDependencies.Add(NumberInput)
			RampTimeInput.Configuration.InputDependencies.Add(NumberInput)
			SaturationTimeInput.Configuration.InputDependencies.Add(NumberInput)
			ActionInput.Configuration.InputDependencies.Add(NumberInput)
			SaturationTimeHighLimitEnableInput.Configuration.InputDependencies.Add(NumberInput)
			SaturationTimeLowLimitEnableInput.Configuration.InputDependencies.Add(NumberInput)
			EnabledInput.Configuration.InputDependencies.Add(NumberInput)
			TriggerBroadcastInput.Configuration.InputDependencies.Add(NumberInput)
			TriggerTrendLogInput.Configuration.InputDependencies.Add(NumberInput)


			' The loop runs after all six outputs have been added, so each of them depends on
			' Number; an output added after this loop would be left out.
			For Each p As OutputPort In OutputPorts
				p.Configuration.InputDependencies.Add(NumberInput)
			Next

			' Output is marked primary. Of the seventeen inputs only Number, Input, Setpoint,
			' Feedback and Enabled stay visible, and of the six outputs only Output; the tuning,
			' saturation, status and trigger ports are hidden.
			OutputOutput.SetIsPrimary(True)
			RampTimeInput.Visible = False
			BiasInput.Visible = False
			SaturationTimeInput.Visible = False
			DeadbandInput.Visible = False
			SaturationTimeInput.Visible = False
			ActionInput.Visible = False
			SaturationTimeHighLimitEnableInput.Visible = False
			SaturationTimeLowLimitEnableInput.Visible = False
			ProportionalBandInput.Visible = False
			IntegralTimeInput.Visible = False
			DerivativeTimeInput.Visible = False

			SaturationStatusOutput.Visible = False

			OutOfServiceOutput.Visible = False
			FaultOutput.Visible = False
			OverriddenOutput.Visible = False
			ReliabilityOutput.Visible = False


			TriggerBroadcastInput.Visible = False
			TriggerTrendLogInput.Visible = False


		End Sub

#End Region

#Region "Cloning"
		''' <summary>
		''' Going through the default constructor gives the copy its own ports and formats;
		''' CopyShapeProperties then transfers this shape's properties onto it.
		''' </summary>
		Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
			Dim s As New GenericBacnetIPPidLoop()
			CopyShapeProperties(s)

			Return s
		End Function
#End Region

#Region "Conversion"
		''' <summary>
		''' Conversion target: the concrete block type this generic stands for; being Overridable, a
		''' subclass may return a different type.
		''' </summary>
		Public Overridable Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType
			Return GetType(BacnetIPPidLoop)
		End Function

#End Region
	End Class

	''' <summary>
	''' Generic timer whose platform requirement is the broader "IP" string rather than "IP.Bacnet";
	''' its Number, Input, InitValue and Reset inputs feed a single Output, and it maps to
	''' BacnetIPTimer.
	''' </summary>
	<Serializable(), Shapes.SinglePlatformRequirement("IP"), Shapes.ContextualHelp(944)> _
  Public Class GenericBacnetIPTimer : Inherits Block : Implements IGenericBlock

#Region "Basic"

		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "Generic Timer"
			End Get
		End Property

		Protected Overrides Function InternalGetImage() As System.Drawing.Image
			Return GetBlockImage("Timer")
		End Function


		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Generics
			End Get
		End Property

#End Region

#Region "Ports"

		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property NumberInput() As InputPort
			Get
				Return InputPorts("Number")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property InputInput() As InputPort
			Get
				Return InputPorts("Input")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property ResetInput() As InputPort
			Get
				Return InputPorts("Reset")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property InitValueInput() As InputPort
			Get
				Return InputPorts("InitValue")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property OutputOutput() As OutputPort
			Get
				Return OutputPorts("Output")
			End Get
		End Property

#End Region

#Region "Constructors & Init"

		Public Sub New()
			MyBase.New()
			Width = 120
			CreatePorts()
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
			CreatePorts()
		End Sub


		Private Sub CreatePorts()
			' The extra integer argument does not follow the add order: Input gets 4, InitValue 2
			' and Reset 3, so reordering these lines does not change those values.
			InputPorts.Add(New InputPort(Me, "Number", PortType.Analog, True, 1))
			InputPorts.Add(New InputPort(Me, "Input", PortType.Analog, False, 4))
			InputPorts.Add(New InputPort(Me, "InitValue", PortType.Analog, False, 2))
			InputPorts.Add(New InputPort(Me, "Reset", PortType.Analog, False, 3))


			OutputPorts.Add(New OutputPort(Me, "Output", PortType.Analog))

			' Number and InitValue are both dependency-only, but only Number gets the -1 offset
			' value.
			CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
			CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
			CType(InitValueInput.Configuration, InputPortConfiguration).DependencyOnly = True



			' Input depends on Number only, while Reset depends on Number and also on InitValue.
			InputInput.Configuration.InputDependencies.Add(NumberInput)
			ResetInput.Configuration.InputDependencies.Add(NumberInput)
			ResetInput.Configuration.InputDependencies.Add(InitValueInput)


			' InitValue needs a DefaultValueInfo before its ConditionalLinkedPorts is used further
			' down; this one is built with no argument, unlike the Priority default in the network
			' value block.
			InitValueInput.DefaultValue = New DefaultValueInfo()


			' The single output depends on Number alone, so no loop over OutputPorts is needed
			' here.
			OutputOutput.Configuration.InputDependencies.Add(NumberInput)


			' Reset is registered as the port conditionally linked to InitValue's default value.
			InitValueInput.DefaultValue.ConditionalLinkedPorts.Add(ResetInput)

			' Only Number, Input and Output stay visible on the timer.
			ResetInput.Visible = False
			InitValueInput.Visible = False
		End Sub

#End Region

#Region "Cloning"

		Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
			' Same cloning pattern as the PID loop: a fresh instance with its own ports, then the
			' shape properties copied over.
			Dim s As New GenericBacnetIPTimer()
			CopyShapeProperties(s)

			Return s
		End Function

#End Region

#Region "Conversion"
		Public Overridable Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType
			' Maps this generic timer to the concrete BacnetIPTimer type.
			Return GetType(BacnetIPTimer)
		End Function

#End Region

	End Class


	''' <summary>
	''' Generic network value for "IP.Bacnet"; its Number input is created without the extra True
	''' argument the other two blocks pass, and the block maps to BacnetIPNetworkValue.
	''' </summary>
	<Serializable(), Shapes.SinglePlatformRequirement("IP.Bacnet"), Shapes.ContextualHelp(992)> _
  Public Class GenericBacnetIPNetworkValue : Inherits Block : Implements IGenericBlock

#Region "Basic"

		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return "Generic Network Value"
			End Get
		End Property


		Protected Overrides Function InternalGetImage() As System.Drawing.Image
			Return GetBlockImage("NetworkValue")
		End Function


		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Generics
			End Get
		End Property

#End Region

#Region "Ports"
		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property NumberInput() As InputPort
			Get
				Return InputPorts("Number")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property InputInput() As InputPort
			Get
				Return InputPorts("Input")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property PriorityInput() As InputPort
			Get
				Return InputPorts("Priority")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property TriggerInput() As InputPort
			Get
				Return InputPorts("Trigger")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property TriggerTrendLogInput() As InputPort
			Get
				Return InputPorts("TriggerTrendLog")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property OutputOutput() As OutputPort
			Get
				Return OutputPorts("Output")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property StatusOutput() As OutputPort
			Get
				Return OutputPorts("Status")
			End Get
		End Property


		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property UpdateOutput() As OutputPort
			Get
				Return OutputPorts("Update")
			End Get
		End Property

#End Region

#Region "Constructors & Init"

		Public Sub New()
			MyBase.New()
			' CreatePorts has to come before the Status and Update format assignments because
			' those accessors need the ports to exist. Status uses the
			' "Bacnet.Controllers.NetworkValueStatus" enumeration and Update a boolean format.
			CreatePorts()
			Width = 144
			StatusOutput.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.NetworkValueStatus")
			UpdateOutput.Format = New BooleanFormat()
		End Sub

		''' <summary>
		''' Deserialization rebuilds the ports only; width and formats are not set on this path.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
			CreatePorts()
		End Sub


		Private Sub CreatePorts()
			' Input, Trigger and TriggerTrendLog carry extra integer arguments of 2, 3 and 4,
			' while Number and Priority use the shorter constructor.
			InputPorts.Add(New InputPort(Me, "Number", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Input", PortType.Analog, False, 2))
			InputPorts.Add(New InputPort(Me, "Priority", PortType.Analog))
			InputPorts.Add(New InputPort(Me, "Trigger", PortType.Analog, False, 3))
			InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Analog, False, 4))
			OutputPorts.Add(New OutputPort(Me, "Output", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "Status", PortType.Analog))
			OutputPorts.Add(New OutputPort(Me, "Update", PortType.Analog))

			' Number and Priority are both dependency-only; only Number gets the -1 offset value.
			CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
			CType(PriorityInput.Configuration, InputPortConfiguration).DependencyOnly = True
			CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

			' Input depends on both Number and Priority, whereas Trigger and TriggerTrendLog
			' depend only on Number.
			InputInput.Configuration.InputDependencies.Add(NumberInput)
			InputInput.Configuration.InputDependencies.Add(PriorityInput)
			TriggerInput.Configuration.InputDependencies.Add(NumberInput)
			TriggerTrendLogInput.Configuration.InputDependencies.Add(NumberInput)


			' Priority defaults to 16 and ties that default conditionally to Input, the same
			' pattern the timer uses for InitValue and Reset.
			PriorityInput.DefaultValue = New DefaultValueInfo(16)
			PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(InputInput)

			' Runs after all three outputs exist, so Output, Status and Update each depend on
			' Number.
			For Each p As OutputPort In OutputPorts
				p.Configuration.InputDependencies.Add(NumberInput)
			Next

			OutputOutput.SetIsPrimary(True)

			' Every input except Number is hidden, and with Status and Update hidden, Output is
			' the only visible output.
			InputInput.Visible = False
			PriorityInput.Visible = False
			TriggerInput.Visible = False
			TriggerTrendLogInput.Visible = False

			StatusOutput.Visible = False
			UpdateOutput.Visible = False
		End Sub

#End Region

#Region "Cloning"
		Public Overrides Function Clone() As Shapes.Shape
			' The copy gets fresh ports and formats from the default constructor before
			' CopyShapeProperties fills in this shape's properties.
			Dim s As New GenericBacnetIPNetworkValue
			CopyShapeProperties(s)
			Return s
		End Function
#End Region

#Region "Conversion"

		Public Overridable Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType
			' Maps this generic network value to the concrete BacnetIPNetworkValue type.
			Return GetType(BacnetIPNetworkValue)
		End Function

#End Region
	End Class
#End Region


End Namespace
