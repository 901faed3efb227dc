' Holds an identifier name and a free-text description for model objects, and announces changes to
' both. Setting ProgramaticName runs ValidateValue, then raises ProgramaticNameChanging with the
' old and new values so a listener can veto the change. Only when nobody cancels does it store the
' value and raise PropertyChanged. Description has no checks of its own and only raises
' PropertyChanged. Subclasses override ValidateValue and the On... methods to tighten the rules or
' hook notifications, and the serialization constructor hands restoring state to
' SerializableObject.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization

Namespace Model
    ''' <summary>
    ''' DefaultProperty makes ProgramaticName the property a property grid selects first for this
    ''' type.
    ''' </summary>
    <Serializable, DefaultProperty("ProgramaticName")> _
    Public Class ProgramaticObject
        Inherits SerializableObject
        Implements INotifyPropertyChanged

        ' Fields
        <XmlElementName("ProgramaticName")> _
        Private m_ProgramName As String
        <XmlElementName("Description")> _
        Private m_Description As String

        ' Events
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event ProgramaticNameChanging As ProgramaticNameChangingEventHandler

        ' Methods
        Public Sub New()
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Protected Overridable Sub OnProgramaticNameChanging(ByVal e As ProgramaticNameCancelEventArgs)
            RaiseEvent ProgramaticNameChanging(Me, e)
        End Sub

        ''' <summary>
        ''' Rejects only Nothing and ""; overriding classes call this first and then add their own
        ''' rules.
        ''' </summary>
        Protected Overridable Sub ValidateValue(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                Throw New ArgumentException("Programatic name cannot be empty")
            End If
        End Sub


        ' Properties
        Public Overridable Property ProgramaticName() As String
            Get
                Return Me.m_ProgramName
            End Get
            Set(ByVal value As String)
                ' VB string comparison treats Nothing and "" as equal, so assigning "" or Nothing
                ' to a name that was never set is skipped entirely and never reaches
                ' ValidateValue; an unchanged value raises no events.
                If (Me.m_ProgramName <> value) Then
                    ' Validation runs before the Changing event, so listeners only ever see names
                    ' that passed the checks.
                    Me.ValidateValue(value)
                    Dim e As New ProgramaticNameCancelEventArgs(Me.m_ProgramName, value)
                    Me.OnProgramaticNameChanging(e)
                    ' A cancelled change is dropped quietly: no exception is thrown, the old name
                    ' stays and PropertyChanged is not raised.
                    If Not e.Cancel Then
                        Me.m_ProgramName = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs("ProgramaticName"))
                    End If
                End If
            End Set
        End Property

        Public Overridable Property Description() As String
            Get
                Return Me.m_Description
            End Get
            Set(ByVal value As String)
                If (Me.m_Description <> value) Then
                    Me.m_Description = value
                    Me.OnPropertyChanged(New PropertyChangedEventArgs("Description"))
                End If
            End Set
        End Property
        ' Nested Types
        Public Delegate Sub ProgramaticNameChangingEventHandler(ByVal sender As Object, ByVal e As ProgramaticNameCancelEventArgs)


    End Class
End Namespace
