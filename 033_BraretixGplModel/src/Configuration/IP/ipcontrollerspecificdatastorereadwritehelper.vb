Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.IP
    ''' <summary>
    ''' Helper class used to read/write IP controller specific data stores in a consistent fashion.
    ''' </summary>
    Public NotInheritable Class IPControllerSpecificDataStoreReadWriteHelper

        ''' <summary>
        ''' These names define the file format shared by reader and writer; renaming one makes files
        ''' already on devices unreadable.
        ''' </summary>
        Public Const RootElementName As String = "ControllerSpecificDataStore"
        Public Const ProjectIdentifierAttributeName As String = "projectIdentifier"
        Public Const EntriesElementName As String = "Resources"
        Public Const ResourceEntryElementName As String = "Resource"
        Public Const PropertyElementName As String = "Property"
        Public Const ControllerSpecificAttributeName As String = "isSpecific"

        ''' <summary>
        ''' Holds only shared members and is never instantiated.
        ''' </summary>
        Private Sub New()
            'Prevent class instanciation
        End Sub

        ''' <summary>
        ''' Checks if the controller specific data store is supported for a given IP platform.
        ''' </summary>
        ''' <param name="platform">The IP platform.</param>
        ''' <returns>True if the controller specific data store is supported.</returns>
        Public Shared Function IsControllerSpecificDataStoreSupported(platform As IPPlatform) As Boolean
            ' Supported only when the template has a file component with this name and a non-empty
            ' path.
            Return Not String.IsNullOrEmpty(GetDataStoreFilename(platform))
        End Function

        ''' <summary>
        ''' Computes the filename for the controller specific data store on the device.
        ''' </summary>
        ''' <param name="platform">The IP platform.</param>
        ''' <returns>The name of the file.</returns>
        Public Shared Function GetDataStoreFilename(platform As IPPlatform) As String
            ' The component is looked up by the root element name; a component of another type
            ' becomes Nothing and counts as unsupported.
            Dim fileComponent = TryCast(platform.DeviceTemplate.GetComponent(RootElementName), DeviceFileComponent)

            ' Returns String.Empty rather than Nothing, so callers can test with
            ' String.IsNullOrEmpty.
            If fileComponent Is Nothing Then Return String.Empty

            Return fileComponent.FilePath
        End Function

    End Class

End Namespace
