Namespace CodeLibrary

    ''' <summary>
    ''' Defines the type of CodeLibraryNode corresponding to a project
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class CodeLibraryProject
        Inherits CodeLibraryNode


#Region "Constructor"

        ''' <summary>
        ''' Leaves Name as Nothing. Set it before reading Path, since IO.Path.Combine rejects a
        ''' Nothing segment.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a new instance of CodeLibraryProject with the specified name.
        ''' </summary>
        ''' <param name="name">The name of the code library project</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal name As String)
            ' The name is the last Path segment without extension; the project link adds the
            ' extension of its file.
            MyBase.New(name)
        End Sub

#End Region


#Region "Properties"
        ''' <summary>
        ''' Gets an instance of a Project object.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property Project() As Project

#End Region

    End Class


End Namespace
