Imports System.Resources


Namespace Runtime

    ''' <summary>
    ''' Gives access to current application images.
    ''' </summary>
    ''' <remarks>Only images stored in assemblies of this library can be managed
    ''' by this component</remarks>
    Public NotInheritable Class ResourceImageManager

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Recovers a resource image by its resource name.
        ''' </summary>
        ''' <param name="name">The name of resource to load</param>
        Public Shared Function GetResourceImage(ByVal name As String) As Object

            ' This passes the library's resource manager under the "Network.Win" key. The result
            ' is Object, so callers cast it to Bitmap or Icon themselves.
            Return Braretix.Shared.Runtime.ResourceObjectStore.GetResourceObject(name, "Network.Win", My.Resources.Resources.ResourceManager)

        End Function


    End Class

End Namespace
