' Decides when the project's SmartSense configuration must be recompiled, runs the compiler,
' caches the result and pushes it into the project's common and module resources. Change detection
' has two steps: first the revision numbers of the providers are compared with a saved snapshot,
' and only if those differ is a CRC32 over all providers' compilable text computed and compared
' with the CRC from the last compile. The compiler runs only when that CRC differs or a new output
' is forced. A nesting counter lets callers suspend compilation, and while it is suspended the
' cached output is returned.
Imports System.Text
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense.Compilation
    Public Class SmartSenseConfigurationCompilationManager
        Private m_Project As Project
        Private m_Compiler As SmartSenseConfigurationCompiler
        Private m_CompilationOutput As SmartSenseConfigurationCompilationOutput
        ''' <summary>
        ''' CRC of the compilable data that the cached output was built from; it is only compared
        ''' while m_CompilationOutput is set.
        ''' </summary>
        Private m_CompilationOutputCompilableDataCrc As UInt32
        ''' <summary>
        ''' Maps each provider to the revision number seen at the last compile or at the last check
        ''' that found no real change; all access is guarded by SyncLock on this dictionary.
        ''' </summary>
        Private m_CompilationConfigurationRevisionNumbers As Dictionary(Of ISmartSenseCompilableCrcDataProvider, UInt32)
        ''' <summary>
        ''' Nesting depth of SuspendCompilation calls; compilation counts as suspended while this is
        ''' above zero.
        ''' </summary>
        Private m_CompilationSuspended As Integer

        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        Public ReadOnly Property Compiler As SmartSenseConfigurationCompiler
            Get
                Return m_Compiler
            End Get
        End Property

        Public ReadOnly Property CompilationSuspended As Boolean
            Get
                Return m_CompilationSuspended > 0
            End Get
        End Property

        Public ReadOnly Property CompilationOutputCompilableDataCrc As UInt32
            Get
                Return (m_CompilationOutputCompilableDataCrc)
            End Get
        End Property

        Public Event CompilationOutputChanged(sender As Object, e As EventArgs)

        Public Sub New(project As Project)
            m_CompilationConfigurationRevisionNumbers = New Dictionary(Of ISmartSenseCompilableCrcDataProvider, UInt32)
            m_Project = project
            m_Compiler = New SmartSenseConfigurationCompiler(DirectCast(m_Project.DevicePlatform, IPPlatform))
        End Sub

        ''' <summary>
        ''' Concatenates each provider's compilable text, one line per provider, in the order the
        ''' resource manager returns them, encodes it as UTF-8 and hashes it with CRC32. Order is
        ''' part of the hashed input, so the same data in a different order gives a different CRC.
        ''' </summary>
        Public Function ComputeCompilableDataCrc() As UInt32
            Dim buff As New StringBuilder()

            For Each jsonDataProvider In Project.ResourceManager.GetResources(Of ISmartSenseCompilableCrcDataProvider)(True)
                buff.AppendLine(jsonDataProvider.GetCompilableCrcData())
            Next

            Dim strData As String = buff.ToString()
            Dim byteData() As Byte = System.Text.Encoding.UTF8.GetBytes(strData)
            Dim compiledDataCrc As New CRC32
            Return BinaryConverter.ToUInt32(compiledDataCrc.ComputeHash(byteData))
        End Function

        ''' <summary>
        ''' Unlike GetCompilationOutput, this reports a change as soon as any revision number
        ''' differs, even if the CRC would still match, and it never refreshes the snapshots.
        ''' </summary>
        Public Function HasConfigurationChanged() As Boolean
            If (m_CompilationOutput Is Nothing) Then
                Return True
            End If

            If (HasConfigurationRevisionChanged()) Then
                Return True
            End If

            Return m_CompilationOutputCompilableDataCrc <> Me.ComputeCompilableDataCrc()
        End Function

        ''' <summary>
        ''' A count mismatch or a missing key catches added or removed providers, and a revision
        ''' mismatch catches edits. Example: snapshot {A:4, B:2} with current A at revision 5
        ''' returns True at the second check.
        ''' </summary>
        Private Function HasConfigurationRevisionChanged() As Boolean
            Dim configurationDataProvider As List(Of ISmartSenseCompilableCrcDataProvider) = Project.ResourceManager.GetResources(Of ISmartSenseCompilableCrcDataProvider)(True)

            SyncLock (m_CompilationConfigurationRevisionNumbers)
                If (configurationDataProvider.Count <> m_CompilationConfigurationRevisionNumbers.Count) Then
                    Return True
                End If

                For Each jsonDataProvider In configurationDataProvider
                    Dim snapshot As UInt32
                    If (Not m_CompilationConfigurationRevisionNumbers.TryGetValue(jsonDataProvider, snapshot)) Then
                        Return True
                    End If

                    If (snapshot <> jsonDataProvider.ConfigurationRevisionNumber) Then
                        Return True
                    End If
                Next
            End SyncLock

            Return False
        End Function

        ''' <summary>
        ''' Clears first so that providers removed since the last snapshot do not stay in the
        ''' dictionary and upset the count comparison.
        ''' </summary>
        Private Sub TakeConfigurationRevisionSnapshots()
            SyncLock (m_CompilationConfigurationRevisionNumbers)
                m_CompilationConfigurationRevisionNumbers.Clear()

                For Each jsonDataProvider In Project.ResourceManager.GetResources(Of ISmartSenseCompilableCrcDataProvider)(True)
                    m_CompilationConfigurationRevisionNumbers.Add(jsonDataProvider, jsonDataProvider.ConfigurationRevisionNumber)
                Next
            End SyncLock
        End Sub

        Public Function CompileConfigurationIfNeeded() As SmartSenseConfigurationCompilationOutput
            Return InternalCompileConfiguration(False)
        End Function

        Public Function CompileConfiguration() As SmartSenseConfigurationCompilationOutput
            Return InternalCompileConfiguration(True)
        End Function

        ''' <summary>
        ''' Change is judged by reference: when GetCompilationOutput hands back the cached instance,
        ''' nothing is distributed and no event is raised.
        ''' </summary>
        Private Function InternalCompileConfiguration(forceNewOutput As Boolean) As SmartSenseConfigurationCompilationOutput
            Dim oldCompilationOutput As SmartSenseConfigurationCompilationOutput = m_CompilationOutput

            Dim newCompilationOutput As SmartSenseConfigurationCompilationOutput = Me.GetCompilationOutput(forceNewOutput)

            If (oldCompilationOutput IsNot newCompilationOutput) Then
                Me.OnCompilationOutputChanged(oldCompilationOutput, newCompilationOutput)
            End If
            Return newCompilationOutput
        End Function

        Private Sub OnCompilationOutputChanged(oldCompilationOutput As SmartSenseConfigurationCompilationOutput, newCompilationOutput As SmartSenseConfigurationCompilationOutput)
            ' Resources are updated before the event is raised, so handlers already see resources
            ' that have read the new output.
            Me.DistributeCompilationOutput(newCompilationOutput)
            RaiseEvent CompilationOutputChanged(Me, EventArgs.Empty)

        End Sub

        ''' <summary>
        ''' Only the first common resource found reads the output, followed by every module
        ''' resource.
        ''' </summary>
        Public Sub DistributeCompilationOutput(compilationOutput As SmartSenseConfigurationCompilationOutput)

            Dim resources As List(Of ISmartSenseResource) = Project.ResourceManager.GetResources(Of ISmartSenseResource)(True)


            Dim common As SmartSenseCommonResource = resources.OfType(Of SmartSenseCommonResource).FirstOrDefault()
            If (common IsNot Nothing) Then
                common.ReadFromCompilationOutput(compilationOutput)
            End If

            For Each [module] In resources.OfType(Of SmartSenseModuleResource)()
                [module].ReadFromCompilationOutput(compilationOutput)
            Next

        End Sub

        ''' <summary>
        ''' Checks run in this order: suspended returns the cache; not forced with unchanged
        ''' revisions returns the cache without hashing; an equal CRC refreshes the snapshots and
        ''' returns the cache; otherwise it compiles. A forced call compiles unless suspended. While
        ''' suspended, this returns Nothing if nothing has been compiled yet.
        ''' </summary>
        Public Function GetCompilationOutput(forceNew As Boolean) As SmartSenseConfigurationCompilationOutput

            If (Me.CompilationSuspended) Then Return m_CompilationOutput
            If (Not forceNew AndAlso m_CompilationOutput IsNot Nothing AndAlso Not HasConfigurationRevisionChanged()) Then Return m_CompilationOutput

            Dim compilationOutputCompilableDataCrc As UInt32 = ComputeCompilableDataCrc()
            If (Not forceNew AndAlso m_CompilationOutput IsNot Nothing AndAlso m_CompilationOutputCompilableDataCrc = compilationOutputCompilableDataCrc) Then
                ' Revision numbers moved but the content is the same, so the snapshots are
                ' refreshed and the next call can return at the cheaper revision check.
                Me.TakeConfigurationRevisionSnapshots()
                Return m_CompilationOutput
            End If

            m_CompilationOutput = Compiler.Compile(Project)
            ' The CRC computed before compiling is stored, so it describes the data that was read
            ' for this compile.
            m_CompilationOutputCompilableDataCrc = compilationOutputCompilableDataCrc
            Me.TakeConfigurationRevisionSnapshots()

            Return m_CompilationOutput
        End Function

        ''' <summary>
        ''' Calls nest; each one is paired with a ResumeCompilation call.
        ''' </summary>
        Public Sub SuspendCompilation()
            m_CompilationSuspended += 1
        End Sub

        Public Sub ResumeCompilation(performCompilation As Boolean)
            m_CompilationSuspended -= 1

            ' Only the outermost resume may compile, and it takes the if-needed path, so nothing
            ' is rebuilt when the data has not changed.
            If (m_CompilationSuspended = 0) Then
                If (performCompilation) Then
                    CompileConfigurationIfNeeded()
                End If
            End If
        End Sub
    End Class

End Namespace
