' A concrete resource rule that changes each matching resource's format by passing the rule's
' FormatName to Units.ChangeFormat. A True result makes ResourceConversionRule save that resource.
Imports System.Collections.Generic
Imports System.Xml

Namespace Gfx.Rules

    Public Class ResourceFormatConversionRule
        Inherits ResourceConversionRule

#Region "Constructor"
        Public Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub
#End Region

        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)
            If (Me.ObjectType IsNot Nothing) Then
                ' This line is added only when the target type was resolved.
                list.Add(String.Format("   The conversion rule is about format."))
            End If

            Return list
        End Function

        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            Return Tools.Units.ChangeFormat(context, item, Me.FormatName, Me)
        End Function

    End Class 'ResourceFormatConversionRule


End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
