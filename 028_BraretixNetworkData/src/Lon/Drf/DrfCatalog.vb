Namespace Lon.Drf
    ''' <summary>
    ''' Represent a collection of resource files based on the source of files.
    ''' </summary>
    ''' <remarks>
    ''' This class is used as a base class, providing common properties such as the <see cref="DrfCatalog.Type"/> and methods such as <see cref="DrfCatalog.Initialize()"/> or <see cref="DrfCatalog.GetFileFromProgramId(Of T)(FileScope, ProgramIdInfo, Boolean)"/>.
    ''' </remarks>
    Friend MustInherit Class DrfCatalog
        ''' <summary>
        ''' The type of <see cref="DrfCatalog"/>.
        ''' </summary>
        ''' <value>The <see cref="DrfCatalogSourceType">type</see> of catalog.</value>
        Public MustOverride ReadOnly Property Type() As DrfCatalogSourceType

        ''' <summary>
        ''' Initializes the <see cref="DrfCatalog"/>.
        ''' </summary>
        Friend MustOverride Sub Initialize()


        ''' <summary>
        ''' Add folders to the <see cref="DrfCatalog"/> by scanning all files in the file system. This is only possible for a <see cref="DrfCatalogSourceType.Local"/> catalog.
        ''' </summary>
        ''' <param name="paths"> 
        ''' An array of paths that the files will be scanned from. 
        ''' The scanned files will also be processed by the <see cref="ResourceIndex"/>.
        ''' </param>
        ''' <exception cref="System.InvalidOperationException">The <see cref="DrfCatalog"/> type is <b>not</b> <see cref="DrfCatalogSourceType.Local"/>.</exception>
        Friend MustOverride Sub AddFolders(ByVal ParamArray paths As String())

        ''' <summary>
        ''' Remove folders from the <see cref="DrfCatalog"/>. This is only possible for a <see cref="DrfCatalogSourceType.Local"/> catalog.
        ''' </summary>
        ''' <param name="paths">An array of paths to remove from the <see cref="ResourceIndex"/>.</param>
        Friend MustOverride Sub RemoveFolders(ByVal ParamArray paths As String())

        ''' <summary>
        ''' Gets all files of type <typeparamref name="T"/>. Every subclass <b>must</b> implement this method.
        ''' </summary>
        ''' <typeparam name="T">The type of file to search.</typeparam>
        ''' <returns>A <see cref="List(Of T)"/> containing <typeparamref name="T"/> files or Nothing.</returns>
        Friend MustOverride Function GetAllFiles(Of T As DrfFile)() As List(Of T)

        ''' <summary>
        ''' Tries to find specific <typeparamref name="T"/> file. 
        ''' </summary>
        ''' <typeparam name="T">The file type to search (ex: T can be <see cref="LanguageFile"/>, <see cref="FormatFile"/>, <see cref="TypeFile"/>...).</typeparam>
        ''' <param name="scope">The scope of the file.</param>
        ''' <param name="programId">The program id of the file.</param>
        ''' <param name="throwError">(Optional) If set to <see langword="True"/> (Default), an exception is thrown if the file is not found. Otherwise, the function returns Nothing.</param>
        ''' <returns>The <typeparamref name="T"/> that inherits from <see cref="DrfFile"/> or Nothing.</returns>
        ''' <exception cref="DrfFileException">No <typeparamref name="T"/> file found for the scope, program id given on <paramref name="throwError"/> is True.</exception>
        Friend MustOverride Function GetFileFromProgramId(Of T As DrfFile)(ByVal scope As FileScope, ByVal programId As ProgramIdInfo, Optional ByVal throwError As Boolean = True) As T


    End Class
End Namespace
