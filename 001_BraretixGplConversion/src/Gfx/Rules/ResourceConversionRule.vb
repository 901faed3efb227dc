' The resource counterpart of BlockConversionRule. InternalRun asks the project's ResourceManager
' for the resources of ObjectType and runs the subclass's ExecuteConversion on each one. Each
' resource that reports a change is saved right away and counted. It then logs the gathered
' ConversionInfo and the totals and returns parentOutput unchanged. BaseConversionRule checks for
' this type to resolve relative type names against the Configuration namespace.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports Braretix.Gpl
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Rules
Imports Braretix.Shared
Imports Braretix.Gpl.Conversion.Tools.Loggers

Namespace Gfx.Rules

    Public MustInherit Class ResourceConversionRule
        Inherits BaseConversionRule

        Protected MustOverride Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean

#Region "Constructor"
        Protected Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub
#End Region

        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)
            list.Add(System.String.Format("   The conversion is about resource."))
            Return list
        End Function

        Protected Overrides Function InternalRun(context As RuleContext, parentOutput As RuleOutput) As RuleOutput
            Dim contextFormatFormat As ProjectFormatConversionContext = TryCast(context, ProjectFormatConversionContext)

            ' Other context types, or a context without a Project, pass parentOutput straight
            ' through.
            If (contextFormatFormat Is Nothing OrElse contextFormatFormat.Project Is Nothing) Then Return parentOutput

            Dim loadedList As List(Of ResourceUsageInfo) = contextFormatFormat.Project.ResourceManager.GetResources(Me.ObjectType, True)
            ' A Nothing resource list ends the run without logging totals.
            If (loadedList Is Nothing) Then Return parentOutput

            Dim changeCount As Integer = 0

            For Each item As Object In loadedList

                Try
                    ' Only a resource reported as changed is saved. If Save throws, the error is
                    ' logged and that resource is not counted.
                    If (Me.ExecuteConversion(DirectCast(context, ProjectFormatConversionContext), item)) Then
                        DirectCast(item, AdvancedConfigurableResource).Save()
                        If (Logger.IsInfoEnabled) Then Me.AddConversionInfo(String.Format("The resource {1} [{0}] was changed and saved.", item.GetType.Name, DirectCast(item, AdvancedConfigurableResource).Name))
                        changeCount += 1
                    End If
                Catch ex As Exception
                    ' item is typed Object, so item.Name is resolved late-bound.
                    Logger.Error(String.Format("An error occured while converting the resource obect '{2}' (type '{0}') by the rule {1} [id: {3}]", TypeName(item), Me.GetType.Name, item.Name, Me.ClassInstanceId), ex)
                End Try 'Try

            Next 'item

            If (Logger.IsInfoEnabled AndAlso loadedList IsNot Nothing) Then
                For Each infoMsg In Me.ConversionInfo
                    Logger.Info(infoMsg)
                Next
                ' For example, 2 saved out of 7 loaded resources logs "is 2 (... is 7)" along with
                ' the rule type, its id and the target type name.
                Logger.Info(String.Format("Total number of the changed resources is {0} (Total number of the loaded resources is {1}) [Type:{2}-InstanceId:{3}-On Type:{4}].", changeCount, loadedList.Count, Me.GetType.Name, Me.ClassInstanceId, Me.ObjectType.Name))
            End If

            Return parentOutput
        End Function

    End Class 'ResourceConversionRule


End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
