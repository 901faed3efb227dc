' SmartSenseGroup is an abstract group component with an integer id. When its name changes, it
' passes that rename on as a prefix change to the names of the values in its value-holder
' properties. OnPropertyChanged sends each event through ShouldHandleChange, which drops three
' kinds of event: changes raised while a change is already being handled, changes whose old and
' new values are equal, and changes that arrive during deserialization. ChangeGroupId calls the
' OnGroupIdChanged hook only when the id really differs. ValidateProperty skips validation for a
' reference-holder property when validators or its reference management are disabled.
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP.SmartSense
    <Serializable, ObjectXmlWriter(GetType(SmartSenseGroupXmlWriter))>
    Public MustInherit Class SmartSenseGroup
        Inherits SmartSenseEntityOwnableComponent

        <Braretix.Shared.Serialization.XmlElementName("GroupId")> Private m_GroupId As Integer
        ''' <summary>
        ''' This flag is not serialized, so a deserialized group starts with it False. It is True
        ''' only while OnPropertyChanged handles a change.
        ''' </summary>
        <NonSerialized> Private m_ManualChange As Boolean

        Public ReadOnly Property GroupId As Integer
            Get
                Return m_GroupId
            End Get
        End Property

        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                m_ManualChange = value
            End Set
        End Property

        Public Sub New()
            ' With no arguments, the group gets id 0 and an empty name.
            MyClass.New(0, String.Empty)
        End Sub

        Public Sub New(ByVal groupId As Integer)
            MyClass.New(groupId, String.Empty)
        End Sub

        Public Sub New(ByVal groupId As Integer, ByVal name As String)
            MyBase.New(name)

            m_GroupId = groupId
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub ChangeGroupId(ByVal newGroupId As Integer)
            ' Passing the current id does nothing: ChangeGroupId(3) on group 3 neither assigns the
            ' field nor raises the hook.
            If m_GroupId <> newGroupId Then
                Dim oldGroupId = m_GroupId
                m_GroupId = newGroupId
                OnGroupIdChanged(oldGroupId, newGroupId)
            End If
        End Sub

        ''' <summary>
        ''' This hook is empty here, so overriding it is the only way to react to an id change. When
        ''' it runs, m_GroupId already holds newGroupId.
        ''' </summary>
        Protected Overridable Sub OnGroupIdChanged(ByVal oldGroupId As Integer, ByVal newGroupId As Integer)
        End Sub

        Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If ManualChange Then
                Return False
            End If

            'Verify that values are actually different
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            If Me.InDeserializationProcess Then
                Return False
            End If

            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleChange(e) Then
                ' The flag is set before dispatching because the value renames can raise further
                ' property changes. Those changes re-enter OnPropertyChanged and are rejected by
                ' ShouldHandleChange instead of cascading.
                ManualChange = True

                Try
                    Select Case True
                        Case e.Property Is Name
                            OnGroupNameChanged(e)
                    End Select
                Finally
                    ' The flag is reset in Finally so that an exception during the rename does not
                    ' leave the group ignoring every later change.
                    ManualChange = False
                End Try
            End If

            ' The base class is notified for every event, including the filtered ones.
            MyBase.OnPropertyChanged(e)
        End Sub

        Private Sub OnGroupNameChanged(ByVal e As PropertyValueChangedEventArgs)
            ' The old and new names become the old and new prefixes. For example, renaming "Zone1"
            ' to "Zone2" asks each value manager to replace the "Zone1" prefix with "Zone2".
            TryAutoRenameValuesNamePrefix(CStr(e.OldValue), CStr(e.NewValue))
        End Sub

        Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)
            ' If prop is Nothing, the null-conditional gives Nothing and validation falls through
            ' to the base class.
            Dim refHolder = TryCast(prop?.Value, ISmartSenseReferenceHolder)
            ' Both early returns skip base validation, but only for reference-holder values. Any
            ' other property is always validated by the base class.
            If refHolder IsNot Nothing AndAlso Not PropertyValidatorsEnabled Then
                Return '-> Check within base type is needed but we don't want to trigger validation on property with disabled reference management
            ElseIf refHolder IsNot Nothing AndAlso Not refHolder.ReferenceManagementEnabledProperty.Value Then
                Return
            End If

            MyBase.ValidateProperty(prop)
        End Sub

#Region "Group Value auto-rename"

        Private Function GetValueHolderProperties() As List(Of ObjectProperty)
            Return ObjectPropertyContainerHelper.GetContainerPropertiesOfValueType(Me, GetType(SmartSenseEntityValueHolder), True)
        End Function

        Private Function TryAutoRenameValuesNamePrefix(ByVal oldPrefix As String, ByVal newPrefix As String) As Boolean
            Dim ret = False
            For Each prop In GetValueHolderProperties()
                Dim valueHolder = DirectCast(prop.Value, SmartSenseValueHolder)
                Dim valueMan = valueHolder.ValueManager
                ' Holders without a value manager are skipped. The loop never stops early, so
                ' every holder gets a chance to rename, and the result is True if at least one
                ' did.
                If valueMan IsNot Nothing AndAlso valueMan.TryAutoRenameValueNamePrefix(valueHolder.GetValue(), oldPrefix, newPrefix) Then
                    ret = True
                End If
            Next
            Return ret
        End Function

#End Region


    End Class
End Namespace
