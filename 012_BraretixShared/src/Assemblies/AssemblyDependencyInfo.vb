Namespace Assemblies
''' <summary>
''' Represents assembly dependency information.
''' </summary>
Public Class AssemblyDependencyInfo
    ''' <summary>
    ''' Gets the information's owning assembly.
    ''' </summary>
    Public ReadOnly Property Assembly As Reflection.Assembly

    ''' <summary>
    ''' Gets the collection of assembly dependencies.
    ''' </summary>
    Public ReadOnly Property Dependencies As New List(Of Reflection.Assembly)

    ''' <summary>
    ''' Initializes a new <see cref="AssemblyDependencyInfo"/> object.
    ''' </summary>
    ''' <param name="asm"></param>
    Public Sub New(ByVal asm As Reflection.Assembly)
        ' The assembly is fixed here. Dependencies starts as an empty list on each instance, so
        ' callers add to it rather than replace it.
        Assembly = asm
    End Sub
End Class
End Namespace
