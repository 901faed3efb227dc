Imports LCADRF32Lib

Namespace Lon.Drf

    ''' <summary>
    ''' Functional profile file (.fpt) of an <see cref="LdrfCatalog"/>: its profiles are read through the
    ''' LonMark resource library under the file's handle.
    ''' </summary>
    Friend Class LdrfProfileFile
        Inherits ProfileFile
        Implements ILdrfFile

        Private m_Handle As Integer

        Public Shadows ReadOnly Property Catalog As LdrfCatalog Implements ILdrfFile.Catalog
            Get
                Return CType(MyBase.Catalog, LdrfCatalog)
            End Get
        End Property

        Public ReadOnly Property Handle As Integer Implements ILdrfFile.Handle
            Get
                Return m_Handle
            End Get
        End Property

        ''' <summary>Reads the profiles and their members.</summary>
        Friend ReadOnly Property DrfResourceManager As New LdrfResourcesClass()

        ''' <summary>Reads the inherit flags and member numbers.</summary>
        Friend ReadOnly Property FileManager As New LdrfFileManagerClass()

        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As LdrfCatalog, handle As Integer)
            MyBase.New(filePath, fileScope, programId, owner)
            m_Handle = handle
        End Sub

        Protected Overrides Sub LoadFpts()
            For Each index As Integer In DrfResourceManager.GetFPTIndexes(m_Handle)
                LonMarkObjects.Add(index, New LdrfProfileLonMarkObject(index, Me))
            Next
        End Sub

    End Class

End Namespace
