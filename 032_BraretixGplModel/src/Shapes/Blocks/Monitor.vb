' A block with one numeric input that shows the last value pushed into it and can put itself on
' the project's watch list under a variable name. SetMonitoredValue formats the value and stores
' both the display text and the caller's format. It raises a DisplayText property change only when
' either one differs, but raises MonitorValueReceived on every call. ClearMonitoredValue empties
' both. The watch variable name is kept unique among blocks: the setter checks the project's watch
' list, and moving the block into a new document clears a name that another monitor already owns.
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Documents
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

    <Serializable()>
    <System.ComponentModel.DefaultProperty("Description")>
    <ContextualHelp(178)>
    Public Class Monitor
        Inherits Block
        Implements IFormattedSingleInput

        Public Delegate Sub MonitorValueReceivedEventHandler(ByVal sender As Object, _
           ByVal e As MonitorValueReceivedEventArgs)

        ''' <summary>
        ''' Excluded from serialization, so a deserialized monitor shows no text until
        ''' SetMonitoredValue or ClearMonitoredValue runs.
        ''' </summary>
        <NonSerialized()>
        Private m_DisplayText As String

        <NonSerialized()>
        Private m_TextFormat As String

        <System.ComponentModel.Browsable(False)>
        Public Overrides Property Name As String
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Monitor"
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Logic
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property DisplayText As String Implements IFormattedSingleInput.DisplayText
            Get
                Return m_DisplayText
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Input As IInputPort Implements IFormattedSingleInput.Input
            Get
                ' Index 0 is the single port added by CreatePorts, which both constructors call.
                Return CType(InputPorts(0), IInputPort)
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Monitor")
        End Function

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property TextFormat As String Implements IFormattedSingleInput.TextFormat
            Get
                Return m_TextFormat
            End Get
        End Property

        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property WatchVariableNameProperty As StringProperty
            Get
                Return CType(Properties("WatchVariableName"), StringProperty)
            End Get
        End Property

        <System.ComponentModel.Description("The name of the variable to place in the watch list. Empty to not place in the watch list.")>
        <DCCategory("General_CategoryAttribute_Design")>
        <System.ComponentModel.DefaultValue("")>
        Public Property WatchVariableName As String
            Get
                Return CStr(WatchVariableNameProperty.Value)
            End Get
            Set(ByVal value As String)
                ' Trimming comes before the watch-list lookup, so the check and the stored value
                ' use the same form.
                value = value.Trim()

                ' Uniqueness is enforced only while the block belongs to a project; otherwise the
                ' else branch stores the name without any check.
                If Me.Project IsNot Nothing Then
                    Dim pointFromVariableName As WatchPoint = Me.Project.WatchList.GetPointFromVariableName(value)

                    ' The name is accepted when no watch point uses it, or when the point using it
                    ' is this monitor, so setting the same name again does not throw.
                    If pointFromVariableName Is Nothing OrElse pointFromVariableName.Monitor Is Me Then
                        WatchVariableNameProperty.Value = value

                        ' An empty name is stored but not registered with the watch list.
                        If Not String.IsNullOrEmpty(value) Then
                            Me.Project.WatchList.AddMonitorBlock(Me)
                        End If
                    Else
                        ' Throwing before assignment leaves the previous name in place.
                        Throw New ArgumentException("The variable name is already defined on another block.")
                    End If
                Else
                    WatchVariableNameProperty.Value = value
                End If
            End Set
        End Property

        Public Event MonitorValueReceived As MonitorValueReceivedEventHandler

        Public Sub New()
            CreatePorts()
            ' Only the parameterless constructor sets the width; the deserializing constructor
            ' leaves it to the base.
            Width = 96
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
        End Sub

        Protected Overrides Sub CreateProperties()
            Properties.Add(New StringProperty("WatchVariableName", String.Empty, String.Empty))
        End Sub


        Public Overrides Function Clone() As Shape
            Dim copy As Monitor = New Monitor()
            ' The copy starts as a fresh Monitor with its own input port, and shape properties are
            ' copied onto it.
            CopyShapeProperties(copy)
            Return copy
        End Function

        Public Sub SetMonitoredValue(ByVal value As Single, ByVal formattedValue As String)
            Dim newDisplayText As String = PortFormat.GetFormattedSingle(value)
            ' For example, two calls with value 2.5 and the same format raise PropertyChanged once
            ' but MonitorValueReceived twice.
            If Not m_DisplayText = newDisplayText _
                OrElse Not m_TextFormat = formattedValue Then
                ' The event args are built before the fields are overwritten, so they carry the
                ' old text as well as the new.
                Dim e As PropertyChangedEventArgs = New PropertyChangedEventArgs(Me, "DisplayText", m_DisplayText, newDisplayText)
                m_DisplayText = newDisplayText
                m_TextFormat = formattedValue
                OnPropertyChanged(e)
            End If

            OnMonitorValueReceived(New MonitorValueReceivedEventArgs(value, formattedValue))
        End Sub

        Public Sub ClearMonitoredValue()
            ' Unlike SetMonitoredValue, this raises PropertyChanged even when the text is already
            ' empty.
            Dim e As PropertyChangedEventArgs = New PropertyChangedEventArgs(Me, "DisplayText", m_DisplayText, String.Empty)

            m_DisplayText = String.Empty
            m_TextFormat = String.Empty

            OnPropertyChanged(e)
        End Sub

        Protected Overridable Sub OnMonitorValueReceived(ByVal e As MonitorValueReceivedEventArgs)
            RaiseEvent MonitorValueReceived(Me, e)
        End Sub


        Protected Overrides Sub OnDocumentChanged(ByVal oldDocument As IDrawingDocument, ByVal newDocument As IDrawingDocument)
            If newDocument IsNot Nothing Then
                If newDocument.Project IsNot Nothing Then
                    ' Checking is skipped while the project is deserializing; otherwise a watch
                    ' name held by a different monitor is cleared on this block, so copies never
                    ' share one.
                    If Not newDocument.Project.InDeserializationProcess Then
                        If Not String.IsNullOrEmpty(WatchVariableName) Then
                            Dim point As WatchPoint = newDocument.Project.WatchList.GetPointFromVariableName(WatchVariableName)

                            If point IsNot Nothing _
                                AndAlso Not point.Monitor Is Me Then
                                ' Goes through the setter, which stores the empty name without
                                ' registering it.
                                WatchVariableName = String.Empty
                            End If
                        End If
                    End If
                End If
            End If

            MyBase.OnDocumentChanged(oldDocument, newDocument)
        End Sub

    End Class


End Namespace
