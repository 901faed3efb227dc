' Pairs a reflected method with the object it runs on, a string key and the ActionAttribute that
' marked it, so a command can be found by key and run later through Invoke.
Namespace UI.Enums
    ''' <summary>
    ''' Command that can be used to populate the combo item
    ''' </summary>
    Public Class Command
        Private m_Key As String
        Private m_MethodOwner As Object
        Private m_Method As Reflection.MethodInfo
        Private m_Attribute As Scheduler.UI.Enums.Attributes.ActionAttribute

        Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property

        Public Property Method() As System.Reflection.MethodInfo
            Get
                Return m_Method
            End Get
            Set(ByVal value As System.Reflection.MethodInfo)
                m_Method = value
            End Set
        End Property

        Public Property MethodOwner() As Object
            Get
                Return m_MethodOwner
            End Get
            Set(ByVal value As Object)
                m_MethodOwner = value
            End Set
        End Property

        Public Property Attribute As Scheduler.UI.Enums.Attributes.ActionAttribute
            Get
                Return m_Attribute
            End Get
            Set(ByVal value As Scheduler.UI.Enums.Attributes.ActionAttribute)
                m_Attribute = value
            End Set
        End Property

        Public Sub New(ByVal owner As Object, ByVal method As System.Reflection.MethodInfo, ByVal key As String, ByVal att As Attributes.ActionAttribute)
            Me.Method = method
            Me.MethodOwner = owner
            Me.Key = key
            Me.Attribute = att
        End Sub

        ''' <summary>
        ''' Runs the stored method on MethodOwner with the given arguments. These must match the
        ''' method's parameters in count and type, and any exception the method throws arrives
        ''' wrapped in a TargetInvocationException.
        ''' </summary>
        Public Sub Invoke(ByVal args() As Object)
            Method.Invoke(MethodOwner, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.InvokeMethod Or System.Reflection.BindingFlags.NonPublic, Nothing, args, Nothing)
        End Sub
    End Class
End Namespace
