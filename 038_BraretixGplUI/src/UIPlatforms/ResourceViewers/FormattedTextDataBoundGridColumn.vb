' Read-only data-bound text column that reuses the base class's query and property unwrapping but
' replaces how the bound value becomes text. A PortFormat given at construction takes priority.
' Otherwise the resource's own format is used with the application's current project, and if
' neither exists the base formatting applies. Each constructor chains to a matching base
' constructor and then sets the logger, and the overloads taking a format also store it.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports NLog
Imports Braretix.Gpl.UI.Logging

Namespace UIPlatforms.ResourceViewers

    ''' <remarks>
    ''' Grid column displaying an double value from the current device
    ''' </remarks>
    Public Class FormattedTextDataBoundGridColumn
        Inherits TextDataBoundGridColumn

        ''' <summary>
        ''' Nothing unless a format overload or the Format property sets it. It is checked on every
        ''' GetFormattedText call, so changing it affects the next refresh.
        ''' </summary>
        Private m_Format As PortFormat

        ''' <summary>
        ''' Get/set the format
        ''' </summary>
        Public Property Format As PortFormat
            Get
                Return Me.m_Format
            End Get
            Set(value As PortFormat)
                Me.m_Format = value
            End Set
        End Property

        ''' <summary>
        ''' Set in every constructor, because GetFormattedText logs on each of its three paths.
        ''' </summary>
        Private Property Logger As NLog.Logger

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String)
            ' Passes name as the header text. The base four-argument constructor then applies the
            ' UseResource query mode.
            MyBase.New(name, grid, objectQuery, name)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, format As PortFormat)
            MyBase.New(name, grid, objectQuery, name)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
            Me.Format = format
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String)
            MyBase.New(name, grid, objectQuery, text, DataBoundQueryType.UseResource)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, format As PortFormat)
            MyBase.New(name, grid, objectQuery, text, DataBoundQueryType.UseResource)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
            Me.Format = format
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, queryMode As DataBoundQueryType)
            MyBase.New(name, grid, objectQuery, text, queryMode)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, queryMode As DataBoundQueryType, format As PortFormat)
            MyBase.New(name, grid, objectQuery, text, queryMode)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
            Me.Format = format
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, queryMode As DataBoundQueryType, throwOnInvalidQuery As Boolean, textOnInvalidQuery As String)
            ' The base stores the invalid-query settings. When a query throws and throwing is off,
            ' GetValue returns that text without ever reaching GetFormattedText.
            MyBase.New(name, grid, objectQuery, text, queryMode, throwOnInvalidQuery, textOnInvalidQuery)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
        End Sub

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(name As String, grid As ResourceViewGrid, objectQuery As String, text As String, queryMode As DataBoundQueryType, throwOnInvalidQuery As Boolean, textOnInvalidQuery As String, format As PortFormat)
            MyBase.New(name, grid, objectQuery, text, queryMode, throwOnInvalidQuery, textOnInvalidQuery)
            Logger = NLog.LogManager.GetLogger(LoggerNameProvider.ResourcesViewer)
            Me.Format = format
        End Sub


        ''' <summary>
        ''' Called by the base GetValue with the value already unwrapped from any ObjectProperty,
        ''' display-value provider or unit formatting.
        ''' </summary>
        Protected Overrides Function GetFormattedText(resourceWrapper As ResourceWrapper, boundObject As Object) As Object
            If Format IsNot Nothing Then
                'we use the connected format specifically
                Logger.Debug("Using specified format {0}", Format.ToString)
                ' CSng needs a numeric value or a numeric string. For example, a bound Double 12.5
                ' becomes Single 12.5 before formatting, and Nothing converts to 0. A non-numeric
                ' string throws InvalidCastException.
                Return Format.GetFormattedText(CSng(boundObject))
            ElseIf resourceWrapper.Resource.ResourceFormat IsNot Nothing Then
                'redefine the standard GetFormattedText method to use the resourceWrapper port format if available
                Logger.Debug("No format was specified. Using the resource format {0}", resourceWrapper.Resource.ResourceFormat.ToString)
                ' Takes the project from the application's project manager, not from the
                ' resource's Project property as FormatGridColumn does.
                Return resourceWrapper.Resource.ResourceFormat.GetFormattedText(CSng(boundObject), MyBase.Grid.Application.ProjectManager.Project)
            Else
                Logger.Debug("No specified format neither resource format was found. Calling base method")
                ' The base handles Nothing as empty text, NaN through PortFormat, and enums
                ' through their member descriptions; any other value falls back to ToString.
                Return MyBase.GetFormattedText(resourceWrapper, boundObject)
            End If
        End Function

    End Class

End Namespace
