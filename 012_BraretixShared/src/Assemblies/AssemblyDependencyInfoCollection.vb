Namespace Assemblies
''' <summary>
''' Represents a collection of <see cref="AssemblyDependencyInfo"/> objects.
''' </summary>
Public Class AssemblyDependencyInfoCollection
    Inherits List(Of AssemblyDependencyInfo)

    ''' <summary>
    ''' Adds a <see cref="AssemblyDependencyInfo"/> to the current assembly.
    ''' </summary>
    ''' <param name="elem"></param>
    Public Overloads Sub Add(ByVal elem As AssemblyDependencyInfo)
        ' Entries are matched by reference. An entry already held for the same assembly is
        ' removed, and the new one goes to the end.
        Dim _info As AssemblyDependencyInfo = GetAssemblyDependencyInfo(elem.Assembly)
        If _info IsNot Nothing Then
            Remove(_info)
        End If

        MyBase.Add(elem)
    End Sub

    ''' <summary>
    ''' Check that the collection contains an entry for the specified assembly.
    ''' </summary>
    ''' <param name="asm"></param>
    ''' <returns></returns>
    Public Function HasAssemblyDependencyInfo(ByVal asm As Reflection.Assembly) As Boolean
        Return Me.Any(Function(info) info.Assembly Is asm)
    End Function

    ''' <summary>
    ''' Gets the <see cref="AssemblyDependencyInfo"/> associated to the specified assembly.
    ''' </summary>
    ''' <param name="asm"></param>
    ''' <returns></returns>
    Public Function GetAssemblyDependencyInfo(ByVal asm As Reflection.Assembly) As AssemblyDependencyInfo
        Return Me.FirstOrDefault(Function(info) info.Assembly Is asm)
    End Function

    ''' <summary>
    ''' Sort the collection according to dependencies between interacting assemblies.
    ''' </summary>
    Public Sub SortByDependencies()
        ' Layered sort: each pass takes every remaining entry whose dependencies inside this
        ' collection are already sorted, keeping their current order. Example: A needs B and B
        ' needs C gives passes C, then B, then A.
        Dim _sortedCollection As New AssemblyDependencyInfoCollection
        Dim _remainingInfos As New List(Of AssemblyDependencyInfo)(Me)

        While _remainingInfos.Count <> 0
            Dim _currentInfos As New List(Of AssemblyDependencyInfo)
            For Each _info As AssemblyDependencyInfo In _remainingInfos
                Dim _hasPendingDependencies As Boolean = False
                For Each _dependency As Reflection.Assembly In _info.Dependencies
                    ' Dependencies on assemblies that have no entry here are ignored. An entry
                    ' that lists its own assembly never becomes ready.
                    If HasAssemblyDependencyInfo(_dependency) AndAlso _
                        Not _sortedCollection.HasAssemblyDependencyInfo(_dependency) Then
                        _hasPendingDependencies = True
                        Exit For
                    End If
                Next _dependency

                If Not _hasPendingDependencies Then
                    _currentInfos.Add(_info)
                End If
            Next _info

            ' A pass that frees nothing means the remaining entries form a cycle. The collection
            ' is still in its original order when this throws.
            If _currentInfos.Count = 0 Then
                Throw New AssemblyDependencySortException(Me,
                                                          "Circular assembly dependencies prevents collection from being sorted.")
            End If

            _currentInfos.ForEach(Sub(elem) _remainingInfos.Remove(elem))
            _sortedCollection.AddRange(_currentInfos)
        End While

        ' Contents are replaced only after every entry has been placed.
        Clear()
        AddRange(_sortedCollection)
    End Sub
End Class
End Namespace
