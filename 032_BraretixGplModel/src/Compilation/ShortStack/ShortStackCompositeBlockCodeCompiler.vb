Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Compilation.ShortStack
    ''' <summary>
    ''' A composite block code compiler for the ShortStack platform.
    ''' </summary>
    Public Class ShortStackCompositeBlockCodeCompiler
        Inherits StackBased.StackBasedCompositeBlockCodeCompiler

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new <see cref="ShortStackCompositeBlockCodeCompiler"/>.
        ''' </summary>
        ''' <param name="platform">The <see cref="ShortStackPlatform"/> that will be used for the compilation.</param>
        Public Sub New(ByVal platform As ShortStackPlatform)
            MyBase.New(platform)

            ' Initialize runs after the base constructor, so the base class is set up before the
            ' registries are filled.
            Me.Initialize()
        End Sub


        Private Sub Initialize()
            Dim compilation As New ShortStackCompilation(Me)

            For Each keyValue In compilation.GetCompilationMethods()
                Me.RegisterCompilationMethod(keyValue.Key, keyValue.Value)
            Next keyValue

            For Each keyValue In compilation.GetConnectionVerificationMethods()
                Me.RegisterConnectionVerificationMethod(keyValue.Key, keyValue.Value)
            Next keyValue
        End Sub

#End Region


        Protected Overrides Function CreateStack() As StackBased.Stack
            Return New ShortStackStack(Me)
        End Function


        Public Overrides Function CreateInstruction(ByVal code As StackBased.InstructionCode, ByVal comment As String, ByVal ParamArray parameters() As StackBased.InstructionParameter) As StackBased.Instruction
            ' GetInstruction maps the platform-neutral code to a ShortStackInstruction; the
            ' DirectCast throws if it returns another type.
            Dim newInstruction As ShortStackInstruction = DirectCast(ShortStackCompilation.GetInstruction(code), ShortStackInstruction)

            newInstruction.Comment = comment

            ' A ParamArray argument is Nothing only when a caller passes Nothing explicitly; the
            ' instruction then gets no parameters.
            If (parameters IsNot Nothing) Then
                newInstruction.Parameters.AddRange(parameters)
            End If

            Return newInstruction
        End Function


        Public Overrides Function CreateBranchInstruction(ByVal branchCode As StackBased.InstructionCode, ByVal comment As String, ByVal destinationInstruction As StackBased.Instruction) As StackBased.Instruction
            Dim newInstruction As ShortStackInstruction = DirectCast(ShortStackCompilation.GetInstruction(branchCode), ShortStackInstruction)

            newInstruction.Comment = comment
            ' Stored as a ShortStackBranchParameter, so its 4-byte value is the destination's
            ' address at the time it is read, not when the branch is created.
            newInstruction.Parameters.Add(New ShortStackBranchParameter(destinationInstruction))

            Return newInstruction
        End Function


        Public Overrides Function CreateDataParameter(ByVal value As Double) As StackBased.LiteralParameter
            Return New ShortStackDataParameter(value)
        End Function


        ''' <summary>
        ''' Stack pointers are one byte, but ShortStackInstruction widens stack-management
        ''' parameters above 254 to three bytes, e.g. 300 is written as FF 2C 01.
        ''' </summary>
        Public Overrides Function CreateStackPointerParameter(ByVal value As Integer) As StackBased.LiteralParameter
            Return New StackBased.LiteralParameter(value, ShortStackInstruction.ShortStackStackPointerSize)
        End Function


        Public Overrides Function CreateCollectionIndexParameter(ByVal collection As System.Collections.IEnumerable, ByVal element As Object) As StackBased.CollectionIndexParameter
            Return New StackBased.CollectionIndexParameter(collection, element, ShortStackInstruction.ShortStackStackPointerSize)
        End Function


        Protected Overrides Function CreateCompositeBlockCodeCompiler() As StackBased.StackBasedCompositeBlockCodeCompiler
            ' Nested composite blocks each get a fresh compiler for the same platform.
            Return New ShortStackCompositeBlockCodeCompiler(CType(Me.Platform, ShortStackPlatform))
        End Function


        Protected Overrides Function CreateCompilationOutput(ByVal document As IDrawingDocument) As StackBased.StackBasedOutput
            ' Passes Nothing as the project compiler, unlike the project-level compiler, which
            ' passes itself.
            Return New ShortStackOutput(document, Nothing)
        End Function

    End Class
End Namespace
