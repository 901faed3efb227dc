' Appointment subclass whose subject text holds a value tied to an event agent. The owner
' identifier and key select an agent from Tool.RunTime.EventAgents, which supplies the editor,
' editor type and value type. The constructor hooks the editor so the appointment is marked edited
' once the editor leaves edit mode. Serialization adds only the owner identifier and key to the
' base data, and the deserialization constructor reports the rebuilt appointment to the
' application and marks it edited. SetValue turns a value into subject text, and Clone and
' GetNumericValue convert that text back through the agent's value type.
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Managers
Imports Braretix.Scheduler.UI.Utils
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports System.Runtime.Serialization


Namespace UI.Items


    <Serializable>
    Public Class DCAppointment
        Inherits Appointment


        ''' <summary>
        ''' GetObjectData does not write the editor, Edited or Stat. A deserialized appointment
        ''' therefore has no editor hook, Stat starts at NoError and its constructor sets Edited to
        ''' True.
        ''' </summary>
        <NonSerialized>
        Private WithEvents m_Editor As EmbeddableEditorBase
        Private m_OwnerIdentifier As Integer
        <NonSerialized>
        Private m_Edited As Boolean = False
        Private m_Key As String
        <NonSerialized>
        Private m_Stat As ItemStats = ItemStats.NoError
        Property Stat As ItemStats
            Get
                Return Me.m_Stat
            End Get
            Set(ByVal value As ItemStats)
                Me.m_Stat = value
            End Set
        End Property
        Overloads Property Subject As String
            Get
                Return MyBase.Subject
            End Get
            Set(ByVal value As String)
                MyBase.Subject = value
            End Set
        End Property
        Property OwnerIdentifierId As Integer
            Get
                Return m_OwnerIdentifier
            End Get
            Set(ByVal value As Integer)
                m_OwnerIdentifier = value
            End Set
        End Property
        Property Key As String
            Get
                Return Me.m_Key
            End Get
            Set(ByVal value As String)
                Me.m_Key = value
            End Set
        End Property

        Property Edited As Boolean
            Get
                Return Me.m_Edited
            End Get
            Protected Set(ByVal value As Boolean)
                Me.m_Edited = value
            End Set
        End Property


        Public ReadOnly Property EditorType As EditorType
            Get
                Return EventAgent.EditorType
            End Get

        End Property


        Public ReadOnly Property ValueType As Type
            Get
                Return EventAgent.GetValueType
            End Get
        End Property

        Public ReadOnly Property Editor As EmbeddableEditorBase
            Get


                Return EventAgent.Editor

            End Get
        End Property


        ''' <summary>
        ''' Nothing when the owner and key do not name a registered agent. EditorType, ValueType and
        ''' Editor all read through this property.
        ''' </summary>
        Public ReadOnly Property EventAgent As EventAgent


            Get
                If Not Braretix.Scheduler.Tool.RunTime.IsValidTypeKey(OwnerIdentifierId, Key) Then
                    Return Nothing
                End If
                Return (Braretix.Scheduler.Tool.RunTime.EventAgents(OwnerIdentifierId)(Key))

            End Get
        End Property


        Public Sub New(ownerIdentifier As Integer, key As String, startDate As Date, endDate As Date, value As Object)
            MyClass.New(ownerIdentifier, key, startDate, endDate)
            Me.SetValue(value)
        End Sub

        ''' <summary>
        ''' When the owner and key do not name a registered agent, the appointment is still built
        ''' but gets no editor hook.
        ''' </summary>
        Public Sub New(ownerIdentifier As Integer, key As String, startDate As Date, endDate As Date)
            MyBase.New(startDate, endDate)

            Me.Key = key
            Me.OwnerIdentifierId = ownerIdentifier

            If Not Braretix.Scheduler.Tool.RunTime.IsValidTypeKey(Me.OwnerIdentifierId, Me.Key) Then

                Exit Sub
            End If

            m_Editor = Braretix.Scheduler.Tool.RunTime.EventAgents(Me.OwnerIdentifierId)(Me.Key).Editor

            AddHandler m_Editor.AfterExitEditMode, AddressOf AfterExitEditMode


        End Sub


        ''' <summary>
        '''  Reconstructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)
            Me.m_OwnerIdentifier = CInt(info.GetValue("OwnerIdentifier", GetType(Integer)))
            Me.m_Key = CStr(info.GetValue("Key", GetType(String)))

            ' Called before m_Edited is set, so the application sees the appointment with Edited
            ' still False and with only the base data, owner and key restored.
            SchedulerApplication.Instance.OnAddingAppointmentBySeriliazation(Me)

            Me.m_Edited = True
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)

            MyBase.GetObjectData(info, context)
            ' These names must match the ones read in the deserialization constructor.
            info.AddValue("OwnerIdentifier", Me.m_OwnerIdentifier, GetType(Integer))
            info.AddValue("Key", Me.m_Key, GetType(String))
        End Sub


        ''' <summary>
        ''' Marks the appointment edited once the editor leaves edit mode. Nothing in this class
        ''' sets Edited back to False.
        ''' </summary>
        Private Sub AfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs) Handles m_Editor.AfterExitEditMode

            Me.Edited = True
            RemoveHandler m_Editor.AfterExitEditMode, AddressOf AfterExitEditMode

        End Sub

        Public Function Clone() As Object
            ' The subject text is parsed back into the agent's value type, and the new appointment
            ' turns it into text again through SetValue. Stat and Edited are not copied, so the
            ' clone starts with NoError and False.
            Dim item As Object = Braretix.Scheduler.Tool.Convert.ToValue(Braretix.Scheduler.Tool.Convert.EditorToModel(EventAgent.EditorType), Me.Subject, EventAgent.GetValueType)
            Return New DCAppointment(OwnerIdentifierId, Me.Key, Me.StartDateTime, Me.EndDateTime, item)

        End Function
        Public Sub SetValue(value As Object)


            ' Nothing and empty strings give an empty subject. Enum values show their display
            ' name, and any other value uses ToString.
            If value Is Nothing OrElse String.IsNullOrEmpty(CStr(value)) Then
                Subject = ""
            Else
                If value.GetType.IsEnum Then
                    Subject = Braretix.Scheduler.Tool.[Enum].GetEnumDisplayName(CType(value, [Enum]))
                Else
                    Subject = value.ToString


                End If

            End If


        End Sub

        ''' <summary>
        ''' With a registered agent the subject is converted to the agent's value type and then to
        ''' Double. Otherwise numeric text is read as Single, so "12.5" gives 12.5, and text that is
        ''' not numeric gives -1.
        ''' </summary>
        Public Function GetNumericValue() As Double
            If Braretix.Scheduler.Tool.RunTime.IsValidTypeKey(OwnerIdentifierId, Key) Then
                Return CDbl(Braretix.Scheduler.Tool.Convert.ToValue(Subject, Braretix.Scheduler.Tool.RunTime.EventAgents(OwnerIdentifierId)(Key).GetValueType))
            Else
                If IsNumeric(Subject) Then
                    Return Braretix.Scheduler.Tool.Convert.ToSingle(Subject)
                Else
                    Return -1
                End If



            End If

        End Function

    End Class

End Namespace
