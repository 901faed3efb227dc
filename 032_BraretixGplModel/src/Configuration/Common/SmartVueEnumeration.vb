' Defines a named enumeration: an ordered list of string members plus a start base, owned by a
' scene manager. Its position in the manager's Enumerations list is its Index, which enumeration
' registers save in order to refer to it. Compile appends the members to the output string table
' and records where they begin, and SmartVueEnumRegister reads that start index when it compiles.
' Members are saved in XML as one attribute joined by "¤".
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Namespace Configuration.Common
    Public Class SmartVueEnumeration
        Implements ISmartVueEntity

        ''' <summary>
        ''' Les membres de l'énumération.
        ''' </summary>
        Private m_Name As GenericProperty(Of String) = New GenericProperty(Of String)(Me, "Name", "New Enumeration")
        ''' <summary>
        ''' Member order sets each member's position in the compiled string table.
        ''' </summary>
        Private m_Members As List(Of String) = New List(Of String)
        Private m_SceneManager As SmartVueSceneManager
        ''' <summary>
        ''' Set only by Compile, and 0 until then.
        ''' </summary>
        Private m_StringTableStartIndex As Integer
        Private m_StartBase As New GenericProperty(Of Integer)(Me, "StartBase", 0)
        Public ReadOnly Property Members As List(Of String)
            Get
                Return Me.m_Members
            End Get
        End Property

        ''' <summary>
        ''' Retourne l'index de départ de(s) entrée(s) de l'énumération dans la table
        ''' des strings.
        ''' </summary>
        Public ReadOnly Property StringTableStartIndex As Integer
            Get
                Return Me.m_StringTableStartIndex
            End Get
        End Property

        ''' <summary>
        ''' The value is a list position, so it shifts when an earlier enumeration is removed; it is
        ''' -1 when there is no manager or the enumeration is not in the list.
        ''' </summary>
        Public Overridable ReadOnly Property Index As Integer
            Get
                If Me.m_SceneManager Is Nothing Then Return -1
                Return Me.m_SceneManager.Enumerations.IndexOf(Me)
            End Get
        End Property

        Public Property StartBase As GenericProperty(Of Integer)
            Get
                Return Me.m_StartBase
            End Get
            Set(value As GenericProperty(Of Integer))
                Me.m_StartBase = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(node As System.Xml.XmlNode)
            Me.New()
            Me.m_Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            Me.m_StartBase.Value = XmlTools.GetAttributeValue("startBase", node, 0)
            Dim membersAsString As String = XmlTools.GetAttributeValue("members", node, String.Empty)
            ' Empty entries are dropped, so an empty member does not survive a save and reload,
            ' and a member containing "¤" reloads as two members; "A¤¤B" gives A and B.
            Me.m_Members.AddRange(membersAsString.Split(New Char() {"¤"c}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

        Friend Sub SetSceneManager(manager As SmartVueSceneManager)
            Me.m_SceneManager = manager
        End Sub

        ''' <summary>
        ''' The scene manager holding this enumeration, as set by SetSceneManager.
        ''' </summary>
        Protected ReadOnly Property SceneManager As SmartVueSceneManager
            Get
                Return Me.m_SceneManager
            End Get
        End Property

        Public Property Name As GenericProperty(Of String) Implements ISmartVueEntity.Name
            Get
                Return Me.m_Name
            End Get
            Set(value As GenericProperty(Of String))
                Me.m_Name = value
            End Set
        End Property

        Public Sub Remove() Implements ISmartVueEntity.Remove
            Me.m_Members.Clear()
            ' Needs the scene manager to be set. Registers still linked keep their reference, but
            ' the enumeration's Index becomes -1, so their compilation reports an error.
            Me.m_SceneManager.Enumerations.Remove(Me)
        End Sub

        Public Function NameAlreadyExist(name As String) As Boolean Implements ISmartVueEntity.NameAlreadyExist
            Return Me.m_SceneManager.Enumerations.Find("Name.Value=""" & name & """") IsNot Nothing
        End Function

        Public Overridable Sub WriteXml(writer As System.Xml.XmlWriter)
            writer.WriteStartElement("Enumeration")
            writer.WriteAttributeString("name", Me.m_Name.Value)
            writer.WriteAttributeString("members", String.Join("¤", Me.m_Members.ToArray))
            writer.WriteAttributeString("startBase", Me.m_StartBase.Value)
            writer.WriteEndElement()
        End Sub

        Friend Sub Compile(toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            ' The string count is recorded before any member is added, so the first member lands
            ' at this index; it is recorded even when the empty-member error returns early.
            Me.m_StringTableStartIndex = output.Strings.Count
            If Me.Members.Count = 0 Then
                output.AddError("The enumeration must have at least one member.", Compilation.ErrorSeverity.Critical, Me)
                Return
            End If
            For Each member As String In Me.Members
                Try
                    ' A member that fails is reported and the loop goes on with the next one.
                    output.CreateString(member, True, True)
                Catch ex As Exception
                    output.AddError(ex.Message, Compilation.ErrorSeverity.Critical, Me)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' The members as they are compiled into the string table; a system enumeration prefixes its separators.
        ''' </summary>
        Public Overridable Function GetCompiledMembers(format As SmartVueStringFormat) As List(Of String)
            ' Returns a copy, so changes by the caller do not alter Members.
            Return New List(Of String)(Me.Members)
        End Function

        Public Overrides Function ToString() As String
            Return Me.m_Name.Value
        End Function

        Public Function GetRegisterNamesLinkedToEnumeration() As List(Of String)
            Dim result As New List(Of String)
            For Each register In Me.m_SceneManager.GetAllRegisters()
                ' Reads the field rather than EnumerationValue, so listing never links a default
                ' enumeration. Only registers visible to the user are counted, and the link is
                ' matched by reference.
                If TypeOf register Is SmartVueEnumRegister AndAlso register.IsVisibleToUser AndAlso CType(register, SmartVueEnumRegister).m_EnumerationValue.Value Is Me Then
                    result.Add(register.Name.Value)
                End If
            Next
            Return result

        End Function
    End Class

End Namespace
