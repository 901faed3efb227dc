' Holds a list of resource usage entries that also serves as its own resource container. It
' exposes itself as the container's resource sequence, finds one entry by runtime type and index,
' and counts configurable entries.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections


Namespace CodeLibrary
    <Serializable()> _
    Public Class ResourceCollection
        Inherits PowerList(Of ResourceUsageInfo)
        Implements IResourceContainer

        Private ReadOnly Property IResourceContainer_Resources As IEnumerable(Of ResourceUsageInfo) Implements IResourceContainer.Resources
            Get
                Return Me
            End Get
        End Property

        Public Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)

            MyBase.New(info, context)

        End Sub

        Public Function GetResource(resourceType As Type, index As Integer) As ResourceUsageInfo Implements IResourceContainer.GetResource

            For Each item As ResourceUsageInfo In Me
                ' Is compares exact runtime types, so an entry whose class derives from
                ' resourceType never matches. The first entry matching both type and index wins,
                ' and Nothing is returned when none does.
                If item.GetType() Is resourceType AndAlso item.Index = index Then
                    Return item
                End If
            Next

            Return Nothing

        End Function

        Public ReadOnly Property NumberOfConfigurableResources As Integer
            Get

                Dim count As Integer

                For Each resource In Me
                    ' TypeOf also counts subclasses of ConfigurableResource, unlike the exact type
                    ' match in GetResource.
                    If TypeOf (resource) Is ConfigurableResource Then
                        count += 1
                    End If
                Next

                Return count

            End Get
        End Property

    End Class
End Namespace
