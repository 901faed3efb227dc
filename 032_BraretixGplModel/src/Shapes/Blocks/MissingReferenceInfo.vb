' Records a type name, the assembly it belongs to, and optionally a separate assembly name
' reported as missing. All three are fixed at construction. GetMissingAssemblyName returns the
' separate name when one was given and otherwise the type's own assembly name.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Drawing
Imports Braretix.Shared.Collections
Imports System.ComponentModel

Namespace Shapes.Blocks

    Public Class MissingReferenceInfo

        Private m_TypeName As String
        Private m_AssemblyName As String
        Private m_MissingReferenceAssemblyName As String

        Public ReadOnly Property TypeName() As String
            Get
                Return m_TypeName
            End Get
        End Property

        Public ReadOnly Property AssemblyName() As String
            Get
                Return m_AssemblyName
            End Get
        End Property

        Public ReadOnly Property MissingReferenceAssemblyName() As String
            Get
                Return m_MissingReferenceAssemblyName
            End Get
        End Property

        Public Sub New(ByVal typeName As String, ByVal assemblyName As String)
            m_TypeName = typeName
            m_AssemblyName = assemblyName
            ' Setting String.Empty here makes GetMissingAssemblyName fall back to AssemblyName.
            m_MissingReferenceAssemblyName = String.Empty
        End Sub

        Public Sub New(ByVal typeName As String, ByVal assemblyName As String, ByVal missingReferenceAssemblyName As String)
            m_TypeName = typeName
            m_AssemblyName = assemblyName
            m_MissingReferenceAssemblyName = missingReferenceAssemblyName
        End Sub

        Public Function GetMissingAssemblyName() As String
            ' For example, a null or empty third argument, or the two-argument constructor, both
            ' return AssemblyName; a non-empty third argument is returned as given.
            If String.IsNullOrEmpty(m_MissingReferenceAssemblyName) Then
                Return m_AssemblyName
            End If
            Return m_MissingReferenceAssemblyName
        End Function

    End Class

End Namespace
