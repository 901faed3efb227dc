' Configures an email notification recipient: which weekdays and time window it is active in,
' which state transitions it accepts, which email account sends, and the addressing, subject and
' body of each message. Each setting is a GenericProperty that InitializeProperties registers
' under a string name and that the typed getters fetch back by the same name. The default subject
' and bodies are templates with brace placeholders that this class stores but never expands. When
' BodyFormat switches between text/plain and text/html, OnPropertyChanged swaps the body for the
' matching default template unless the user has edited it. Account and format choices come from
' two list methods named in CustomEnumProvider attributes.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' The attributes tie this class to its XML element name and to the reader and writer types
    ''' used to load and save it, so those types must know every property added in
    ''' InitializeProperties.
    ''' </summary>
    <Serializable>
    <XmlElementName("EmailRecipient")>
    <ObjectXmlReader(GetType(BacnetIPEmailRecipientXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPEmailRecipientXmlWriter))>
    Public Class BacnetIPEmailRecipient
        Inherits IPResourceOwnedComponent

        ''' <summary>
        ''' Default subject template. The brace placeholders are kept as literal text here; nothing
        ''' in this class substitutes them.
        ''' </summary>
        Private Const DefaultSubject As String = "Event from '{D.ObjectName}/{ObjectName}' : {E.toState}, Value = {PresentValue:#.##} {Units}"
        ''' <summary>
        ''' Default plain-text body, one labelled line per field joined with CRLF. It is the default
        ''' of Body and the text/plain entry of DefaultBodyFormatMessages, so the body is recognised
        ''' as unedited only while it matches this text exactly, character for character.
        ''' </summary>
        Private Const DefaultTextBody As String = "ProcessIdentifier: {E.ProcessIdentifier}" & vbCrLf &
                                                  "InitiatingDeviceIdentifier: {E.InitiatingDeviceIdentifier} - {D.ObjectName}" & vbCrLf &
                                                  "EventObjectIdentifier: {E.EventObjectIdentifier} - {ObjectName}" & vbCrLf &
                                                  "TimeStamp: {E.TimeStamp}" & vbCrLf &
                                                  "NotificationClass: {E.NotificationClass}" & vbCrLf &
                                                  "Priority: {E.Priority}" & vbCrLf &
                                                  "EventType: {E.EventType}" & vbCrLf &
                                                  "MessageText: {E.MessageText}" & vbCrLf &
                                                  "NotifyType: {E.NotifyType}" & vbCrLf &
                                                  "AckRequired: {E.AckRequired}" & vbCrLf &
                                                  "FromState: {E.FromState}" & vbCrLf &
                                                  "ToState: {E.ToState}" & vbCrLf &
                                                  "EventValues: {E.eventValues}"

        ''' <summary>
        ''' HTML counterpart of DefaultTextBody, with one table row per field. It is used only
        ''' through DefaultBodyFormatMessages, when the body format changes to text/html.
        ''' </summary>
        Private Const DefaultHtmlBody As String = "<html>" & vbCrLf &
                                                  "    <body>" & vbCrLf &
                                                  "        <table style='width:100%'>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>ProcessIdentifier</td>" & vbCrLf &
                                                  "                <td>{E.ProcessIdentifier}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>InitiatingDeviceIdentifier</td>" & vbCrLf &
                                                  "                <td>{E.InitiatingDeviceIdentifier} - {D.ObjectName}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>EventObjectIdentifier</td>" & vbCrLf &
                                                  "                <td>{E.EventObjectIdentifier} - {ObjectName}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>TimeStamp</td>" & vbCrLf &
                                                  "                <td>{E.TimeStamp}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>NotificationClass</td>" & vbCrLf &
                                                  "                <td>{E.NotificationClass}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>Priority</td>" & vbCrLf &
                                                  "                <td>{E.Priority}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>EventType</td>" & vbCrLf &
                                                  "                <td>{E.EventType}</td>" & vbCrLf &
                                                  "            </tr> " & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>MessageText</td>" & vbCrLf &
                                                  "                <td>{E.MessageText}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>NotifyType</td>" & vbCrLf &
                                                  "                <td>{E.NotifyType}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>AckRequired</td>" & vbCrLf &
                                                  "                <td>{E.AckRequired}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>FromState</td>" & vbCrLf &
                                                  "                <td>{E.FromState}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>ToState</td>" & vbCrLf &
                                                  "                <td>{E.ToState}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "            <tr>" & vbCrLf &
                                                  "                <td>EventValues</td>" & vbCrLf &
                                                  "                <td>{E.EventValues}</td>" & vbCrLf &
                                                  "            </tr>" & vbCrLf &
                                                  "        </table>" & vbCrLf &
                                                  "    </body>" & vbCrLf &
                                                  "</html>"

        ''' <summary>
        ''' Excluded from serialization, so after deserialization it is Nothing until
        ''' DefaultBodyFormatMessages rebuilds it on first use.
        ''' </summary>
        <NonSerialized>
        Private m_DefaultBodyFormatMessages As Dictionary(Of String, String)


#Region " Public properties "

        ''' <summary>
        ''' Overridden only to attach category and display attributes; the value is the base class
        ''' property.
        ''' </summary>
        <Category("General")>
        <DisplayName("Name")>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        ''' <summary>
        ''' Grouped weekday flags. InitializeProperties turns all seven days on, so a new recipient
        ''' is active every day.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Days of week")>
        <GroupProperties(True)>
        Public ReadOnly Property DayOfWeek As GenericProperty(Of BacnetIPDaysOfWeekProperty)
            Get
                Return CType(Me.Properties("DayOfWeek"), GenericProperty(Of BacnetIPDaysOfWeekProperty))
            End Get
        End Property

        ''' <summary>
        ''' Accepts H:MM or HH:MM in 24-hour time. For example "7:05" and "23:59" pass, while
        ''' "24:00" and "7:5" fail because hours stop at 23 and minutes need two digits.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Start time")>
        <DefaultValue("00:00")>
        <RegexValidator("^(?:0?[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$", "Invalid time format")>
        Public ReadOnly Property StartTime As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("StartTime"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Uses the same pattern as StartTime. This class does not compare the two times, so an end
        ''' earlier than the start is not rejected here.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("End time")>
        <DefaultValue("23:59")>
        <RegexValidator("^(?:0?[0-9]|1[0-9]|2[0-3]):[0-5][0-9]$", "Invalid time format")>
        Public ReadOnly Property EndTime As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("EndTime"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Grouped transition flags. InitializeProperties turns on ToOffNormal, ToFault and
        ''' ToNormal.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Transitions")>
        <GroupProperties(True)>
        Public ReadOnly Property TransitionEnable As GenericProperty(Of BacnetIPTransitionsProperty)
            Get
                Return CType(Me.Properties("TransitionEnable"), GenericProperty(Of BacnetIPTransitionsProperty))
            End Get
        End Property

        ''' <summary>
        ''' Defaults to True.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Forward acknowledgement")>
        <DefaultValue(True)>
        Public ReadOnly Property ForwardAckNotification As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("ForwardAckNotification"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Stored as an integer but saved under the XML element name Account. The editor offers
        ''' values from OnGetEmailAccountList, where each number is the account index plus one.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Account")>
        <XmlElementName("Account")>
        <CustomEnumProvider("OnGetEmailAccountList", False, True)>
        Public ReadOnly Property AccountNumber As GenericProperty(Of Integer)
            Get
                Return CType(Me.Properties("AccountNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Holds a MIME type string chosen from OnGetEmailTextFormats. Those strings are also the
        ''' keys of DefaultBodyFormatMessages, which is what lets OnPropertyChanged find the
        ''' matching default body.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Body format")>
        <DefaultValue("text/plain")>
        <CustomEnumProvider("OnGetEmailTextFormats", False, True)>
        Public ReadOnly Property BodyFormat As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("BodyFormat"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Marked non-operational from the start.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Language")>
        <DefaultValue("en")>
        <Operational(False)>
        Public ReadOnly Property Language As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("Language"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Defaults to a brace placeholder rather than a fixed name.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("From name")>
        <DefaultValue("{D.ObjectName}")>
        Public ReadOnly Property FromName As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("FromName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Free text with an empty default. No address format is checked here, unlike the IP
        ''' address validation in BacnetIPRecipient.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("To")>
        <DefaultValue("")>
        <LargeText()>
        Public ReadOnly Property [To] As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("To"), GenericProperty(Of String))
            End Get
        End Property

        <Category("Configuration")>
        <DisplayName("Cc")>
        <DefaultValue("")>
        <LargeText()>
        Public ReadOnly Property Cc As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("Cc"), GenericProperty(Of String))
            End Get
        End Property

        <Category("Configuration")>
        <DisplayName("Bcc")>
        <DefaultValue("")>
        <LargeText()>
        Public ReadOnly Property Bcc As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("Bcc"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Uses the DefaultSubject template as its default value.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Subject")>
        <DefaultValue(BacnetIPEmailRecipient.DefaultSubject)>
        <LargeText()>
        Public ReadOnly Property Subject As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("Subject"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Defaults to the plain-text template, which matches the text/plain default of BodyFormat.
        ''' OnPropertyChanged may overwrite this value when the format changes.
        ''' </summary>
        <Category("Configuration")>
        <DisplayName("Body")>
        <DefaultValue(BacnetIPEmailRecipient.DefaultTextBody)>
        <LargeText(8)>
        Public ReadOnly Property Body As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("Body"), GenericProperty(Of String))
            End Get
        End Property

#End Region

#Region " Private properties "

        ''' <summary>
        ''' Maps each body format string to its default template. It is built lazily because the
        ''' backing field is not serialized.
        ''' </summary>
        Private ReadOnly Property DefaultBodyFormatMessages As Dictionary(Of String, String)
            Get
                ' Rebuilt whenever the field is Nothing, so deserialized instances get the map
                ' back without extra work in the serialization constructor.
                If m_DefaultBodyFormatMessages Is Nothing Then
                    m_DefaultBodyFormatMessages = New Dictionary(Of String, String)
                    m_DefaultBodyFormatMessages.Add("text/plain", BacnetIPEmailRecipient.DefaultTextBody)
                    m_DefaultBodyFormatMessages.Add("text/html", BacnetIPEmailRecipient.DefaultHtmlBody)
                End If
                Return m_DefaultBodyFormatMessages
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Parameterless constructor; all property setup runs through the InitializeProperties
        ''' override.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Deserialization constructor passed straight to the base class;
        ''' m_DefaultBodyFormatMessages stays Nothing until it is first read.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Initialization "

        ''' <summary>
        ''' Registers every property under the exact string that its getter looks up; a mismatched
        ''' name would make the getter's CType fail or return Nothing. The base properties are added
        ''' first so Name exists before anything else.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            ' Only the two grouped properties get an initial instance; the others start without an
            ' explicit value here.
            Me.AddProperty(New GenericProperty(Of BacnetIPDaysOfWeekProperty)(Me, "DayOfWeek", New BacnetIPDaysOfWeekProperty()))
            Me.AddProperty(New GenericProperty(Of String)(Me, "StartTime"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "EndTime"))
            Me.AddProperty(New GenericProperty(Of BacnetIPTransitionsProperty)(Me, "TransitionEnable", New BacnetIPTransitionsProperty()))
            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "ForwardAckNotification"))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "AccountNumber"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "BodyFormat"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "Language"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "FromName"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "To"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "Cc"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "Bcc"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "Subject"))
            Me.AddProperty(New GenericProperty(Of String)(Me, "Body"))

            ' All seven days are enabled by default.
            Me.DayOfWeek.Value.Sunday.Value = True
            Me.DayOfWeek.Value.Monday.Value = True
            Me.DayOfWeek.Value.Tuesday.Value = True
            Me.DayOfWeek.Value.Wednesday.Value = True
            Me.DayOfWeek.Value.Thursday.Value = True
            Me.DayOfWeek.Value.Friday.Value = True
            Me.DayOfWeek.Value.Saturday.Value = True

            ' All three transition kinds are enabled by default.
            Me.TransitionEnable.Value.ToOffNormal.Value = True
            Me.TransitionEnable.Value.ToFault.Value = True
            Me.TransitionEnable.Value.ToNormal.Value = True

            ' Save runs last so it covers every property added and every default set above.
            Me.Save()

        End Sub

#End Region

#Region " Property event handlers "

        ''' <summary>
        ''' Keeps Body consistent with BodyFormat. For example, with Body equal to DefaultTextBody,
        ''' changing the format from text/plain to text/html replaces it with DefaultHtmlBody. A
        ''' body the user has edited is left alone, and so is any format string that is not in the
        ''' map.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)

            ' The base handler runs before the body check, whatever property changed.
            MyBase.OnPropertyChanged(e)

            ' Only changes to BodyFormat matter here, and only when the value actually differs.
            If e.RootEvent.Property Is Me.BodyFormat Then
                If e.RootEvent.ValueChanged Then
                    ' A blank or whitespace-only body is treated as unset, so it takes the new
                    ' format's template no matter what the old format was.
                    If String.IsNullOrEmpty(Me.Body.Value) OrElse String.IsNullOrWhiteSpace(Me.Body.Value) Then
                        ' An unknown new format leaves the blank body as it is.
                        If Me.DefaultBodyFormatMessages.ContainsKey(CStr(e.RootEvent.NewValue)) Then
                            Me.Body.Value = Me.DefaultBodyFormatMessages(CStr(e.RootEvent.NewValue))
                        End If
                    ElseIf Me.DefaultBodyFormatMessages.ContainsKey(CStr(e.RootEvent.OldValue)) AndAlso Me.DefaultBodyFormatMessages.ContainsKey(CStr(e.RootEvent.NewValue)) Then
                        ' Exact ordinal comparison: even one edited character keeps the user's
                        ' body. This branch runs only when both the old and new formats are known
                        ' keys, so the lookups cannot fail.
                        If String.Equals(Me.Body.Value, Me.DefaultBodyFormatMessages(CStr(e.RootEvent.OldValue))) Then
                            Me.Body.Value = Me.DefaultBodyFormatMessages(CStr(e.RootEvent.NewValue))
                        End If
                    End If
                End If
            End If

        End Sub

#End Region

        ''' <summary>
        ''' List provider named by the CustomEnumProvider attribute on AccountNumber, so renaming it
        ''' breaks that binding. Each email account found through the owning resource's manager
        ''' becomes one entry.
        ''' </summary>
        Private Function OnGetEmailAccountList() As List(Of PropertyEnumMember)

            ' Without an owning resource there is no manager to query, so Nothing is returned
            ' instead of an empty list.
            If Me.Resource IsNot Nothing Then
                Dim out = New List(Of PropertyEnumMember)

                For Each emailAccount As IPEmailAccountResource In Me.Resource.ResourceManager.GetResources(Of IPEmailAccountResource)(True)
                    ' The stored value is the zero-based Index plus one, so the account at Index 0
                    ' appears as 1 and Index 2 as 3.
                    out.Add(New PropertyEnumMember(emailAccount.Index + 1, emailAccount.Name))
                Next

                Return out
            Else
                ' Callers of this provider must handle Nothing as well as a list.
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' List provider for BodyFormat. Only the names matter because BodyFormat holds the string
        ''' itself.
        ''' </summary>
        Private Function OnGetEmailTextFormats() As List(Of PropertyEnumMember)

            ' These two strings must stay identical to the keys of DefaultBodyFormatMessages, or
            ' format changes will no longer swap the body template.
            Return New List(Of PropertyEnumMember)({
            New PropertyEnumMember(0, "text/plain"),
            New PropertyEnumMember(1, "text/html")
            })

        End Function

    End Class

End Namespace
