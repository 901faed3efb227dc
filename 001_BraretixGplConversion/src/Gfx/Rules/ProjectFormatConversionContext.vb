' Ties a project to a conversion run. The base constructor loads the rules first. This constructor
' then stores the Project, assigns the target measurement system again, and calls a non-public
' AssignResources method by reflection on every BacnetPidLoop and ShortStackPidLoop shape in the
' project. A failure on one shape is logged at info level and does not stop the others.
Imports Braretix.Shared
Imports Braretix.Network
Imports Braretix.Gpl
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Conversion.Tools.Loggers

Namespace Gfx.Rules

    Public Class ProjectFormatConversionContext
        Inherits ConversionContext

        Private m_MeasurementSystem As Braretix.Network.Data.MeasurementSystem

        Public Property Project As Model.Project

#Region "Constructor"
        Public Sub New(ByVal ruleManager As [Shared].Rules.RuleManager, ByVal project As Model.Project, ByVal target As Braretix.Network.Data.MeasurementSystem, ByVal xmlRules As String)
            ' DirectCast throws if the manager passed in is not a ConversionManager.
            MyBase.New(DirectCast(ruleManager, Braretix.Gpl.Conversion.Rules.ConversionManager), target, xmlRules)
            Me.Project = project

            'the default value that is defined in the xml file can be overriden in the context by the code.
            Me.MeasurementSystem = target
            ' This must run after Project is assigned, because it enumerates the project's shapes.
            Me.AssignPidBlockResources()

        End Sub 'New
#End Region

        Private Sub AssignPidBlockResources()

            For Each pid In Me.Project.GetShapesOfType(GetType(Model.Shapes.Blocks.Bacnet.BacnetPidLoop))

                Try

                    ' The binding flags reach a non-public, parameterless instance method on the
                    ' shape's runtime type. If no such method exists, InvokeMember throws, and the
                    ' Catch below handles it.
                    pid.GetType.InvokeMember("AssignResources", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.NonPublic, Nothing, (pid), Nothing)

                Catch ex As Exception

                    ' The failure is logged only at Info level, and the loop moves on to the next
                    ' PID shape.
                    Logger.Info(String.Format("An error occured while assigning bacnet pid resource user info: the shape '{0}'.", pid.Name), ex)

                End Try 'Try

            Next 'pid

            For Each pid In Me.Project.GetShapesOfType(GetType(Model.Shapes.Blocks.ShortStack.ShortStackPidLoop))

                Try

                    ' The same reflective call as above, applied to the ShortStack PID loops.
                    pid.GetType.InvokeMember("AssignResources", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.NonPublic, Nothing, (pid), Nothing)

                Catch ex As Exception

                    Logger.Info(String.Format("An error occured while assigning ShortStack pid resource user info: the shape '{0}'.", pid.Name), ex)

                End Try 'Try

            Next 'pid

        End Sub

    End Class 'ProjectFormatConversionContext

End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
