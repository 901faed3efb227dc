' A generic extension point that adds no behaviour to IPGenericExtensionPoint. Its attributes give
' it a default name and route JSON output through IP2GenericExtensionPointJsonWriter.
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.Themis
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json

Namespace Configuration.IP2

    ''' <summary>
    ''' Represents the generic extensions point.
    ''' </summary>
    <Serializable()>
    <DefaultName("Generic Extension Point")>
    <PlatformInheritedSurrogate()>
    <ObjectJsonWriter(GetType(IP2GenericExtensionPointJsonWriter))>
    Public Class IP2GenericExtensionPoint
        Inherits IPGenericExtensionPoint

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Forwards deserialization to the base so that its saved state is restored.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
