' The abstract base for resource rules that also convert lookup-table entries of hardware input
' resources. ExecuteConversion first runs the inherited value conversion. It then asks the
' subclass, through NeedConversionFormat, for the source format. When one is returned, it derives
' the target format for the context's measurement system and passes the table entries to
' ConvertTransTable. GetTableCount helps subclasses find how many entries are filled in.
Imports System.Collections.ObjectModel
Imports System.Xml
Imports Braretix.Gpl
Imports Braretix.Shared
Imports Braretix.Gpl.Conversion.Attributes
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Conversion.Tools.Loggers

Namespace Gfx.Rules

    ''' <summary>
    ''' This rule gives the ability to convert the Current and/or Target format to any resource
    ''' that contains sensor and conversion table directives.
    ''' </summary>
    <PriorityInfo(Priority.FirstClass)>
    Public MustInherit Class LookupTableResourceRule
        Inherits ResourceValueConversionRule

#Region "Constructor"
        Public Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub
#End Region


        '*************************************************************************************************
        'Add any actions that you might have to do if the target format is identified.
        '   ex. Prepare the conversion of value(s) ...
        '*************************************************************************************************
        Protected MustOverride Function NeedConversionFormat(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Object

        ' This methode is called for each set list of table resolution.
        Protected MustOverride Sub ConvertTransTable(ByVal context As ProjectFormatConversionContext, ByVal list As ReadOnlyCollection(Of Configuration.LookupTableEntry), ByVal fromFormat As Object, ByVal targetFormat As Object)

        Protected Overrides Function GetTraceItems(ByVal xmlNode As System.Xml.XmlNode) As System.Collections.Generic.List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)
            list.Add(System.String.Format("   The conversion rule is about lookup table entries also."))
            Return list
        End Function

        'Here the default default object format is set
        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            ' The base value conversion always runs first. The table step below can only turn its
            ' result to True.
            Dim executed As Boolean = MyBase.ExecuteConversion(context, item)
            Dim convertedFormat As Object = Me.NeedConversionFormat(context, item)

            If (convertedFormat IsNot Nothing) Then
                ' The target format is derived from the source format and the measurement system
                ' held by the context.
                Dim targetFormatObject As Object = Tools.Units.ConvertFormat(convertedFormat, context.MeasurementSystem)

                Me.ConvertTransTable(context, Me.GetTableEntryList(item), convertedFormat, targetFormatObject)

                If (Logger.IsInfoEnabled) Then
                    Me.AddConversionInfo(String.Format("the lookup table entries were converted from {0} to {1} on the object {3} [{2}].", Tools.Units.GetFormatName(convertedFormat), Tools.Units.GetFormatName(targetFormatObject), item.GetType.Name, DirectCast(item, Model.Configuration.AdvancedConfigurableResource).Name))
                End If
                ' The result becomes True once a source format is found, whatever
                ' ConvertTransTable did. ResourceConversionRule.InternalRun then saves the
                ' resource.
                executed = True

            End If

            Return executed
        End Function

        Private Function GetTableEntryList(resource As Object) As ReadOnlyCollection(Of Configuration.LookupTableEntry)
            ' Select Case True takes the first Case whose TypeOf test holds.
            Select Case True
                Case TypeOf resource Is Bacnet.BacnetHardwareInputResource
                    Return (DirectCast(resource, Bacnet.BacnetHardwareInputResource)).LookupTable.Value.Entries
                Case TypeOf resource Is ShortStack.ShortStackHardwareInputResource
                    Return (DirectCast(resource, ShortStack.ShortStackHardwareInputResource)).LookupTable.Value.Entries
                Case Else
                    Return Nothing

            End Select
        End Function

        Protected Function GetTableCount(ByVal list As ReadOnlyCollection(Of Configuration.LookupTableEntry)) As Integer
            ' Entry 0 is always counted, so an empty or one-entry list gives 1. Counting stops at
            ' the first later entry whose X and Y are both 0. For example, entries
            ' (0,0),(10,5),(20,8),(0,0) give 3.
            Dim tableCount As Integer = 1
            For i = 1 To list.Count - 1
                If (list(i).XValue.Value = 0 AndAlso list(i).YValue.Value = 0) Then Exit For
                tableCount += 1
            Next
            Return tableCount
        End Function

    End Class 'LookupTableResourceRule


End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
