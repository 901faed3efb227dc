' Collects the result of compiling one drawing document for a stack-based target. This covers the
' init and code instruction lists, a growing byte stream that becomes the final byte code,
' intermediate-code text, summary lines, debug points and persistent value ports. A run calls
' BeginCompilation, appends instructions and bytes, then calls FinishCompilation, which freezes
' the stream into a byte array and disposes it. An output shared with a parent reuses the parent's
' init list, persistent ports, error list, start date and reverse-stack maximum, but keeps its own
' code list. Success is judged by CanSendOutputToDevice.
Imports System.IO
Imports System.Text
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.StackBased


    Public MustInherit Class StackBasedOutput
        Inherits CompilationOutput

        Private m_CodeInstructions As New List(Of Instruction)
        Private m_InitInstructions As New List(Of Instruction)
        ''' <summary>
        ''' Maps each composite block to its own output; it is cleared at the start of every run,
        ''' shared or not.
        ''' </summary>
        Private m_CompositeBlockOutputs As New Dictionary(Of CompositeBlock, StackBasedOutput)
        Private m_PersistentValuePorts As New List(Of IOutputPort)
        Private m_IsDisposed As Boolean
        Private m_Summary As New List(Of String)
        ''' <summary>
        ''' Exists only between BeginCompilation and FinishCompilation, which disposes it after
        ''' copying its bytes into m_ByteCodeResult.
        ''' </summary>
        Private m_ByteCodeDuringCompilation As MemoryStream
        Private m_ByteCodeResult As Byte()
        Private m_IntermediateCodeBuilder As New StringBuilder()
        Private m_Document As IDrawingDocument
        Private m_DebugPoints As New Dictionary(Of IOutputPort, DebugPoint)()
        Private m_RequiresStartup As Boolean
        Private m_RamUsage As Integer
        ''' <summary>
        ''' Running maximum that only ever grows through AjustNumberOfTemporaryValuesOnReverseStack;
        ''' a shared output starts from its parent's value.
        ''' </summary>
        Private m_MaximumTemporaryValuesOnReverseStack As Integer
        ''' <summary>
        ''' Set by ShareWithOutput and never reset in this class. While it is True, BeginCompilation
        ''' keeps the init instructions and persistent ports, because those lists belong to the
        ''' parent.
        ''' </summary>
        Private m_IsShared As Boolean

#Region "Properties"

        Public MustOverride ReadOnly Property TotalCodeSize As Integer

        Public MustOverride Sub AddDebugPoint(output As IOutputPort)

        Public ReadOnly Property CodeInstructions As List(Of Instruction)
            Get
                Return m_CodeInstructions
            End Get
        End Property

        Public ReadOnly Property InitInstructions As List(Of Instruction)
            Get
                Return m_InitInstructions
            End Get
        End Property

        Public ReadOnly Property FirstCodeInstruction As Instruction
            Get
                ' Returns Nothing when no code instruction has been added yet.
                If m_CodeInstructions.Count > 0 Then
                    Return m_CodeInstructions(0)
                End If

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LastCodeInstruction As Instruction
            Get
                ' Scans backward past entries flagged IntermediateLanguageOnly. The result is
                ' Nothing when the list is empty or holds only such entries.
                For i = m_CodeInstructions.Count - 1 To 0 Step -1
                    If Not m_CodeInstructions(i).IntermediateLanguageOnly Then
                        Return m_CodeInstructions(i)
                    End If
                Next

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IntermediateCode As StringBuilder
            Get
                Return m_IntermediateCodeBuilder
            End Get
        End Property

        Public ReadOnly Property CompositeBlockOutputs As Dictionary(Of CompositeBlock, StackBasedOutput)
            Get
                Return m_CompositeBlockOutputs
            End Get
        End Property

        Public ReadOnly Property ByteCode As Byte()
            Get
                Return m_ByteCodeResult
            End Get
        End Property

        ''' <summary>
        ''' Nothing before the first BeginCompilation, and already disposed once FinishCompilation
        ''' has run.
        ''' </summary>
        Public ReadOnly Property ByteCodeDuringCompilation As MemoryStream
            Get
                Return Me.m_ByteCodeDuringCompilation
            End Get
        End Property

        Public ReadOnly Property PersistentValuePorts As List(Of IOutputPort)
            Get
                Return m_PersistentValuePorts
            End Get
        End Property

        Public ReadOnly Property Summary As List(Of String)
            Get
                Return m_Summary
            End Get
        End Property

        Public ReadOnly Property Document As IDrawingDocument
            Get
                Return Me.m_Document
            End Get
        End Property

        Public ReadOnly Property DebugPoints As Dictionary(Of IOutputPort, DebugPoint)
            Get
                Return m_DebugPoints
            End Get
        End Property

        Public Property RequiresStartup As Boolean
            Get
                Return m_RequiresStartup
            End Get
            Set(ByVal value As Boolean)
                m_RequiresStartup = value
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' For a shared output, InitInstructions is the parent's list, so parent init
                ' instructions make this output non-empty.
                Return InitInstructions.Count = 0 AndAlso CodeInstructions.Count = 0
            End Get
        End Property

#End Region

#Region "CompilationOutput methods"

        Public Overrides ReadOnly Property CompilationSucceeded As Boolean
            Get
                Return Me.CanSendOutputToDevice
            End Get
        End Property

        Public Overrides ReadOnly Property RamUsage As Integer
            Get
                Return m_RamUsage
            End Get
        End Property

        Public Overrides ReadOnly Property CodeSize As Integer
            Get
                ' Stays 0 from BeginCompilation until FinishCompilation produces the array.
                If Me.m_ByteCodeResult Is Nothing Then
                    Return 0
                End If

                Return Me.m_ByteCodeResult.Length
            End Get
        End Property

        Public ReadOnly Property MaximumTemporaryValuesOnReverseStack As Integer
            Get
                Return m_MaximumTemporaryValuesOnReverseStack
            End Get
        End Property

#End Region

#Region "Events"

        Public Event CodeInstructionAdded(sender As Object, e As Instruction)

#End Region

#Region "Constructor/destructor"

        Protected Sub New(ByVal document As IDrawingDocument, projectCompiler As IProjectCompiler)

            MyBase.New(projectCompiler)

            Me.m_Document = document

        End Sub

#End Region

#Region "Methods"

        Public Overrides Sub BeginCompilation()

            ' A shared output must not clear lists it borrowed from its parent, nor rerun the base
            ' start logic.
            If Not m_IsShared Then
                MyBase.BeginCompilation()
                m_PersistentValuePorts.Clear()
                m_InitInstructions.Clear()
            End If

            ' Per-run state is reset whether or not the output is shared, so each compile of a
            ' composite block starts with empty code.
            m_CodeInstructions.Clear()

            m_CompositeBlockOutputs.Clear()

            m_IntermediateCodeBuilder.Clear()
            m_Summary.Clear()

            ' A new stream per run; the previous one was disposed by FinishCompilation.
            m_ByteCodeDuringCompilation = New MemoryStream()

            m_ByteCodeResult = Nothing

        End Sub

        Public Overrides Sub FinishCompilation()

            ' Trims the buffer to the written length before copying the bytes out. After the
            ' Dispose below, any append fails until the next BeginCompilation creates a new
            ' stream.
            Me.m_ByteCodeDuringCompilation.Capacity = CType(Me.m_ByteCodeDuringCompilation.Length, Integer)
            Me.m_ByteCodeResult = Me.m_ByteCodeDuringCompilation.ToArray()

            Me.m_ByteCodeDuringCompilation.Dispose()

            MyBase.FinishCompilation()

        End Sub

        ''' <summary>
        ''' Prints intermediate code to a StringBuilder. Use IntermediateCodeToString method to
        ''' get code as string.
        ''' </summary>
        ''' <param name="text"></param>
        ''' <remarks></remarks>
        Public Sub AppendIntermediateCode(text As String)

            m_IntermediateCodeBuilder.Append(text)

        End Sub

        Public Sub AppendIntermediateCodeLine()

            m_IntermediateCodeBuilder.AppendLine()

        End Sub

        Public Sub AppendIntermediateCodeLine(text As String)

            m_IntermediateCodeBuilder.AppendLine(text)

        End Sub

        ''' <summary>
        ''' Appends a byte code value to the content of the
        ''' expected output.
        ''' </summary>
        ''' <param name="value">The value.</param>
        Public Sub AppendByteCodeValue(value As Byte)

            ' Appends land at the stream's end, because InsertByteCodeValues always seeks back
            ' there after patching.
            Me.m_ByteCodeDuringCompilation.WriteByte(value)

        End Sub

        ''' <summary>
        ''' Appends a byte code values to the content of the
        ''' expected output.
        ''' </summary>
        ''' <param name="values">The values.</param>
        Public Sub AppendByteCodeValues(values As Byte())

            Me.m_ByteCodeDuringCompilation.Write(values, 0, values.Length)

        End Sub

        Public Sub AppendByteValues(values As Byte(), offset As Integer, count As Integer)

            Me.m_ByteCodeDuringCompilation.Write(values, offset, count)

        End Sub

        ''' <summary>
        ''' Insert byte code values in the middle of already written data. Make sure that enough bytes have been already written.
        ''' </summary>
        ''' <param name="index">Starting index of bytes. First byte have index "0".</param>
        ''' <param name="values">The values.</param>
        Public Sub InsertByteCodeValues(index As Integer, values As Byte())

            ' Bytes overwrite existing data in place and nothing is shifted. With 10 bytes
            ' written, inserting 2 bytes at index 4 replaces bytes 4 and 5, and the length stays
            ' 10. Writing past the end extends the stream. Seeking back to the end keeps later
            ' appends after the last byte.
            Me.m_ByteCodeDuringCompilation.Seek(index, SeekOrigin.Begin)
            Me.m_ByteCodeDuringCompilation.Write(values, 0, values.Length)
            Me.m_ByteCodeDuringCompilation.Seek(0, SeekOrigin.End)

        End Sub

        Public Function ContainsDebugPoint(output As IOutputPort) As Boolean
            Return m_DebugPoints.ContainsKey(output)
        End Function

        ''' <summary>
        ''' Tags are compared by reference with Is, only the requested list is searched, and the
        ''' first match is returned.
        ''' </summary>
        Public Function GetInstructionFromTag(tag As Object, isInit As Boolean) As Object

            If isInit Then
                For Each item In InitInstructions
                    If item.Tag Is tag Then
                        Return item
                    End If
                Next
            Else
                For Each item In CodeInstructions
                    If item.Tag Is tag Then
                        Return item
                    End If
                Next
            End If

            Return Nothing

        End Function

        Public Overrides Sub SetRamUsage(size As Integer)

            Me.m_RamUsage = size

        End Sub

        Public Overrides Sub AddError(block As Block,
                                      link As Link,
                                      port As IPort,
                                      document As IDrawingDocument,
                                      message As String,
                                      severity As ErrorSeverity)

            ' Errors are recorded in the Errors list rather than thrown. When the output is
            ' shared, that list is the one passed to SetErrorList from the parent.
            Dim compError As New CompilationError()

            compError.Block = block
            compError.Link = link
            compError.Port = port
            compError.Document = document
            compError.Message = message
            compError.Severity = severity

            Errors.Add(compError)

        End Sub

        Public Sub ShareWithOutput(output As StackBasedOutput)

            ' Setting the flag means later BeginCompilation calls leave the borrowed lists intact.
            m_IsShared = True

            SetCompilationStartDate(output.CompilationStartDate)

            ' Assigns the parent's list objects themselves, so ports and init instructions added
            ' here go straight into the parent's lists.
            m_PersistentValuePorts = output.PersistentValuePorts
            m_InitInstructions = output.InitInstructions
            SetErrorList(output.Errors)

            ' Starts from the parent's current maximum, read directly from the parent's private
            ' field.
            Me.m_MaximumTemporaryValuesOnReverseStack = output.m_MaximumTemporaryValuesOnReverseStack


        End Sub

        Public Sub AjustNumberOfTemporaryValuesOnReverseStack(currentMaximum As Integer)

            ' Only raises the value. With a current maximum of 3, passing 5 sets it to 5, while
            ' passing 2 leaves it at 3.
            If currentMaximum > m_MaximumTemporaryValuesOnReverseStack Then
                m_MaximumTemporaryValuesOnReverseStack = currentMaximum
            End If

        End Sub

        Public Overrides Sub DumpToFolder(folder As String)

            ' The text file holds the intermediate code, then two newlines, then the summary lines
            ' joined by newlines.
            Dim text As String = m_IntermediateCodeBuilder.ToString()

            text += Environment.NewLine
            text += Environment.NewLine

            text += String.Join(Environment.NewLine, m_Summary.ToArray())

            System.IO.File.WriteAllText(Path.Combine(folder, "CompilationResults.txt"), text)
            ' ByteCode is set only by FinishCompilation, so this call belongs after it.
            System.IO.File.WriteAllBytes(Path.Combine(folder, "CompilationResults.bin"), ByteCode)

        End Sub

        Public Sub AddInstruction(instruction As Instruction, isInitialization As Boolean)

            If isInitialization Then
                AddInitInstruction(instruction)
            Else
                AddCodeInstruction(instruction)
            End If

        End Sub

        Public Sub AddCodeInstruction(instruction As Instruction)

            m_CodeInstructions.Add(instruction)
            ' Only code instructions raise CodeInstructionAdded; init instructions are added
            ' silently.
            RaiseEvent CodeInstructionAdded(Me, instruction)

        End Sub

        Public Sub AddInitInstruction(instruction As Instruction)

            m_InitInstructions.Add(instruction)

        End Sub

        Public Function GetAllInstructions() As List(Of Instruction)

            ' Builds a new list with init instructions first, then code instructions. Changing the
            ' returned list does not change this output's lists, but the instruction objects are
            ' the same.
            Dim list = New List(Of Instruction)
            list.AddRange(m_InitInstructions)
            list.AddRange(m_CodeInstructions)

            Return list

        End Function

#End Region

    End Class

End Namespace
