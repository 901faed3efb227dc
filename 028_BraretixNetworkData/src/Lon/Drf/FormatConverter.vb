Option Explicit On
Option Strict On
Imports System
Imports System.Collections
Imports Braretix.Shared
Imports Braretix.Shared.Data
Imports Braretix.Shared.Runtime

Namespace Lon.Drf

    ''' <summary>
    ''' Holds the format definitions of one type name from a format file. The general, SI and US
    ''' defaults are chosen from among them.
    ''' </summary>
    Public Class FormatConverter


#Region "Fields"

        Private m_TypeName As String
        Private m_FormatFile As FormatFile
        Private m_DefaultFormatSelector As DefaultFormatSelector
        Private m_TypeRootNode As TreeNodeBase

#End Region

#Region "Properties"

        Public ReadOnly Property TypeName() As String
            Get
                Return m_TypeName
            End Get
        End Property

        Public ReadOnly Property Formats() As Dictionary(Of String, RootFormatConversionInfo)
            Get
                Return m_DefaultFormatSelector.Formats
            End Get
        End Property

        Public ReadOnly Property DefaultFormat() As RootFormatConversionInfo
            Get
                Return m_DefaultFormatSelector.DefaultFormat
            End Get
        End Property

        Public ReadOnly Property TypeRootNode() As TreeNodeBase
            Get
                If m_TypeRootNode Is Nothing Then
                    ' The prefix check is case-sensitive, so the tree chosen depends on the casing
                    ' of the type name given at construction. Names starting with SNVT or UNVT use
                    ' the network variable tree, and all others use the configuration property
                    ' tree. The root is cached once found, but a Nothing result is looked up again
                    ' on the next access.
                    If TypeName.StartsWith("SNVT") OrElse TypeName.StartsWith("UNVT") Then
                        m_TypeRootNode = DrfManager.GetTypeTreeRootNode(m_FormatFile.Scope, m_FormatFile.ProgramId, m_TypeName, TypeTreeSource.NetworkVariable)
                    Else
                        m_TypeRootNode = DrfManager.GetTypeTreeRootNode(m_FormatFile.Scope, m_FormatFile.ProgramId, m_TypeName, TypeTreeSource.ConfigurationProperty)
                    End If
                End If
                Return m_TypeRootNode
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal formatFile As FormatFile, ByVal typeName As String, ByVal formats As Generic.List(Of String))
            m_FormatFile = formatFile
            m_TypeName = typeName
            m_DefaultFormatSelector = New DefaultFormatSelector(Me, formatFile, formats)
        End Sub

#End Region

#Region "GetConversionInfo"

        ''' <summary>
        ''' Format names are matched in lower case. A name without "#" gets one retry with "#SI"
        ''' appended, so "x" tries "x" and then "x#si". A name that already holds "#" returns
        ''' Nothing when absent, which ends the recursion.
        ''' </summary>
        Public Function GetFormatConversion(ByVal formatName As String) As FormatConversionInfo
            If Formats.ContainsKey(formatName.ToLower()) Then
                Return Formats(formatName.ToLower())
            End If
            If formatName.Contains("#") = False Then
                Return GetFormatConversion(formatName & "#SI")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Falls back to the general default when there is no SI default.
        ''' </summary>
        Public Function GetDefaultSIConversion() As FormatConversionInfo
            If m_DefaultFormatSelector.DefaultSIFormatsExists = True Then
                Return m_DefaultFormatSelector.DefaultFormatSI
            End If
            Return m_DefaultFormatSelector.DefaultFormat
        End Function

        ''' <summary>
        ''' Falls back to the general default when there is no US default.
        ''' </summary>
        Public Function GetDefaultUSConversion() As FormatConversionInfo
            If m_DefaultFormatSelector.DefaultUSFormatExists = True Then
                Return m_DefaultFormatSelector.DefaultFormatUS
            End If
            Return m_DefaultFormatSelector.DefaultFormat
        End Function

#End Region

    End Class
End Namespace
