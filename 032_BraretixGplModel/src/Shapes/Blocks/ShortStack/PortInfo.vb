' Abstract description of a block port that maps onto one field of a tree node. The base class
' holds the node, the field index and the display name. Derived classes supply the profile index,
' the profile name, the LonMark object and the IO instruction, and they fill m_DisplayName
' themselves, usually with GetDisplayName.
Imports Braretix.Gpl.Model.Platforms.ShortStack.LonMarkProfile
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Compilation.ShortStack
Namespace Shapes.Blocks.ShortStack
    Public MustInherit Class PortInfo

        ''' <summary>
        ''' These fields are public and writable; derived constructors assign m_DisplayName directly
        ''' after the base constructor returns.
        ''' </summary>
        Public m_Field As TreeNodeBase
        Public m_DisplayName As String
        Public m_FieldIndex As Integer

        Public MustOverride ReadOnly Property ProfileIndex As Integer

        Public MustOverride ReadOnly Property ProfileName As String

        Public MustOverride ReadOnly Property ProfileLonMarkObject As ShortStackLonMarkProfileObject

        Public MustOverride ReadOnly Property IOInstruction As ShortStackMultiParametersInstructions

        Public ReadOnly Property Field As TreeNodeBase
            Get
                Return Me.m_Field
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return Me.m_DisplayName
            End Get
        End Property

        Public ReadOnly Property FieldIndex As Integer
            Get
                Return Me.m_FieldIndex
            End Get
        End Property

        Protected Sub New(node As Braretix.Network.Data.Lon.Drf.TreeNodeBase, fieldIndex As Integer)
            m_Field = node
            Me.m_FieldIndex = fieldIndex
        End Sub

        ''' <summary>
        ''' Turns an underscore-separated name into one word with each part capitalised; for
        ''' example, "nvo_temp_x" becomes "NvoTempX".
        ''' </summary>
        Protected Function GetDisplayName(value As String) As String
            ' A name of only spaces gives an empty string. A Nothing value is not guarded and
            ' fails on Trim.
            If String.IsNullOrEmpty(value.Trim(" "c)) Then
                Return String.Empty
            End If

            Dim nameValue As String() = value.Split("_"c)

            For i As Integer = 0 To nameValue.Length - 1
                Select Case nameValue(i).Length
                    ' Empty parts, from leading, trailing or doubled underscores, are kept as they
                    ' are and vanish in the join.
                    Case 0
                    Case 1
                        nameValue(i) = nameValue(i).ToUpper()
                    Case Else
                        ' Only the first character is upper-cased; the rest keeps its original
                        ' case.
                        nameValue(i) = nameValue(i).Substring(0, 1).ToUpper() & nameValue(i).Substring(1)
                End Select
            Next

            Return String.Join("", nameValue)
        End Function

    End Class

End Namespace
