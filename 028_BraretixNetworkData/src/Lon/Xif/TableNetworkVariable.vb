' Extends NetworkVariable with extra loading and file data, and turns itself into a plain
' NetworkVariable through GetInstance. Its default constructor lays out lines from the
' VariableLines enum, the same layout GetInstance gives the copy, so Lines.Copy can match every
' line by index.
Namespace Lon.Xif

    Public Class TableNetworkVariable
        Inherits NetworkVariable

        Public Property ServiceTypeLoaded As Boolean = False

        Public Property DefaultValueFormat As TypeFormatInfo

        Public Property FptName As String

        Private m_Items As New List(Of NetworkVariable)

        ''' <summary>
        ''' Check variable in Fpt file
        ''' </summary>
        Public Property FptChecked As Integer = 0


        Public Property LonMarkObjectTypeIndex As Integer

        ''' <summary>
        ''' Name of C File
        ''' </summary>
        Public Property CFileName As String

        Public ReadOnly Property Items As List(Of NetworkVariable)
            Get
                Return m_Items
            End Get
        End Property

        Public Property Array As Integer = 0

        Public Sub New()
            MyBase.New(New Lines(GetType(VariableLines)))
        End Sub

        Public Sub New(value As Lines)
            MyBase.New(value)
        End Sub

        Public Function GetInstance() As NetworkVariable

            ' The copy gets fresh Lines built from VariableLines, and Lines.Copy then moves the
            ' field values across line by line, so this variable's Lines must follow that enum
            ' too.
            Dim cpI As New NetworkVariable(New Lines(GetType(VariableLines)))

            cpI.Lines.Copy(Me.Lines)
            cpI.Format = Me.Format
            cpI.Length = Me.Length
            cpI.MaxLength = Me.MaxLength
            ' A Nothing RawValue is not carried over, so in that case the copy keeps whatever
            ' RawValue its constructor gave it.
            If Me.RawValue IsNot Nothing Then cpI.RawValue = Me.RawValue
            cpI.TypeScope = Me.TypeScope
            Return cpI
        End Function

    End Class
End Namespace
