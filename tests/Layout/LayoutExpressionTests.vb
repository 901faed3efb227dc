' Builds a project with a "Setpoint" variable and resolves Jint scripts against parameters made
' from it. Other tests parse a script to collect the variable names it uses and rename a variable
' inside script text.
Imports Braretix.Gpl.Layout.Default.Expressions
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Expressions

''' <summary>The layout document's scripts (004) reach the project variables through "Variables." under Jint.</summary>
Public Class LayoutExpressionTests

    Private Shared Function ProjectWithSetpoint() As Project
        Dim project As New Project()
        Dim setpoint As New SimpleVariable()
        setpoint.Name.Value = "Setpoint"
        project.VariableManager.ChildNodes.Add(setpoint)
        ' The variable is added to the manager first and given 21 afterwards.
        setpoint.Value.Value = 21
        Return project
    End Function

    <Fact>
    Public Sub ScriptReadsAndWritesAProjectVariable()
        Dim project As Project = ProjectWithSetpoint()
        Dim resolver As IExpressionResolver = New JavaScriptExpressionEngine().Resolver
        ' The parameters come from the live project, so a script's assignment reaches the project
        ' variable, as the next lines check.
        Dim parameters = DefaultLayoutExpressionHelper.BuildExpressionParameters(project)

        ' 21 + 1 gives 22.
        Assert.Equal(22.0, CDbl(resolver.Resolve(New Expression("Variables.Setpoint + 1"), parameters)))
        resolver.Resolve(New Expression("Variables.Setpoint = 18"), parameters)
        Assert.Equal(18.0, CDbl(project.VariableManager.GetVariable("Setpoint").Value.Value))
    End Sub

    <Fact>
    Public Sub DottedNameReachesAVariableInAGroup()
        Dim project As Project = ProjectWithSetpoint()
        Dim zone As New VariableGroup()
        zone.Name.Value = "Zone"
        project.VariableManager.ChildNodes.Add(zone)
        Dim temperature As New SimpleVariable()
        temperature.Name.Value = "Temperature"
        zone.ChildNodes.Add(temperature)
        temperature.Value.Value = 19
        Dim parameters = DefaultLayoutExpressionHelper.BuildExpressionParameters(project)

        ' Zone.Temperature reaches the group's child variable. 19 < 21, so the result is True.
        Assert.Equal(True, New JavaScriptExpressionEngine().Resolver.Resolve(New Expression("Variables.Zone.Temperature < Variables.Setpoint"), parameters))
    End Sub

    <Fact>
    Public Sub AVariableInsideARoundedSumCountsAsUsed()
        Dim names As New HashSet(Of String)
        ' The traversal has to look inside the toFixed call on a parenthesized sum to find
        ' Setpoint.
        DefaultLayoutExpressionHelper.TraverseAstNodeForVariableNames(New Expression("(Variables.Setpoint + 1).toFixed(1)").Parse(New JavaScriptExpressionEngine()).Root, names)

        Assert.Contains("Setpoint", names)
    End Sub

    <Fact>
    Public Sub RenamingAVariableWithADollarSignRewritesTheScript()
        ' $ is a valid JavaScript identifier character, so Room$1 is one name. The rename replaces
        ' it whole and leaves " + 1" unchanged.
        Dim renamed = DefaultLayoutExpressionHelper.RenameExpressionVariable(New Expression("Variables.Room$1 + 1"), "Room$1", "Room$2")

        Assert.Equal("Variables.Room$2 + 1", renamed.Text)
    End Sub

End Class
