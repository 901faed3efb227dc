' Builds, once at construction, a table that maps each network variable position of a device
' template to the number of the SNVT descriptor table entry it uses. The constructor calls
' CreateMappingTable, which gets the variables from GetSortedListvariables ordered by Index and
' walks them in that order. GetDescriptionTableNumber then reads the result. Loaded tells whether
' building succeeded. After a failure the mapping array may be unset or only partly filled, so
' lookups only make sense once Loaded is True.
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Lon.Lns
    Public Class LnsSnvtTableTemplate

#Region "Fields"

        ''' <summary>
        ''' Becomes True as soon as any variable name contains a bracket, that is, once any variable
        ''' is an array element.
        ''' </summary>
        Private m_ContainArrayVariable As Boolean = False
        ''' <summary>
        ''' Accumulated as an OR of IsChangeableType over every variable that gets mapped.
        ''' </summary>
        Private m_ContainChangeableType As Boolean = False
        Private m_Loaded As Boolean = False
        ''' <summary>
        ''' Set True when building starts and reset to False only on success, so it stays True after
        ''' a failed build.
        ''' </summary>
        Private m_Loading As Boolean = False
        ''' <summary>
        ''' Indexed by position in the index-sorted variable list, and each entry holds the
        ''' descriptor table number for that position.
        ''' </summary>
        Private m_MappingTable() As Integer


#End Region

#Region "Properties"


        Public Property Loaded As Boolean
            Private Set(value As Boolean)
                m_Loaded = value
            End Set
            Get
                Return m_Loaded
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets the ContainArrayVariable.
        ''' </summary>
        Public Property ContainArrayVariable As Boolean
            Private Set(value As Boolean)
                m_ContainArrayVariable = value
            End Set
            Get
                Return m_ContainArrayVariable
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a boolean indicating if the array contains the field ChangeableType
        ''' </summary>
        Public Property ContainChangeableType As Boolean
            Private Set(value As Boolean)
                m_ContainChangeableType = value
            End Set
            Get
                Return m_ContainChangeableType
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the LnsDeviceTemplate.
        ''' </summary>
        Public Property DeviceTemplate() As LnsDeviceTemplate
            Private Set(value As LnsDeviceTemplate)
                m_DeviceTemplate = value
            End Set
            Get
                Return m_DeviceTemplate
            End Get
        End Property
        Private m_DeviceTemplate As LnsDeviceTemplate

#End Region

#Region "Constructors"

        Public Sub New(value As LnsDeviceTemplate)
            MyBase.New()
            DeviceTemplate = value
            ' A failure inside CreateMappingTable is logged and not raised, so construction still
            ' completes with Loaded False.
            Loaded = CreateMappingTable()
        End Sub

#End Region

#Region " Methods "

        Private Function CreateMappingTable() As Boolean
            m_Loading = True
            Try
                ' Given a mapping index, it returns the SNVT table number.
                Dim sorted As SortedDictionary(Of Integer, LnsNetworkVariable) = GetSortedListvariables()
                ' One slot per variable; with zero variables this is an empty array and the loop
                ' below does not run.
                ReDim m_MappingTable(sorted.Count - 1)

                ' Starts at -1 so the first plain variable, or the first [0] element, receives
                ' table number 0.
                Dim tableNumber As Integer = -1
                For i As Integer = 0 To sorted.Count - 1
                    ' sorted(i) looks up the key i rather than a position, so indexes must run
                    ' from 0 to Count-1 without gaps; a missing key throws and the catch below
                    ' returns False.
                    Dim v As LnsNetworkVariable = sorted(i)
                    m_ContainChangeableType = m_ContainChangeableType Or v.IsChangeableType
                    If v.ProgrammaticName.Contains("[") Then
                        m_ContainArrayVariable = True
                        ' All elements of one array share a table number because only the [0]
                        ' element advances the counter. For example, names a, b[0], b[1], c map to
                        ' 0, 1, 1, 2.
                        tableNumber += IIf(v.ProgrammaticName.Contains("[0]"), 1, 0)
                    Else
                        tableNumber += 1
                    End If
                    m_MappingTable(i) = tableNumber
                Next
                m_Loading = False
                Return True
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Return False
            End Try
        End Function

        Private Function GetSortedListvariables() As SortedDictionary(Of Integer, LnsNetworkVariable)
            Dim variables As List(Of NetworkVariable) = ObjectTools.GetAllObjectsFromQuery(Of NetworkVariable)(DeviceTemplate, "LonMarkObjects/NetworkVariables")
            ' Sorting the variables using the index of the variable.
            Dim sorted As New SortedDictionary(Of Integer, LnsNetworkVariable)
            For Each item As LnsNetworkVariable In variables
                ' SortedDictionary.Add throws on a repeated key, so no Index may appear twice
                ' across this query and the loop below.
                sorted.Add(item.Index, item)
            Next
            ' Adds the template's own NetworkVariables after the LonMarkObjects variables from the
            ' query.
            For Each v As LnsNetworkVariable In DeviceTemplate.NetworkVariables
                sorted.Add(v.Index, v)
            Next
            Return sorted
        End Function

        Public Function GetDescriptionTableNumber(index As Byte) As Byte
            ' The Byte parameter caps lookups at 255, and an index past the end of the array
            ' throws IndexOutOfRangeException.
            Return m_MappingTable(index)
        End Function


#End Region

    End Class
End Namespace
