' Lets a subclass read or write several configuration properties as one batch. It does this by
' gathering all their elements into one flat list that can be sorted by memory offset. The
' parameterless Read overload reads without forcing a read from the device.
Namespace Lon
    Public MustInherit Class MultipleConfigurationPropertyManager

        Public MustOverride Sub Write()

        Public MustOverride Sub Read(ByVal forceReadFromDevice As Boolean)

        Private m_ConfigurationPropertyElements As List(Of ConfigurationPropertyElement)

        Public ReadOnly Property ConfigurationPropertyElements() As List(Of ConfigurationPropertyElement)
            Get
                Return m_ConfigurationPropertyElements
            End Get
        End Property

        Protected Sub New()
            m_ConfigurationPropertyElements = New List(Of ConfigurationPropertyElement)()
        End Sub

        ''' <summary>
        ''' Elements are appended in the property's own order, and adding the same property twice
        ''' adds its elements twice.
        ''' </summary>
        Public Sub AddConfigurationProperty(ByVal configurationProperty As ConfigurationProperty)
            For Each element As ConfigurationPropertyElement In configurationProperty.Elements
                m_ConfigurationPropertyElements.Add(element)
            Next
        End Sub

        Public Sub Read()
            Me.Read(False)
        End Sub

        ''' <summary>
        ''' Sorts the list in place by MemoryOffset, lowest first, using the default comparer.
        ''' </summary>
        Protected Sub SortByOffset()
            ConfigurationPropertyElements.Sort(AddressOf OnSortElementsByOffset)
        End Sub

        Private Function OnSortElementsByOffset(ByVal element1 As ConfigurationPropertyElement, ByVal element2 As ConfigurationPropertyElement) As Integer
            Return Comparer.Default.Compare(element1.MemoryOffset, element2.MemoryOffset)
        End Function


    End Class
End Namespace
