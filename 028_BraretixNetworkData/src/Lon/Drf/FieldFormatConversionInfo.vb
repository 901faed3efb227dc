Namespace Lon.Drf
    ''' <summary>
    ''' This is the conversion for one field of a structured type, and it shares the converter of
    ''' its root format.
    ''' </summary>
    Public Class FieldFormatConversionInfo
        Inherits FormatConversionInfo

        Private m_FieldName As String

        ''' <summary>
        ''' Gets the name of the field this conversion is used for.
        ''' </summary>
        ''' <value>The access path to the field inside of this type.</value>
        ''' <remarks>If the access path points to a field that is inside a nested type, with an array index, the syntax is as follow: <c>&lt;FieldName>&lt;Dot>&lt;NestedTypeFieldName>&lt;SquareOpen>&lt;Index>&lt;SquareClose>&lt;Dot>&lt;NestedTypeFieldName></c>. Eg.: mode_status.pri_comp_stage_stat[4].energized </remarks>
        Public ReadOnly Property FieldName() As String
            Get
                Return m_FieldName
            End Get
        End Property

        Private m_RootFormat As RootFormatConversionInfo

        ''' <summary>
        ''' Gets the <see cref="FormatConverter"/> used inside this <see cref="FormatConversionInfo" />.
        ''' </summary>
        ''' <value>A <see cref="FormatConverter">format converter</see>.</value>
        Public Overrides ReadOnly Property FormatConverter() As FormatConverter
            Get
                ' rootFormat must not be Nothing, because both FormatConverter and the node
                ' fallback in Units go through it.
                Return m_RootFormat.FormatConverter
            End Get
        End Property


        ''' <summary>
        ''' Gets the units used inside this <see cref="FormatConversionInfo" />.
        ''' </summary>
        ''' <value>A <see langword="String" /> representing the units used in this conversion.</value>
        ''' <remarks>The units are given as DRF string source and thus need a conversion to get XML <see cref="Braretix.Network.Data.Units.Unit">unit</see> if one want to get the string from another language.</remarks>
        Public Overrides ReadOnly Property Units() As String
            Get
                Dim lang As String

                ' Get the string id of the unit based on the language information
                If Me.LanguageIndex <= 0 Then
                    ' An index of zero or less means no unit string is referenced in the language
                    ' file.
                    lang = String.Empty
                Else
                    lang = DrfManager.GetResourceString(Me.LanguageScope, Me.ProgramId, Me.LanguageIndex)
                End If

                ' If the string Unit is not known, try to get it from the node 
                ' Getting string unit from nodes should be the last hope as it does not
                ' represent the format extensions
                If String.IsNullOrEmpty(lang) Then

                    ' Get the type root
                    Dim root = Me.FormatConverter.TypeRootNode

                    ' Get the node according to its path
                    Dim node = root.GetNodeFromPath(Me.FieldName)

                    ' If the node exists, get the unit from the field node
                    If node IsNot Nothing Then
                        ' The field path is resolved under the root type node. A path that matches
                        ' no node leaves lang as it was, either empty or Nothing.
                        lang = node.NodeInfo.Units
                    End If
                End If

                Return lang
            End Get
        End Property


        ''' <summary>
        ''' Multiplier, offset and language data go through the base properties. The root format is
        ''' kept so that the converter is always the root's.
        ''' </summary>
        Public Sub New(ByVal rootFormat As RootFormatConversionInfo, ByVal fieldName As String, ByVal multiplier As Double, ByVal offset As Double, ByVal languageScope As FileScope, ByVal languageIndex As Integer, ByVal programId As ProgramIdInfo)
            Me.m_RootFormat = rootFormat
            Me.m_FieldName = fieldName
            MyBase.Multiplier = multiplier
            MyBase.Offset = offset
            MyBase.LanguageScope = languageScope
            MyBase.LanguageIndex = languageIndex
            MyBase.ProgramId = programId
        End Sub
    End Class
End Namespace
