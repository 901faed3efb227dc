' Represents one LCD screen user as a property component holding a Name, an AccessRight and a
' Password, where the access right doubles as the displayed user name: when AccessRight changes,
' OnPropertyChanged copies its text into Name. The AccessRight choices come from GetUsernames,
' which the CustomEnumProvider attribute names. The Password is checked by the regex attribute and
' by GetValidatedPassword, which the CustomValidator attribute names. Both methods call the two
' optional delegate properties on each use, so callers set the delegates before the choices or
' validation are requested.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.Common.ViewModel
    <DisplayName("")>
    Public Class CommonLcdScreenUserInfo
        'LCD_user 
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' The values are implicit, 0 to 3 in the declared order, and GetUsernames relies on that
        ''' range when it casts integers back to this enum.
        ''' </summary>
        Public Enum LcdUserAccessRight
            <Description("Guest")> Guest
            <Description("Operator")> [Operator]
            <Description("Manager")> Manager
            <Description("Administrator")> Administrator
        End Enum

        ''' <summary>
        ''' Optional hook that receives the built choice list and this user and may edit the list in
        ''' place; Nothing leaves the four default choices.
        ''' </summary>
        Private m_UsernameFilterDelegate As Action(Of List(Of PropertyEnumMember), CommonLcdScreenUserInfo)
        ''' <summary>
        ''' Optional hook that receives a candidate password and this user and returns the password
        ''' to keep in its place.
        ''' </summary>
        Private m_PasswordValidatorDelegate As Func(Of String, CommonLcdScreenUserInfo, String)


        <Operational(False, PropertyOperationState.All)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        ''' <summary>
        ''' Control the display of the Access Right field. The choices are Guest, Operator, Manager and Administrator
        ''' </summary>
        ''' <returns></returns>
        <DisplayName("Name")>
        <XmlRepresentation(XmlRepresentation.AsElement)>
        <CustomEnumProvider("GetUsernames", False, True)>
        Public ReadOnly Property AccessRight As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("AccessRight"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' UI password convention : _
        ''' - Password must be a combination of letters and/or numbers
        ''' </summary>
        ''' <returns></returns>
        <RegexValidator("^[a-zA-Z0-9\*]*$", "Invalid characters in password." & vbNewLine & "Password must be a combination of letters and/or numbers.")>
        <CustomValidator("GetValidatedPassword")>
        Public ReadOnly Property Password As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("Password"), GenericProperty(Of String))
            End Get
        End Property

        Public Property UsernameFilterDelegate As Action(Of List(Of PropertyEnumMember), CommonLcdScreenUserInfo)
            Get
                Return m_UsernameFilterDelegate
            End Get
            Set(ByVal value As Action(Of List(Of PropertyEnumMember), CommonLcdScreenUserInfo))
                m_UsernameFilterDelegate = value
            End Set
        End Property

        Public Property PasswordValidatorDelegate As Func(Of String, CommonLcdScreenUserInfo, String)
            Get
                Return m_PasswordValidatorDelegate
            End Get
            Set(ByVal value As Func(Of String, CommonLcdScreenUserInfo, String))
                m_PasswordValidatorDelegate = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' UI password convention : _
        ''' - Password must be a combination of letters and/or numbers
        ''' </summary>
        ''' <param name="userName"></param>
        ''' <param name="password"></param>
        Public Sub New(ByVal userName As String, ByVal accessRight As LcdUserAccessRight, ByVal password As String)
            ' If assigning AccessRight below is reported through OnPropertyChanged, Name is then
            ' overwritten with the access right text, so the value set here does not last.
            Me.Name.Value = userName
            ' The enum is stored as its name string, so Manager becomes "Manager".
            Me.AccessRight.Value = GetAccessRightName(accessRight)
            Me.Password.Value = password
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Registered under the same keys that the AccessRight and Password getters look up, so
            ' the strings must match exactly.
            AddProperty(New GenericProperty(Of String)(Me, "AccessRight"))
            AddProperty(New GenericProperty(Of String)(Me, "Password"))

        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' This is a reference comparison, so only changes to this instance's own AccessRight
            ' property are mirrored into Name.
            If (e.Property Is Me.AccessRight) Then
                Me.Name.Value = Me.AccessRight.Value
            End If

        End Sub

        Public Shared Function GetAccessRightName(ByVal user As LcdUserAccessRight) As String
            ' Enum.GetName returns Nothing for a value with no matching member, such as 7.
            Return [Enum].GetName(GetType(LcdUserAccessRight), user)
        End Function

        Private Function GetUsernames() As List(Of PropertyEnumMember)
            Dim usernames As New List(Of PropertyEnumMember)

            ' Counts down so the list reads Administrator, Manager, Operator, Guest, with each
            ' label paired with its numeric enum value.
            For user As Integer = 3 To 0 Step -1
                usernames.Add(New PropertyEnumMember(user, GetAccessRightName(CType(user, LcdUserAccessRight))))
            Next

            ' The filter runs after the four defaults are built, so it can only remove, reorder or
            ' add to them.
            If UsernameFilterDelegate IsNot Nothing Then UsernameFilterDelegate.Invoke(usernames, Me)
            Return usernames
        End Function

        Private Function GetValidatedPassword(ByVal prop As ObjectProperty, ByVal value As Object) As String
            Dim password = CStr(value)

            ' The delegate may hand back a different string than it was given, and that result
            ' replaces the typed value.
            If Me.PasswordValidatorDelegate IsNot Nothing Then
                password = Me.PasswordValidatorDelegate.Invoke(password, Me)
            End If

            ' When the result differs from the input, for example "ab*" coming back as "ab",
            ' listeners are told the password moved from its stored value to the substitute.
            If Not Object.Equals(value, password) Then
                Me.Password.NotifyValueChanged(Me.Password, New PropertyValueChangedEventArgs(Me.Password, Me.Password.Value, password))
            End If

            Return password
        End Function

    End Class
End Namespace
