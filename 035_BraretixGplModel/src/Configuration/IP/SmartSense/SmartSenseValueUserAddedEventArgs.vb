' Event data for a user added to a value: it carries the value, the user and whether that user is
' the value's first.
Namespace Configuration.IP.SmartSense
    Public Class SmartSenseValueUserAddedEventArgs
        Inherits SmartSenseValueUserEventArgs

        Public ReadOnly Property IsFirstUser As Boolean

        Public Sub New(value As SmartSenseValue, user As ISmartSenseValueUser, isFirstUser As Boolean)
            MyBase.New(value, user)
            Me.IsFirstUser = isFirstUser
        End Sub
    End Class
End Namespace
