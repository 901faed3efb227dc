Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' At most one instance per target, since AllowMultiple is False.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False)>
    Public Class SupportsSmartSenseInternalModuleAttribute
        Inherits Attribute

        ''' <summary>
        ''' Gets whether or not the model or mode of the project supports SmartSense internal module functionnality.
        ''' </summary>
        Private _IsSupported As Boolean
        Public ReadOnly Property IsSupported() As Boolean
            Get
                Return _IsSupported
            End Get
        End Property

        ''' <summary>
        ''' Using the attribute without an argument marks the target as supported.
        ''' </summary>
        Public Sub New()
            MyClass.New(True)
        End Sub

        Public Sub New(isSupported As Boolean)
            _IsSupported = isSupported
        End Sub
    End Class
End Namespace
