' Keeps one GDI+ Region per value of the Regions enum, each tagged with its type index and
' starting empty. Callers can look up a region by enum value, clear all of them at once, and
' release them when done.
Imports Braretix.Gpl.Graphics.Edit.Enums

Namespace Edit.Mouse
    Public Class TypeRegion
        Private m_TypeIndex As MouseInShape
        Private m_Region As Region

        Public ReadOnly Property TypeIndex() As MouseInShape
            Get
                Return m_TypeIndex
            End Get
        End Property

        Public ReadOnly Property Region() As Region
            Get
                Return m_Region
            End Get
        End Property

        Sub New(ByVal typeIndex As Regions)
            m_TypeIndex = typeIndex
            m_Region = New Region
            m_Region.MakeEmpty()
        End Sub
    End Class

    Public Class TypeRegionCollection
        Private m_Regions() As TypeRegion

        Sub New()
            ' There is one slot per enum name, and lookups index by the enum's numeric value, so
            ' the values must run 0, 1, 2 and so on without gaps.
            ReDim m_Regions(GetType(Regions).GetEnumNames.Length - 1)

            For i As Integer = 0 To m_Regions.GetUpperBound(0)
                ' The integer i converts to the enum, so slot i holds a region whose TypeIndex
                ' equals i.
                m_Regions(i) = New TypeRegion(i)
            Next
        End Sub

        Public Sub MakeEmpty()
            For Each value As TypeRegion In m_Regions
                value.Region.MakeEmpty()
            Next
        End Sub

        Default Public ReadOnly Property Regions(ByVal Index As Regions) As TypeRegion
            Get
                Return m_Regions(Index)
            End Get
        End Property

        ''' <summary>
        ''' Frees each region's GDI+ resources; later lookups return disposed regions.
        ''' </summary>
        Public Sub Dispose()
            For i As Integer = 0 To m_Regions.GetUpperBound(0)
                m_Regions(i).Region.Dispose()
            Next
        End Sub
    End Class
End Namespace
