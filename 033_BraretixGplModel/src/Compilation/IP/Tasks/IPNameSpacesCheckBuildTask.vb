' Flags leading or trailing whitespace in the names of configurable resources and of their points.
' For each AdvancedConfigurableResource usage, Run checks the resource name. When the resource
' exposes points, Run gathers the offending points into one summary error. The wording uses "must"
' under Critical severity and "should" otherwise, and only Critical clears the success flag.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.IP.Tasks

   Public Class IPNameSpacesCheckBuildTask
      Inherits BuildTask

#Region " Properties "

      Public ReadOnly Property ErrorSeverity As ErrorSeverity

#End Region ' Properties

#Region " Constructors "

      Public Sub New(ByVal platform As Platform)
         Me.New(platform, ErrorSeverity.Warning)
      End Sub

      Public Sub New(ByVal platform As Platform, ByVal errorSeverity As ErrorSeverity)
         MyBase.New(platform)
         Me.ErrorSeverity = errorSeverity
      End Sub

#End Region ' Constructors

#Region " Public Methods "

      Public Overrides Function Run(project As Project, compiler As IProjectCompiler, masterDocument As IDrawingDocument) As Boolean

         Dim success As Boolean = True

         Dim resources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(AdvancedConfigurableResource), True)

         Dim strLevel As String = If(Me.ErrorSeverity = ErrorSeverity.Critical, "must", "should")

         For Each info As ResourceUsageInfo In resources
            Dim name As String = info.Name

            If Me.HasLeadingOrTrailingSpaces(name) Then
               compiler.GenerateCompilationError(info, Nothing, String.Format("Leading or trailing spaces {0} not be used in resource's name. '{1}' {0} be fixed.", strLevel, name), Me.ErrorSeverity)

               If Me.ErrorSeverity = ErrorSeverity.Critical Then
                  success = False
               End If
            End If

            'Points
            Dim PointsResource As IIPPointComponentEnumerable = TryCast(info, IIPPointComponentEnumerable)
            If PointsResource IsNot Nothing Then
               ' Each resource yields at most one point error, however many points are affected,
               ' and that error is attached to the resource rather than to a point.
               Dim points As List(Of IIPPointComponent) = (From point In PointsResource.Points Where Me.HasLeadingOrTrailingSpaces(point.Name.Value)).ToList()

               If Not points.Count = 0 Then
                  Dim othersText As String = String.Empty
                  ' Examples: one bad point gives "Point ' A' should be fixed."; two give "Point '
                  ' A' and another should be fixed."; four give "and 3 others", because the first
                  ' point is named and the count leaves it out.
                  If points.Count = 2 Then
                     othersText = "and another "
                  ElseIf points.Count > 2 Then
                     othersText = String.Format("and {0} others ", points.Count - 1) 'decrease the first point
                  End If 'Else there is only the first point
                  Dim pointMsg As String = String.Format("Point '{0}' {1}{2} be fixed.", points(0).Name.Value, othersText, strLevel)

                  compiler.GenerateCompilationError(info, Nothing, String.Format("Leading or trailing spaces should not be used in point names. {0}", pointMsg), Me.ErrorSeverity)

                  If Me.ErrorSeverity = ErrorSeverity.Critical Then
                     success = False
                  End If
               End If
            End If
         Next

         Return success
      End Function

      ''' <summary>
      ''' Trim removes any white-space character, so tabs and line breaks count as well as spaces;
      ''' the name must not be Nothing, or Trim throws.
      ''' </summary>
      Private Function HasLeadingOrTrailingSpaces(ByVal name As String) As Boolean
         Return Not String.Equals(name, name.Trim)
      End Function

#End Region ' Public Methods

   End Class

End Namespace
