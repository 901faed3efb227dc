' Provides the abstract base for all registers: a name, a section, a visibility flag and the
' owning scene manager. Compile creates a parameter record named after the register's index, sets
' its type, lets the subclass fill it through InternalCompile, and then adds it to the output list
' for its section, subject to that section's maximum. GetRegisterType maps a register type value
' to the class that implements it. As a value holder, a register's ValueSelect is its compilation
' index, so it depends on the register being held by a scene manager.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Reports
Imports Braretix.Shared.Xml
Imports Braretix.Gpl.Model.Compilation

Namespace Configuration.Common
    ''' <summary>
    ''' Classe de base pour les registres.
    ''' </summary>
    Public MustInherit Class SmartVueRegister
        Implements ISmartVueEntity, ISmartVueValueHolder

        ''' <summary>
        ''' Subclasses return a new property object on each read, so the type cannot be changed
        ''' through it.
        ''' </summary>
        Public MustOverride ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
        Private m_Name As New GenericProperty(Of String)(Me, "Name", "New Value")
        ''' <summary>
        ''' Nothing until SetSceneManager is called; GetIndex then returns -1, while Remove and
        ''' NameAlreadyExist would dereference it.
        ''' </summary>
        Private m_SceneManager As SmartVueSceneManager
        Private m_IsVisibleToUser As Boolean = True
        Private m_Section As SmartVueRegisterSection
        Public MustOverride Sub WriteXml(writer As Xml.XmlWriter)

        Public ReadOnly Property SceneManager As SmartVueSceneManager
            Get
                Return Me.m_SceneManager
            End Get
        End Property

        Public ReadOnly Property IsDefaultRegister As Boolean
            Get
                ' Depends only on the section; it does not check that the register appears in the
                ' manager's default list.
                Return Me.m_Section = SmartVueRegisterSection.DefaultRegisters
            End Get
        End Property

#Region "IRegister"

        ''' <summary>
        ''' If True, the user can edit this register. If False, the register is only used
        ''' internaly.
        ''' </summary>
        ''' <value>True by default.</value>
        Public Property IsVisibleToUser As Boolean
            Get
                Return Me.m_IsVisibleToUser
            End Get
            Set(value As Boolean)
                Me.m_IsVisibleToUser = value
            End Set
        End Property

        Public Property Section As SmartVueRegisterSection
            Get
                Return Me.m_Section
            End Get
            Set(value As SmartVueRegisterSection)
                Me.m_Section = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Friend Sub SetSceneManager(manager As SmartVueSceneManager)
            Me.m_SceneManager = manager
        End Sub

        Public Property Name As GenericProperty(Of String) Implements ISmartVueEntity.Name
            Get
                Return Me.m_Name
            End Get
            Set(value As GenericProperty(Of String))
                Me.m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' Détruit l'<see cref="SmartVueRegister" />.
        ''' </summary>
        Public Sub Remove() Implements ISmartVueEntity.Remove
            Me.m_SceneManager.RemoveRegister(Me)
        End Sub

        ''' <summary>
		''' Verifies if the specified name does not already exist.
		''' </summary>
		''' <param name="name">The name to verify.</param>
		''' <returns>True if the name already exists.</returns>
        Public Function NameAlreadyExist(name As String) As Boolean Implements ISmartVueEntity.NameAlreadyExist
            ' A hidden register never reports a clash, whatever its name.
            If Not Me.m_IsVisibleToUser Then Return False
            For Each register As SmartVueRegister In Me.m_SceneManager.GetAllRegisters
                ' On tolère qu'un registre invisible ait le même nom qu'un registre visible.
                If register Is Me Then
                    Continue For
                End If
                ' Names are compared ignoring case with invariant rules, so "Delta" clashes with
                ' "DELTA".
                If register.IsVisibleToUser AndAlso String.Equals(register.Name.Value, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
		''' Compiles this register.
		''' </summary>
		''' <param name="output">The <see cref="SmartVueCompilationOutput" /> to which the compilation should output.</param>
        Friend Sub Compile(toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            ' The name uses the editing index (useCompilationIndex False), and that index is -1
            ' when no scene manager is set.
            Dim registerProperty = output.CreateRegisterParameters("Register #" & Me.GetIndex(False))
            registerProperty.Type = Me.Type.Value
            ' InternalCompile runs before the capacity check, so its errors are reported even when
            ' the section is full, and the record is filled even if it is then not added.
            InternalCompile(registerProperty, toResource, output)
            ' A section outside these four produces a filled record that is never added, and no
            ' error is reported.
            Select Case Me.Section
                Case SmartVueRegisterSection.DefaultRegisters
                    ' With a maximum of 8, the ninth register in the section gets the error and
                    ' its record is dropped.
                    If output.DefaultRegisters.Count >= output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.DefaultRegisters) Then
                        output.AddError("The maximum number of default registers has been reached (" & output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.DefaultRegisters) & ").", Compilation.ErrorSeverity.Critical, Me)
                    Else
                        output.DefaultRegisters.Add(registerProperty)
                    End If
                Case SmartVueRegisterSection.StandardRegisters
                    If output.StandardRegisters.Count >= output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.StandardRegisters) Then
                        output.AddError("The maximum number of standard registers has been reached (" & output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.StandardRegisters) & ").", Compilation.ErrorSeverity.Critical, Me)
                    Else
                        output.StandardRegisters.Add(registerProperty)
                    End If
                Case SmartVueRegisterSection.SharedRegisters
                    If output.SharedRegisters.Count >= output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.SharedRegisters) Then
                        output.AddError("The maximum number of shared registers has been reached (" & output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.SharedRegisters) & ").", Compilation.ErrorSeverity.Critical, Me)
                    Else
                        output.SharedRegisters.Add(registerProperty)
                    End If
                Case SmartVueRegisterSection.ConstantRegisters
                    If output.ConstantRegisters.Count >= output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.ConstantRegisters) Then
                        output.AddError("The maximum number of constant registers has been reached (" & output.GetMaximumNumberOfRegisters(SmartVueRegisterSection.ConstantRegisters) & ").", Compilation.ErrorSeverity.Critical, Me)
                    Else
                        output.ConstantRegisters.Add(registerProperty)
                    End If
            End Select


        End Sub

        ''' <summary>
        ''' The base version does nothing, so only Type is set on the record.
        ''' </summary>
        Protected Overridable Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)

        End Sub

        ''' <summary>
        ''' Any other type gives Nothing, so callers must check the result before using it.
        ''' </summary>
        Public Shared Function GetRegisterType(type As SmartVueRegisterType) As System.Type
            Select Case type
                Case SmartVueRegisterType.DateTime
                    Return GetType(SmartVueDateTimeRegister)
                Case SmartVueRegisterType.Delay
                    Return GetType(SmartVueDelayRegister)
                Case SmartVueRegisterType.Enumeration
                    Return GetType(SmartVueEnumRegister)
                Case SmartVueRegisterType.EnumValidityBitField
                    Return GetType(SmartVueValidityBitRegister)
                Case SmartVueRegisterType.Value
                    Return GetType(SmartVueValueRegister)
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region "IValueHolder"

        Public Function GetIndex(useCompilationIndex As Boolean) As Integer
            If Me.m_SceneManager Is Nothing Then Return -1
            ' Asks the manager for this register's position, using either the editing index or the
            ' compilation index; it is -1 when there is no manager.
            Return CInt(Me.m_SceneManager.GetRegisterIndex(Me, useCompilationIndex))
        End Function

        Public ReadOnly Property UseRegister As Boolean Implements ISmartVueValueHolder.UseRegister
            Get
                ' True for every register, since a register always holds its value itself.
                Return True
            End Get
        End Property

        Public ReadOnly Property ValueSelect As Integer Implements ISmartVueValueHolder.ValueSelect
            Get
                ' Ceci rend impossible la sauvegarde de SmartVueIcon si le SmartVueRegister n'est pas dans le SmartVueSceneManager,
                ' dans la collection des registres du type correspondant.
                ' Here we use the Write index of the register. 
                Return Me.GetIndex(True)
            End Get
        End Property

        Private Sub SetValueSelect(valueSelect As Integer) Implements ISmartVueValueHolder.SetValueSelect
            ' Always throws, because ValueSelect comes from the register's position in the manager
            ' and cannot be assigned.
            Throw New NotImplementedException("The register ValueSelect property cannot be changed.")
        End Sub

#End Region

        Public Overrides Function ToString() As String
            Return Me.m_Name.Value
        End Function
    End Class


End Namespace
