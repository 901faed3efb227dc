Option Strict On
Option Explicit On

' The callers sit in UI.UIPlatforms.IP.EnOcean, where a bare My would find 039's IP.My first.
Namespace UI.UIPlatforms.IP.EnOcean.My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, images, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module UI_Strings

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Braretix.Gpl.UI_Strings", GetType(UI_Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property General_DeviceMustBePresent() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBePresent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WirelessModuleConfiguration_Learn_WhileDebugActive() As String
            Get
                Return ResourceManager.GetString("WirelessModuleConfiguration_Learn_WhileDebugActive", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
