' Holds two concrete block rules. BlockFormatConversionRule changes the format either of the block
' itself or of sub-objects selected by the "objectQueryPath" attribute, and reports a change when
' at least one ChangeFormat call succeeded. BlockValueConversionRule splits the "valueNames"
' attribute on '|' and hands those names, the block and the format name to Units.ChangeValue in a
' single call. The two rules carry different PriorityInfo levels: NormalClass for the format rule
' and FirstClass for the value rule.
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Conversion.Attributes
Imports Braretix.Gpl.Conversion.Tools.Loggers

Namespace Gfx.Rules

    <PriorityInfo(Priority.NormalClass)>
    Public Class BlockFormatConversionRule
        Inherits BlockConversionRule

        Private m_ObjectQueryPath As String = String.Empty

        Public Property ObjectQueryPath As String
            Get
                Return m_ObjectQueryPath
            End Get
            Protected Set(ByVal value As String)
                m_ObjectQueryPath = value
            End Set
        End Property

#Region "Constructor"
        Public Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
            ' An empty path means the block itself is the only object whose format changes.
            Me.ObjectQueryPath = XmlTools.GetAttributeValue("objectQueryPath", xmlNode, String.Empty)
        End Sub

#End Region

        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)
            ' This reads the attribute rather than ObjectQueryPath, because this method runs from
            ' the base constructor before that property is assigned.
            Dim queryPath As String = XmlTools.GetAttributeValue("objectQueryPath", xmlNode, String.Empty)
            If (Me.ObjectType IsNot Nothing) Then
                If (String.IsNullOrEmpty(queryPath)) Then
                    list.Add(String.Format("   The conversion is about format on the object '{0}'.", Me.ObjectType.Name))
                Else
                    list.Add(String.Format("   The conversion is about format on the object '{0}/{1}'.", Me.ObjectType.Name, queryPath))
                End If
            End If

            Return list
        End Function

        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean

            Dim count As Integer = 0

            Dim list = Me.GetObjectList(item)
            For Each i In list
                ' Each successful ChangeFormat call adds 1. For example, 4 queried sub-objects
                ' with 2 successes give count 2, and the method returns True.
                count += IIf(Tools.Units.ChangeFormat(context, i, Me.FormatName, Me), 1, 0)
            Next

            If (Logger.IsInfoEnabled) Then

                If (Not String.IsNullOrEmpty(Me.ObjectQueryPath)) Then
                    Logger.Info(String.Format("Total number of the subitems' format changed in the block {0} (Type '{4}': InstanceId '{3}') is {1} (on {2}).", DirectCast(item, Shape).Name, count, list.Count, Me.ClassInstanceId, ObjectType.Name))
                Else
                    Logger.Info(String.Format("The block {0} (Type '{2}': InstanceId '{1})'s format is changed.", DirectCast(item, Shape).Name, Me.ClassInstanceId, ObjectType.Name))
                End If
            End If

            ' An empty query result gives count 0, so the block is reported as unchanged.
            Return count > 0
        End Function

        Private Function GetObjectList(item As Object) As List(Of Object)

            Dim list As List(Of Object)

            If (String.IsNullOrEmpty(Me.ObjectQueryPath)) Then
                ' The item is wrapped in a one-element list so both cases share the loop in
                ' ExecuteConversion.
                list = New List(Of Object)({item})

            Else
                list = ObjectTools.GetAllObjectsFromQuery(item, Me.ObjectQueryPath)
            End If 'If

            Return list
        End Function

    End Class 'BlockFormatConversionRule


    <PriorityInfo(Priority.FirstClass)>
    Public Class BlockValueConversionRule
        Inherits BlockConversionRule

        Private m_ValueName As String()

        Public Property ValueNames As String()
            Get
                Return m_ValueName
            End Get
            Protected Set(ByVal value As String())
                m_ValueName = value
            End Set
        End Property

#Region "Constructor"
        Public Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
            Dim valueNamesAttribute As String = XmlTools.GetAttributeValue("valueNames", xmlNode)
            ' For example, "Min|Max" becomes {"Min", "Max"}. Without a '|', the result is a
            ' single-element array.
            Me.ValueNames = XmlTools.GetAttributeValue("valueNames", xmlNode).Split("|"c)
        End Sub
#End Region

        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)

            ' This reads the attribute for the same reason as the format rule, since ValueNames is
            ' not yet set. "Min|Max" is shown as "Min, Max".
            Dim valueNamesText As String = XmlTools.GetAttributeValue("valueNames", xmlNode, String.Empty).Replace("|", ", ")

            If (Me.ObjectType IsNot Nothing) Then
                If (String.IsNullOrEmpty(valueNamesText)) Then
                    list.Add(String.Format("   The conversion rule is about values on the object '{0}' but the values name was not defined in the xml input.", Me.ObjectType.Name))
                Else
                    list.Add(String.Format("   The conversion rule is about values '{0}' on the obejct '{1}'.", valueNamesText, Me.ObjectType.Name))
                End If
            End If

            Return list
        End Function

        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            Return Tools.Units.ChangeValue(context, item, Me.FormatName, Me.ValueNames, Me, False)
        End Function

        Public Overrides Function ToString() As String
            Dim text As String

            If (Me.ObjectType IsNot Nothing) Then
                ' The ObjectType name is appended only when the type was resolved.
                text = MyBase.ToString() & ": " & Me.ObjectType.Name
            Else
                text = MyBase.ToString()
            End If

            Return text
        End Function

    End Class 'BlockValueConversionRule


End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
