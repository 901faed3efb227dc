' Represents one LCD screen user as an access right name plus a password. The access right is
' stored as the enum member's name and copied into Name whenever a change to it is reported. The
' selectable rights come from GetUsernames, with an optional filter. Passwords must pass the
' letters-and-digits rule and then an optional validator delegate that may replace the value.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' User Proxy Component
    ''' </summary>
    <Serializable>
    <XmlElementName("User")>
    <DisplayName("")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class LcdScreenUserInfo
        Inherits [Shared].Properties.Component

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of String)(Me, "AccessRight"))
            AddProperty(New GenericProperty(Of String)(Me, "Password"))
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)

            MyBase.OnPropertyChanged(e)

            ' Name takes the AccessRight text after each reported change, so a user name set
            ' earlier is replaced once AccessRight changes.
            If e.Property Is AccessRight Then
                Name.Value = AccessRight.Value
            End If
        End Sub

        Public Shared Function GetAccessRightName(user As LcdUserAccessRight) As String
            ' Enum.GetName returns Nothing for a value that is not a defined member of
            ' LcdUserAccessRight.
            Return [Enum].GetName(GetType(LcdUserAccessRight), user)
        End Function

#End Region ' Methods 

#Region " Overrides "

        Public Sub New()
            ' Nothing for the moment. Do it in the Project wizards.
        End Sub

        Public Sub New(userName As String, accessRight As LcdUserAccessRight, password As String)
            Name.Value = userName
            ' The right is stored by name, so Admin is held as the text Admin rather than its
            ' number.
            Me.AccessRight.Value = LcdScreenUserInfo.GetAccessRightName(accessRight)
            Me.Password.Value = password
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region ' Overrides 

#Region " Properties "

        <XmlRepresentation(XmlRepresentation.Element)>
        <Operational(False, PropertyOperationState.All)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Element)>
        <DisplayName("Name")>
        <CustomEnumProvider("GetUsernames", False, True)>
        Public ReadOnly Property AccessRight As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("AccessRight"), GenericProperty(Of String))
            End Get
        End Property
        ''' <summary>
        ''' The pattern allows only ASCII letters and digits, and because of the * it also accepts
        ''' an empty password. CustomValidator names GetValidatedPassword as text, so the method
        ''' name and that string must stay in step.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Element)>
        <RegexValidator("^[a-zA-Z0-9]*$", "Invalid characters in password." & vbCrLf & "Password must be a combination of letters and/or numbers.")>
        <CustomValidator("GetValidatedPassword")>
        Public ReadOnly Property Password As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("Password"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets of sets the delegate used to filter the possibles users.
        ''' </summary>
        Public Property UsernameFilterDelegate As Action(Of List(Of PropertyEnumMember), LcdScreenUserInfo)

        ''' <summary>
        ''' Gets or sets the delegate used to validate the password
        ''' </summary>
        Public Property PasswordValidatorDelegate As Func(Of String, LcdScreenUserInfo, String)

#End Region 'Properties

#Region " Methods "

        ''' <summary>
        ''' Counting down from Admin to ReadOnly1 lists the rights from the highest numeric value to
        ''' the lowest. Each member is valued with that number and labelled with its enum name.
        ''' </summary>
        Private Function GetUsernames() As List(Of PropertyEnumMember)
            'Create an empty enum list
            Dim users As New List(Of PropertyEnumMember)
            'Creates an enumeration for all accessRights
            For rightLevel As Integer = LcdUserAccessRight.Admin To LcdUserAccessRight.ReadOnly1 Step -1
                'Adds it to the list
                users.Add(New PropertyEnumMember(rightLevel, GetAccessRightName(CType(rightLevel, LcdUserAccessRight))))
            Next
            ' Because the filter is an Action, it can only act by editing this same list in place.
            If (Not UsernameFilterDelegate Is Nothing) Then
                UsernameFilterDelegate.Invoke(users, Me)
            End If
            Return users

        End Function

        Private Function GetValidatedPassword(prop As ObjectProperty, value As Object) As String
            Dim validatedValue As String = CType(value, String)

            If (Not PasswordValidatorDelegate Is Nothing) Then
                validatedValue = PasswordValidatorDelegate.Invoke(validatedValue, Me)
            End If

            ' When the delegate alters the value, a change from the current Password value to the
            ' altered one is reported. For example, if it turns abc1 into ABC1, that change is
            ' notified and ABC1 is returned.
            If Not Object.Equals(value, validatedValue) Then
                Password.NotifyValueChanged(Password, New PropertyValueChangedEventArgs(Password, Password.Value, validatedValue))
            End If
            Return validatedValue
        End Function

#End Region 'Methods

    End Class

End Namespace
