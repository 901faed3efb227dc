Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class IntellisenseResource

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Braretix.Win.IntellisenseResource", GetType(IntellisenseResource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up the localized string BuiltInObjects.
        '''</summary>
        Friend Shared ReadOnly Property BuiltInObjects() As String
            Get
                Return ResourceManager.GetString("BuiltInObjects", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string IgnoredKeys.
        '''</summary>
        Friend Shared ReadOnly Property IgnoredKeys() As String
            Get
                Return ResourceManager.GetString("IgnoredKeys", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string KeyWords.
        '''</summary>
        Friend Shared ReadOnly Property KeyWords() As String
            Get
                Return ResourceManager.GetString("KeyWords", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Operators.
        '''</summary>
        Friend Shared ReadOnly Property Operators() As String
            Get
                Return ResourceManager.GetString("Operators", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
