' Holds one BACnet/IP notification destination as a property-bag component: a weekly time window,
' a process identifier, a notification type, the transitions to report, and a nested recipient.
' InitializeProperties builds the properties and their defaults, then decorates the initial
' recipient. After that, OnPropertyChanged moves those decorations whenever the Recipient value is
' swapped, and SetResource passes the owning resource down to the recipient.
' BacnetIPDaysOfWeekProperty holds seven day flags and converts them to and from a comma-separated
' text form.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP
    ''' <summary>
    ''' Reads and writes as an XML element named Destination, using the reader and writer types
    ''' named here.
    ''' </summary>
    <Serializable(), XmlElementName("Destination"), ObjectXmlReader(GetType(BacnetIPNotificationRecipientXmlReader)), ObjectXmlWriter(GetType(BacnetIPNotificationRecipientXmlWriter))>
    Public Class BacnetIPNotificationRecipient
        Inherits IPResourceOwnedComponent
        ''' <summary>
        ''' Marked NonSerialized, so a deserialized instance starts with this flag at False.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

        <Category("General"), DisplayName("Name"), XmlVisible(False)>
        Public Overloads Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <Category("Configuration"), DisplayName("Days of week"), GroupProperties(True)>
        Public ReadOnly Property DayOfWeek As GenericProperty(Of BacnetIPDaysOfWeekProperty)
            Get
                Return Properties("DayOfWeek")
            End Get
        End Property

        ''' <summary>
        ''' Accepts hours 0 to 23 with an optional leading zero and two-digit minutes. For example,
        ''' "7:05" and "23:59" pass, while "24:00" and "7:5" fail.
        ''' </summary>
        <Category("Configuration"), DisplayName("Start time"), DefaultValue("00:00"), RegexValidator("^(?:0?[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$", "Invalid time format")>
        Public ReadOnly Property StartTime As GenericProperty(Of String)
            Get
                Return Properties("StartTime")
            End Get
        End Property

        <Category("Configuration"), DisplayName("End time"), DefaultValue("23:59"), RegexValidator("^(?:0?[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$", "Invalid time format")>
        Public ReadOnly Property EndTime As GenericProperty(Of String)
            Get
                Return Properties("EndTime")
            End Get
        End Property

        <Category("Configuration"), DisplayName("Process identifier"), DefaultValue(0)>
        Public ReadOnly Property ProcessIdentifier As GenericProperty(Of Integer)
            Get
                Return Properties("ProcessIdentifier")
            End Get
        End Property

        <Category("Configuration"), DisplayName("Notifications"), DefaultValue(1)>
        Public ReadOnly Property NotificationType As GenericProperty(Of BacnetIPNotificationType)
            Get
                Return Properties("NotificationType")
            End Get
        End Property

        <Category("Configuration"), DisplayName("Transitions"), GroupProperties(True)>
        Public ReadOnly Property TransitionEnable As GenericProperty(Of BacnetIPTransitionsProperty)
            Get
                Return Properties("TransitionEnable")
            End Get
        End Property

        <Category("Recipient"), MergeInParent(True)>
        Public ReadOnly Property Recipient As GenericProperty(Of BacnetIPRecipient)
            Get
                Return Properties("Recipient")
            End Get
        End Property

        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(value As Boolean)
                m_ManualChange = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Places the new properties directly after Name, so the order runs Name, DayOfWeek,
            ' StartTime, EndTime, ProcessIdentifier, NotificationType, TransitionEnable, then the
            ' rest. Recipient is appended at the very end by AddProperty.
            Dim index = IndexOfProperty(Name) + 1

            InsertProperty(index + 0, New GenericProperty(Of BacnetIPDaysOfWeekProperty)(Me, "DayOfWeek", New BacnetIPDaysOfWeekProperty()))
            InsertProperty(index + 1, New GenericProperty(Of String)(Me, "StartTime"))
            InsertProperty(index + 2, New GenericProperty(Of String)(Me, "EndTime"))
            InsertProperty(index + 3, New GenericProperty(Of Integer)(Me, "ProcessIdentifier"))
            InsertProperty(index + 4, New GenericProperty(Of BacnetIPNotificationType)(Me, "NotificationType"))
            InsertProperty(index + 5, New GenericProperty(Of BacnetIPTransitionsProperty)(Me, "TransitionEnable", New BacnetIPTransitionsProperty()))
            AddProperty(New GenericProperty(Of BacnetIPRecipient)(Me, "Recipient", New BacnetIPRecipient()))

            ' A new destination is active on every day of the week by default.
            DayOfWeek.Value.Sunday.Value = True
            DayOfWeek.Value.Monday.Value = True
            DayOfWeek.Value.Tuesday.Value = True
            DayOfWeek.Value.Wednesday.Value = True
            DayOfWeek.Value.Thursday.Value = True
            DayOfWeek.Value.Friday.Value = True
            DayOfWeek.Value.Saturday.Value = True

            ' All three transitions are reported by default.
            TransitionEnable.Value.ToOffNormal.Value = True
            TransitionEnable.Value.ToFault.Value = True
            TransitionEnable.Value.ToNormal.Value = True

            ' The initial recipient is never delivered through OnPropertyChanged, so its
            ' attributes are added here by hand.
            AddRecipientNameAttributes(Recipient.Value)
            AddRecipientRecipientTypeAttributes(Recipient.Value)

            Save()
        End Sub

        ''' <summary>
        ''' Returns False while a recipient swap is already being handled, and when the root event's
        ''' old and new values are equal by Object.Equals. Both values being Nothing counts as
        ''' equal.
        ''' </summary>
        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            If ManualChange = True Then Return False
            If (Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then Return False

            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If ShouldHandleChange(e) Then
                Try
                    ' The property is matched through e.RootEvent, but the values passed on come
                    ' from e itself.
                    If (e.RootEvent.Property Is Recipient) Then
                        ' Raised before the attributes move, so any change notification that
                        ' reaches OnPropertyChanged during the move is filtered out by
                        ' ShouldHandleChange. Finally clears the flag even if the move throws.
                        ManualChange = True

                        UpdateConfigurationAfterRecipientChanged(e.OldValue, e.NewValue)
                    End If
                Finally
                    ManualChange = False
                End Try
            End If

            ' The base handler runs for every change, including ones this class skips.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Moves the decorations from the outgoing recipient to the incoming one. Either side may
        ''' be Nothing, and that side is then skipped.
        ''' </summary>
        Private Sub UpdateConfigurationAfterRecipientChanged(ByVal oldValue As BacnetIPRecipient, ByVal newValue As BacnetIPRecipient)
            If (oldValue IsNot Nothing) Then
                RemoveRecipientNameAttributes(oldValue)
                RemoveRecipientRecipientTypeAttributes(oldValue)
            End If

            If (newValue IsNot Nothing) Then
                AddRecipientNameAttributes(newValue)
                AddRecipientRecipientTypeAttributes(newValue)
            End If
        End Sub

        ''' <summary>
        ''' Removes the BrowsableAttribute that AddRecipientNameAttributes put on the recipient's
        ''' Name, so a recipient detached from this destination no longer carries it.
        ''' </summary>
        Private Sub RemoveRecipientNameAttributes(ByVal recipient As BacnetIPRecipient)
            recipient.Name.RemoveAttribute(Of System.ComponentModel.BrowsableAttribute)()
        End Sub

        Private Sub AddRecipientNameAttributes(ByVal recipient As BacnetIPRecipient)
            ' Marks the recipient's Name as not browsable.
            recipient.Name.AddAttribute(New System.ComponentModel.BrowsableAttribute(False))
        End Sub

        Private Sub RemoveRecipientRecipientTypeAttributes(ByVal recipient As BacnetIPRecipient)
            recipient.RecipientType.RemoveAttribute(Of CustomEnumProviderAttribute)()
        End Sub

        Private Sub AddRecipientRecipientTypeAttributes(ByVal recipient As BacnetIPRecipient)
            ' The lambda ignores its argument and always returns the fixed list from
            ' OnQuerySupportedRecipientTypes.
            recipient.RecipientType.AddAttribute(New CustomEnumProviderAttribute(Function(a) OnQuerySupportedRecipientTypes(), True))
        End Sub

        ''' <summary>
        ''' Only the Recipient value held at call time gets the resource. A recipient assigned later
        ''' is not passed it by this class.
        ''' </summary>
        Public Overrides Sub SetResource(ByVal resource As IPResource)
            MyBase.SetResource(resource)

            Recipient.Value.SetResource(resource)
        End Sub

        ''' <summary>
        ''' Limits the RecipientType choices to two entries, Device at 0.0 and Address at 1.0. Each
        ''' label is the enum member's description.
        ''' </summary>
        Private Function OnQuerySupportedRecipientTypes() As List(Of PropertyEnumMember)
            Return New List(Of PropertyEnumMember) From {
                New PropertyEnumMember(0.0, EnumTools.GetEnumMemberDescription(GetType(BacnetIPRecipientType), BacnetIPRecipientType.Device)),
                New PropertyEnumMember(1.0, EnumTools.GetEnumMemberDescription(GetType(BacnetIPRecipientType), BacnetIPRecipientType.Address))
            }
        End Function
    End Class

    ''' <summary>
    ''' Seven Boolean day flags that appear grouped under the destination's Days of week property.
    ''' </summary>
    <Serializable()>
    Public Class BacnetIPDaysOfWeekProperty
        Inherits Braretix.Shared.Properties.Component
        ''' <summary>
        ''' Name is kept out of the XML output.
        ''' </summary>
        <XmlVisible(False), Operational(False, PropertyOperationState.All)>
        Public Overloads Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <DisplayName("Sun")>
        Public ReadOnly Property Sunday As GenericProperty(Of Boolean)
            Get
                Return Properties("Sunday")
            End Get
        End Property

        <DisplayName("Mon")>
        Public ReadOnly Property Monday As GenericProperty(Of Boolean)
            Get
                Return Properties("Monday")
            End Get
        End Property

        <DisplayName("Tue")>
        Public ReadOnly Property Tuesday As GenericProperty(Of Boolean)
            Get
                Return Properties("Tuesday")
            End Get
        End Property

        <DisplayName("Wed")>
        Public ReadOnly Property Wednesday As GenericProperty(Of Boolean)
            Get
                Return Properties("Wednesday")
            End Get
        End Property

        <DisplayName("Thu")>
        Public ReadOnly Property Thursday As GenericProperty(Of Boolean)
            Get
                Return Properties("Thursday")
            End Get
        End Property

        <DisplayName("Fri")>
        Public ReadOnly Property Friday As GenericProperty(Of Boolean)
            Get
                Return Properties("Friday")
            End Get
        End Property

        <DisplayName("Sat")>
        Public ReadOnly Property Saturday As GenericProperty(Of Boolean)
            Get
                Return Properties("Saturday")
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' The properties are stored Sunday first. The text form used by GetValuesAsBitString
            ' and SetValuesFromBitString starts with Monday instead.
            AddProperty(New GenericProperty(Of Boolean)(Me, "Sunday"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Monday"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Tuesday"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Wednesday"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Thursday"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Friday"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "Saturday"))
        End Sub

        Public Function GetValuesAsBitString() As String
            ' Despite its name, the result holds Boolean.ToString words rather than bits. For
            ' example, every day on except Sunday gives "True,True,True,True,True,True,False".
            Return String.Empty + Me.Monday.Value.ToString() & "," & Me.Tuesday.Value.ToString() & "," & Me.Wednesday.Value.ToString() & "," & Me.Thursday.Value.ToString() & "," & Me.Friday.Value.ToString() & "," & Me.Saturday.Value.ToString() & "," & Me.Sunday.Value.ToString()
        End Function

        Public Sub SetValuesFromBitString(value As String)
            ' Reads the string GetValuesAsBitString writes, Monday first and Sunday last.
            Dim values() As String = value.Split(New [Char]() {","c}, StringSplitOptions.RemoveEmptyEntries)
            ' Empty entries are removed before counting, so ",,True" counts as one entry. Any
            ' input that does not yield exactly seven entries is ignored silently, with no days
            ' changed and no Save.
            If values.Length = 7 Then
                ' Convert.ToBoolean accepts "True" or "False" in any case. Other text throws
                ' FormatException, which leaves the days before it already set and skips Save.
                Me.Monday.FastSetValue(Convert.ToBoolean(values(0)))
                Me.Tuesday.FastSetValue(Convert.ToBoolean(values(1)))
                Me.Wednesday.FastSetValue(Convert.ToBoolean(values(2)))
                Me.Thursday.FastSetValue(Convert.ToBoolean(values(3)))
                Me.Friday.FastSetValue(Convert.ToBoolean(values(4)))
                Me.Saturday.FastSetValue(Convert.ToBoolean(values(5)))
                Me.Sunday.FastSetValue(Convert.ToBoolean(values(6)))
                Save()
            End If
        End Sub
    End Class
End Namespace
