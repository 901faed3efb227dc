' Applies a conversion to every block shape of the rule's ObjectType in the project. InternalRun
' acts only on a ProjectFormatConversionContext that has a Project; otherwise it passes
' parentOutput through. For each shape it calls the subclass's ExecuteConversion and counts those
' that report a change. A failing block is logged and skipped. At the end it logs the gathered
' ConversionInfo and the totals, and it always returns parentOutput unchanged.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Rules
Imports Braretix.Gpl.Conversion.Tools.Loggers

Namespace Gfx.Rules

    Public MustInherit Class BlockConversionRule
        Inherits BaseConversionRule

        ''' <summary>
        ''' Subclasses return True when they changed the item. The result is used only for counting
        ''' and info logging.
        ''' </summary>
        Protected MustOverride Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean

#Region "Constructor"
        Protected Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub
#End Region

        Protected Overrides Function GetTraceItems(ByVal xmlNode As XmlNode) As List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)
            list.Add(System.String.Format("   The conversion is about block."))
            Return list
        End Function

        Protected Overrides Function InternalRun(context As RuleContext, parentOutput As RuleOutput) As RuleOutput
            Dim contextFormatFormat As ProjectFormatConversionContext = TryCast(context, ProjectFormatConversionContext)

            If (contextFormatFormat Is Nothing OrElse contextFormatFormat.Project Is Nothing) Then Return parentOutput

            Dim changeCount As Integer = 0

            Dim loadedList As List(Of Shape) = contextFormatFormat.Project.GetShapesOfType(Me.ObjectType, True, False)
            For Each shp In loadedList

                Dim item As Block = DirectCast(shp, Block)

                ' An exception stops only the current block, and the loop continues with the next
                ' one.
                Try
                    If (Me.ExecuteConversion(contextFormatFormat, item)) Then
                        ' The message is built only when info logging is enabled.
                        If (Logger.IsInfoEnabled) Then Me.AddConversionInfo(String.Format("The block {1} [{0}] was changed.", item.GetType.Name, item.Name))
                        changeCount += 1
                    End If

                Catch ex As Exception
                    Logger.Error(String.Format("An error occured while converting the obect '{2}' (type '{0}') by the rule {1} [id: {3}]", TypeName(item), Me.GetType.Name, item.Name, Me.ClassInstanceId), ex)
                End Try 'Try

            Next 'item

            If (Logger.IsInfoEnabled AndAlso loadedList IsNot Nothing) Then
                ' This logs every message in ConversionInfo, including ones added by earlier runs
                ' of the same rule.
                For Each infoMsg In Me.ConversionInfo
                    Logger.Info(infoMsg)
                Next
                ' For example, 3 changed out of 5 loaded blocks logs "Total number of the
                ' converted blocks is 3 (Total number of the loaded blocks: 5)".
                Logger.Info(String.Format("Total number of the converted blocks is {0} (Total number of the loaded blocks: {1}) [Type:{2}-InstanceId:{3}-On Type:{4}].", changeCount, loadedList.Count, Me.GetType.Name, Me.ClassInstanceId, Me.ObjectType.Name))
            End If

            Return parentOutput
        End Function

    End Class 'BlockConversionRule

End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
