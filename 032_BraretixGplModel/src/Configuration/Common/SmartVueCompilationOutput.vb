' Collects what a compilation produces: the error list, scene parameters, a string table and four
' register lists. Errors decide the outcome, since the compilation counts as failed once one
' critical error is present. Strings go through CreateString, which can reuse an existing entry
' and enforces the length and count limits before a subclass builds the concrete object.
' Subclasses also supply scene and register parameter objects, and they may change the per-section
' register limits.
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Shared.Properties

Namespace Configuration.Common


    Public MustInherit Class SmartVueCompilationOutput

        Protected Sub New()
        End Sub


        ''' <summary>
        ''' Created eagerly, unlike the other lists, so Errors is never Nothing.
        ''' </summary>
        Private m_Errors As List(Of SmartVueCompilationError) = New List(Of SmartVueCompilationError)()

        Public ReadOnly Property Errors As List(Of SmartVueCompilationError)
            Get
                Return m_Errors
            End Get
        End Property

        Public ReadOnly Property CompilationFailed As Boolean
            Get
                ' Non-critical errors alone never fail the compilation.
                Return NumberOfFatalErrors > 0
            End Get
        End Property

        Public ReadOnly Property NumberOfFatalErrors As Integer
            Get
                ' Recounted on every read by walking the whole error list.
                Dim result As Integer

                For Each e In Me.Errors
                    If e.Fatal Then result += 1
                Next

                Return result
            End Get
        End Property


        Private m_Scenes As IList(Of ISmartVueSceneParameters)

        ''' <summary>
        ''' Created on first read; the same list is then returned and filled by callers. The other
        ''' lazy properties below follow the same pattern.
        ''' </summary>
        Public ReadOnly Property Scenes As IList(Of ISmartVueSceneParameters)
            Get
                If m_Scenes Is Nothing Then
                    m_Scenes = New List(Of ISmartVueSceneParameters)()
                End If

                Return m_Scenes
            End Get
        End Property


        Private m_Strings As List(Of ObjectProperty)

        Public ReadOnly Property Strings As List(Of ObjectProperty)
            Get
                If m_Strings Is Nothing Then
                    m_Strings = New List(Of ObjectProperty)()
                End If

                Return m_Strings
            End Get
        End Property


        Private m_DefaultRegisters As List(Of ISmartVueRegisterParameters)

        Public ReadOnly Property DefaultRegisters As IList(Of ISmartVueRegisterParameters)
            Get
                If m_DefaultRegisters Is Nothing Then
                    m_DefaultRegisters = New List(Of ISmartVueRegisterParameters)()
                End If

                Return m_DefaultRegisters
            End Get
        End Property


        Private m_StandardRegisters As List(Of ISmartVueRegisterParameters)

        Public ReadOnly Property StandardRegisters As IList(Of ISmartVueRegisterParameters)
            Get
                If m_StandardRegisters Is Nothing Then
                    m_StandardRegisters = New List(Of ISmartVueRegisterParameters)()
                End If

                Return m_StandardRegisters
            End Get
        End Property


        Private m_SharedRegisters As List(Of ISmartVueRegisterParameters)

        Public ReadOnly Property SharedRegisters As IList(Of ISmartVueRegisterParameters)
            Get
                If m_SharedRegisters Is Nothing Then
                    m_SharedRegisters = New List(Of ISmartVueRegisterParameters)()
                End If

                Return m_SharedRegisters
            End Get
        End Property

        Private m_ConstantRegisters As List(Of ISmartVueRegisterParameters)

        Public ReadOnly Property ConstantRegisters As IList(Of ISmartVueRegisterParameters)
            Get
                If m_ConstantRegisters Is Nothing Then
                    m_ConstantRegisters = New List(Of ISmartVueRegisterParameters)()
                End If

                Return m_ConstantRegisters
            End Get
        End Property


        Public Function AddError(ByVal errorMessage As String, ByVal severity As ErrorSeverity) As SmartVueCompilationError
            Return AddError(errorMessage, severity, Nothing)
        End Function

        ''' <summary>
        ''' Records the error and also returns it, so the caller can keep a reference.
        ''' </summary>
        Public Function AddError(ByVal errorMessage As String, ByVal severity As ErrorSeverity, ByVal entityInError As ISmartVueEntity) As SmartVueCompilationError
            Dim err As New SmartVueCompilationError(errorMessage, severity, entityInError)
            Me.Errors.Add(err)

            Return err
        End Function


        ''' <summary>
        ''' With allowMultiple, the string is always added. Otherwise the first stored entry with
        ''' equal text is returned. For example, with "Temp" stored, a request for "TEMP" returns
        ''' that entry when caseSensitive is False, but adds a new entry when True. Only a newly
        ''' added entry counts against the limits in AddNewString.
        ''' </summary>
        Public Function CreateString(ByVal str As String, ByVal caseSensitive As Boolean, ByVal allowMultiple As Boolean) As ObjectProperty
            If allowMultiple Then
                Return AddNewString(str)
            Else
                Dim obj As ObjectProperty = Nothing

                For Each s In Strings
                    Dim equal As Boolean
                    If caseSensitive Then
                        equal = Object.Equals(s.Value, str)
                    Else
                        ' The case-insensitive path converts each stored value with CStr, so
                        ' stored values must be convertible to strings.
                        equal = String.Equals(CStr(s.Value), str, StringComparison.InvariantCultureIgnoreCase)
                    End If

                    If equal Then
                        obj = s
                        Exit For
                    End If
                Next

                If obj IsNot Nothing Then
                    Return obj
                Else
                    Return AddNewString(str)
                End If
            End If

        End Function


        Protected Function AddNewString(str As String) As ObjectProperty
            ' Both checks run before InternalCreateString, so a rejected string leaves the table
            ' unchanged. A 17-character string or a 128th string throws ArgumentException, and a
            ' Nothing string raises NullReferenceException on Length.
            If str.Length > 16 Then Throw New ArgumentException(Convert.ToString("String """) & Convert.ToString(str) & Convert.ToString(""" exceeds the maximum string length of ") & Convert.ToString(16) & Convert.ToString("."))

            If Me.Strings.Count >= 127 Then Throw New ArgumentException(Convert.ToString("Adding a new string will exceed the maximum number of strings, which is ") & Convert.ToString(127) & Convert.ToString("."))

            Dim obj As ObjectProperty = InternalCreateString(str)

            Me.Strings.Add(obj)

            Return obj
        End Function

        Protected MustOverride Function InternalCreateString(ByVal str As String) As ObjectProperty
        Public MustOverride Function CreateSceneParameters(ByVal name As String) As ISmartVueSceneParameters
        Public MustOverride Function CreateRegisterParameters(ByVal name As String) As ISmartVueRegisterParameters

        ''' <summary>
        ''' Limits per section are 30 standard, 70 shared, 10 default and 10 constant, 120 in all,
        ''' and 0 for any other section. The register lists above do not check these limits
        ''' themselves.
        ''' </summary>
        Public Overridable Function GetMaximumNumberOfRegisters(ByVal section As SmartVueRegisterSection) As Integer
            Select Case section

                Case SmartVueRegisterSection.StandardRegisters
                    Return 30

                Case SmartVueRegisterSection.SharedRegisters
                    Return 70

                Case SmartVueRegisterSection.DefaultRegisters
                    Return 10

                Case SmartVueRegisterSection.ConstantRegisters
                    Return 10

                Case Else
                    Return 0
            End Select
        End Function
    End Class
End Namespace
