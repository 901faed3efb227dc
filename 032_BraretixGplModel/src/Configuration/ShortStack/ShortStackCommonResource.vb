Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Base class representing resources with manually handled configuration properties
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <PlatformResource(GetType(ShortStackPlatform))> _
    Public MustInherit Class ShortStackCommonResource
        Inherits ShortStackResource

#Region "Constructor"
        ''' <summary>
        ''' Creates an instance of <see cref="ShortStackCommonResource"/>
        ''' </summary>
        ''' <param name="index"></param>
        ''' <remarks></remarks>
        Protected Sub New(index As Integer)
            ' The index is passed unchanged to the base resource.
            MyBase.New(index)
        End Sub
        ''' <summary>
        ''' Deserialization constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' Subclasses must chain to this constructor so their state is restored by the base
            ' class.
            MyBase.New(info, context)
        End Sub
#End Region
#Region "Capabilities"
        ''' <summary>
        ''' Fixed for every subclass: these resources keep their index and cannot be renumbered or
        ''' swapped with another.
        ''' </summary>
        Public Overrides Function CanBeRenumbered() As Boolean
            Return False
        End Function
        Public Overrides Function CanBeSwapped() As Boolean
            Return False
        End Function

#End Region
    End Class
End Namespace
