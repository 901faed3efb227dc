Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Lon.Drf
    ''' <summary>
    ''' Wrapper for a XML DRF Profile file contained in a Xml DRF directory.
    ''' </summary>
    ''' <remarks></remarks>
    Class XmlProfileFile
        Inherits ProfileFile

#Region "Construction"

        ''' <summary>
        ''' Creates a new instance of <see cref="XmlProfileFile"/>.
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <param name="fileScope"></param>
        ''' <param name="programId"></param>
        ''' <param name="owner"></param>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As XmlCatalog, node As XmlNode)
            ' The file path is passed as empty and the node is not kept. Profiles are never read
            ' from XML catalogs.
            MyBase.New(String.Empty, fileScope, programId, owner)
        End Sub

#End Region

#Region "Load"

        ''' <summary>
        ''' Load the fpt's
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub LoadFpts()
            ' Any attempt to load profiles from an XML catalog ends here.
            Throw New NotImplementedException("Functional Profiles are not yet supported by Xml DRFs.")
        End Sub

#End Region

    End Class
End Namespace
