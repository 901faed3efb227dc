Option Explicit On
Option Strict On

Namespace Lon.Drf
    Public MustInherit Class ProfileFile
        Inherits DrfFile

#Region "Abstract definitions"

        Protected MustOverride Sub LoadFpts()

#End Region

#Region "Fields"

        Private m_LonMarkObjects As Generic.Dictionary(Of Integer, ProfileLonMarkObject)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Template objects load on first access. The dictionary is assigned before LoadFpts so the
        ''' override can fill it through this property without triggering a second load.
        ''' </summary>
        Public ReadOnly Property LonMarkObjects() As Generic.Dictionary(Of Integer, ProfileLonMarkObject)
            Get
                If m_LonMarkObjects Is Nothing Then
                    m_LonMarkObjects = New System.Collections.Generic.Dictionary(Of Integer, ProfileLonMarkObject)()
                    LoadFpts()
                End If
                Return m_LonMarkObjects
            End Get
        End Property

#End Region

#Region "Constructors"

        Friend Sub New(ByVal filePath As String, ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal owner As DrfCatalog)
            MyBase.New(filePath, fileScope, programId, owner)
        End Sub

#End Region

    End Class
End Namespace
