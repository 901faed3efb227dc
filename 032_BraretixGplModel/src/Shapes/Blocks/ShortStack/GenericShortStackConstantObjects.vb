' Defines three ShortStack generic constant blocks (boolean, enum and numeric) on a shared
' abstract base that builds their ports and wires the dependencies between them. The base
' constructor runs first, setting width 132 and creating the ports. Each subclass constructor then
' overrides the width and may adjust the output port. Each subclass also supplies its name, an
' image key, a clone, and the concrete block type it maps to through GetPrimeBlockType.
#Region " Imports "

Imports Braretix.Gpl.Model.Formats
Imports Braretix.Gpl.Model.Shapes.Blocks

#End Region ' Imports

Namespace Shapes.Blocks.ShortStack

#Region " GenericShortStackBooleanConstant "

	<Serializable, SinglePlatformRequirement("ShortStack"), ContextualHelp(1090)>
	Public Class GenericShortStackBooleanConstant
		Inherits GenericShortStackConstantObject

		Public Overrides ReadOnly Property ProgrammaticName As String
			Get
				Return "Generic Boolean Constant"
			End Get
		End Property
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("GlobalConstantBoolean")
		End Function

		Public Sub New()
			MyBase.New()

			' This replaces the base width of 132, because MyBase.New has already run and set it.
			Me.Width = 156
			' The base creates this port as PortType.Numeric; only its Format is replaced here, so
			' the port type stays numeric.
			Me.OutputOutput.Format = New BooleanFormat()

		End Sub


		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

		End Sub

		Public Overrides Function Clone() As Shape
			Dim clonedShape As New GenericShortStackBooleanConstant()
			' The clone is built through the parameterless constructor, so its ports, width and
			' format come from there rather than from this instance; CopyShapeProperties then
			' copies shape properties across.
			CopyShapeProperties(clonedShape)

			Return clonedShape
		End Function

		Public Overrides Function GetPrimeBlockType() As Type
			' This pairs the generic block with its concrete ShortStack counterpart; each subclass
			' returns its own matching type.
			Return GetType(ShortStackBooleanConstant)
		End Function

	End Class

#End Region ' GenericShortStackBooleanConstant

#Region " GenericShortStackEnumConstant "

	<Serializable, SinglePlatformRequirement("ShortStack"), ContextualHelp(1091)>
	Public Class GenericShortStackEnumConstant
		Inherits GenericShortStackConstantObject

		Public Overrides ReadOnly Property ProgrammaticName As String
			Get
				Return "Generic Enum Constant"
			End Get
		End Property
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("GlobalConstantEnum")
		End Function

		Public Sub New()
			MyBase.New()

			' The enum and numeric constants keep the output format set by the base.
			Me.Width = 144

		End Sub


		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

		End Sub

		Public Overrides Function Clone() As Shape
			Dim clonedShape As New GenericShortStackEnumConstant()
			CopyShapeProperties(clonedShape)

			Return clonedShape
		End Function

		Public Overrides Function GetPrimeBlockType() As Type
			Return GetType(ShortStackEnumConstant)
		End Function

	End Class

#End Region ' GenericShortStackEnumConstant

#Region " GenericShortStackNumericConstant "

	<Serializable, SinglePlatformRequirement("ShortStack"), ContextualHelp(1092)>
	Public Class GenericShortStackNumericConstant
		Inherits GenericShortStackConstantObject

		Public Overrides ReadOnly Property ProgrammaticName As String
			Get
				Return "Generic Numeric Constant"
			End Get
		End Property
		Protected Overrides Function InternalGetImage() As Image
			Return Shape.GetBlockImage("GlobalConstantNumeric")
		End Function

		Public Sub New()
			MyBase.New()

			Me.Width = 156

		End Sub


		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

		End Sub

		Public Overrides Function Clone() As Shape
			Dim clonedShape As New GenericShortStackNumericConstant()
			CopyShapeProperties(clonedShape)

			Return clonedShape
		End Function

		Public Overrides Function GetPrimeBlockType() As Type
			Return GetType(ShortStackNumericConstant)
		End Function

	End Class

#End Region ' GenericShortStackNumericConstant

	<Serializable, SinglePlatformRequirement("ShortStack")>
	Public MustInherit Class GenericShortStackConstantObject
      Inherits Block
      Implements IGenericBlock

      Public Sub New()
         MyBase.New()

         Me.Width = 132
         CreatePorts()

      End Sub

		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)

			' The deserialization path also builds the ports, so the name-based accessors below
			' find them on both construction paths.
			CreatePorts()

		End Sub

		Private Sub CreatePorts()

			' The strings "Number", "Input" and "Output" are the keys that the accessor properties
			' look up, so renaming one here breaks its accessor.
			InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
			InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False))

			OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

			' Number is made dependency-only with an offset of -1, and the next two lines make
			' both Input and Output depend on it.
			CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
			CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

			' This step must run after the ports are added, because InputInput, NumberInput and
			' OutputOutput index the port collections by name.
			Me.InputInput.Configuration.InputDependencies.Add(Me.NumberInput)
			Me.OutputOutput.Configuration.InputDependencies.Add(Me.NumberInput)
		End Sub

		Public Overrides ReadOnly Property Category As BlockCategory
			Get
				Return Gpl.Model.Shapes.Blocks.BlockCategory.Generics
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property InputInput As InputPort
			Get
				' The collection entry is cast to InputPort, so a missing or differently typed
				' "Input" entry fails here.
				Return CType(InputPorts("Input"), InputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property NumberInput As InputPort
			Get
				Return CType(InputPorts("Number"), InputPort)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public ReadOnly Property OutputOutput As OutputPort
			Get
				Return CType(OutputPorts("Output"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' This is declared MustOverride so that each concrete constant supplies its own mapping
		''' for IGenericBlock.
		''' </summary>
		Public MustOverride Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType

	End Class

End Namespace
