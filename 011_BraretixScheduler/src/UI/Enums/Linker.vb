' Two-way binding between a Windows Forms control and one property of an object reached through
' reflection. DestinationObjectInfo reads the edited object from DestinationOwner, and
' DestinationPropertyInfo is then read or written on that object. Setting SourceControl raises
' PropertyChanged, whose handler moves the text or selection event subscription from the old
' control to the new one. Each edit converts the control's text to the property's type and writes
' it back, unless the owning LinkerCollection is in manual mode.
Imports System.Windows.Forms

Namespace UI.Enums

    Public Class Linker
        Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.UI)

        ''' <summary>
        ''' Holds the last converted control value between IsDataValid and the write in
        ''' SetDestinationItemValueFromControl.
        ''' </summary>
        Private m_LastValue As Object

        Private Property LastValue() As Object
            Get
                Return m_LastValue
            End Get
            Set(ByVal value As Object)
                m_LastValue = value
            End Set
        End Property

        Private m_Owner As LinkerCollection
        Public Property Owner() As LinkerCollection
            Get
                Return m_Owner
            End Get
            Protected Set(ByVal value As LinkerCollection)
                m_Owner = value
            End Set
        End Property

        Public Property DestinationPropertyInfo() As System.Reflection.PropertyInfo
            Get
                Return m_DestinationPropertyInfo
            End Get
            Set(ByVal value As System.Reflection.PropertyInfo)
                m_DestinationPropertyInfo = value
            End Set
        End Property

        Public Property DestinationObjectInfo() As System.Reflection.PropertyInfo
            Get
                Return m_DestinationObjectInfo
            End Get
            Set(ByVal value As System.Reflection.PropertyInfo)
                m_DestinationObjectInfo = value
            End Set
        End Property


        Public Property DestinationOwner() As Object
            Get
                Return m_DestinationOwner
            End Get
            Set(ByVal value As Object)
                m_DestinationOwner = value
            End Set
        End Property

        Private m_DestinationPropertyInfo As Reflection.PropertyInfo
        Private m_SourceControl As Control = Nothing
        Private m_DestinationOwner As Object
        Private m_DestinationObjectInfo As Reflection.PropertyInfo

        Public Property SourceControl() As Control
            Get
                Return m_SourceControl
            End Get
            Set(ByVal value As Control)
                ' Hands the old and new controls to OnPropertyChanging; the handler rewires events
                ' only when that call reports a change.
                Me.OnPropertyChanging(m_SourceControl, value, "SourceControl")
            End Set
        End Property

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As Scheduler.Model.Events.PropertyChangedArgs)

        ''' <summary>
        ''' Removing the old subscription first stops a replaced control from still writing into the
        ''' destination.
        ''' </summary>
        Private Sub Linker_PropertyChanged(ByVal sender As Object, ByVal e As Scheduler.Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
            Select Case e.PropertyName
                Case "SourceControl"
                    'The old text control is not valid anymore so we delete the old handler
                    If e.OldPropertyValue IsNot Nothing Then
                        ' A ComboBox is watched through SelectedIndexChanged, and any other
                        ' control through TextChanged.
                        If TypeOf (e.OldPropertyValue) Is ComboBox Then
                            RemoveHandler CType(e.OldPropertyValue, ComboBox).SelectedIndexChanged, AddressOf Me.TextChanged
                        Else
                            RemoveHandler CType(e.OldPropertyValue, Control).TextChanged, AddressOf Me.TextChanged
                        End If
                    End If
                    'Add the new handler
                    If e.NewPropertyValue IsNot Nothing Then
                        If TypeOf (e.NewPropertyValue) Is ComboBox Then
                            AddHandler CType(e.NewPropertyValue, ComboBox).SelectedIndexChanged, AddressOf Me.TextChanged
                        Else
                            AddHandler CType(e.NewPropertyValue, Control).TextChanged, AddressOf Me.TextChanged
                        End If
                    End If
            End Select
        End Sub

        Public Sub New(ByVal owner As LinkerCollection, ByVal destinationOwner As Object, ByVal destinationObjectInfo As Reflection.PropertyInfo, ByVal destinationPropertyInfo As Reflection.PropertyInfo, ByVal sourceControl As Control)
            Me.Owner = owner
            Me.DestinationOwner = destinationOwner
            Me.DestinationObjectInfo = destinationObjectInfo
            Me.DestinationPropertyInfo = destinationPropertyInfo
            ' SourceControl is set last, so the owner and both property infos are already in place
            ' when its events are hooked.
            Me.SourceControl = sourceControl
        End Sub

        ''' <summary>
        ''' In manual mode edits are not pushed one by one; LinkerCollection.SetValuesFromControls
        ''' writes them all together instead.
        ''' </summary>
        Private Sub TextChanged(sender As Object, e As System.EventArgs)
            If Not Me.Owner.Manual Then
                Me.SetDestinationItemValueFromControl()
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing while the edited object is Nothing or the text won't convert. For an
        ''' Integer property, "42" is stored as 42, while "abc" or an empty text makes the
        ''' conversion throw, so the property keeps its value.
        ''' </summary>
        Public Sub SetDestinationItemValueFromControl()
            Dim destvalue As Object = Me.DestinationObjectInfo.GetValue(Me.DestinationOwner, Nothing)
            If destvalue IsNot Nothing Then
                If Me.IsDataValid() = True Then
                    DestinationPropertyInfo.SetValue(destvalue, LastValue, Nothing)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Sets LastValue as a side effect. When the conversion throws, LastValue is not assigned
        ''' and False is returned, so the stale value is never written.
        ''' </summary>
        Private Function IsDataValid() As Boolean
            Try
                LastValue = Me.GetControlValue()
                Return LastValue IsNot Nothing
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Converts the text with Convert.ChangeType under the current culture; subclasses can
        ''' override this to read the control in another way.
        ''' </summary>
        Protected Overridable Function GetControlValue() As Object
            Return System.Convert.ChangeType(Me.SourceControl.Text, Me.DestinationPropertyInfo.PropertyType)
        End Function

        Public Overridable Sub SetControlValue()
            ' Like the write path, nothing is done when the edited object is Nothing.
            Dim obj As Object = Me.DestinationObjectInfo.GetValue(Me.DestinationOwner, Nothing)
            If obj Is Nothing Then Return
            Dim propValue As Object = Me.DestinationPropertyInfo.GetValue(obj, Nothing)
            If propValue Is Nothing Then Return
            Me.SourceControl.Text = propValue.ToString
        End Sub

        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
            Dim flag As Boolean = Tool.RunTime.OnPropertyChanging(Of Linker)(Me, reference, value, name)
            If flag Then
                RaiseEvent PropertyChanged(Me, New Scheduler.Model.Events.PropertyChangedArgs(Me, value, reference, name))
            End If

            Return flag
        End Function

    End Class
End Namespace
