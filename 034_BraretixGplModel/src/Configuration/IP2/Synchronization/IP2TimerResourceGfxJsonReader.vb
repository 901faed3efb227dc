' Reads the graphics-side JSON for a timer resource. The configuration step is delegated to the
' base ReadRequestConfiguration under the "Read" key, with a callback that makes the resolver use
' IP2TimerResourceJsonReader for this timer's runtime type.
Option Strict On
Option Infer Off

Imports Braretix.Gpl.Model.Configuration.IP2.Resources
Imports Braretix.Gpl.Model.Configuration.IP2.UIFrontEnd

Namespace Configuration.IP2.Synchronization
#Region "IP2TimerResourceGfxJson"
Public Class IP2TimerResourceGfxJsonReader : Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"
    Public Overloads Property ObjectToRead() As IP2TimerResource
        Get
            Return DirectCast(MyBase.ObjectToRead, IP2TimerResource)
        End Get
        Set(value As IP2TimerResource)
            MyBase.ObjectToRead = value
        End Set
    End Property
#End Region 'Properties

#Region "Methods"

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
        Return GetType(IP2TimerResource).IsAssignableFrom(objectType)
    End Function


    Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
        Me.ReadTimerConfiguration(node)
    End Sub

    Private Sub ReadTimerConfiguration(node As Newtonsoft.Json.Linq.JToken)
        ' The registration uses ObjectToRead's runtime type, so ObjectToRead must be set before
        ' configuration is read.
        ReadRequestConfiguration(node, "Read", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2TimerResourceJsonReader)), True)
    End Sub

#End Region 'Methods

End Class 'IP2TimerResourceGfxJsonReader

#End Region 'IP2TimerResourceGfxJson
End Namespace
