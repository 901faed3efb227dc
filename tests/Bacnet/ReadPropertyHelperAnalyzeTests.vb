' Calls the protected ReadPropertyHelper.GetAnalyzeResult through a subclass, on a results
' dictionary built by hand. The keys are new reference objects, so the test checks that the
' returned keys are the caller's own instances, and that ThrowErrorMode decides whether one Error
' among the results throws.
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Network.Data.Bacnet

''' <summary>ReadPropertyHelper.GetAnalyzeResult: results read elsewhere are rekeyed and checked.</summary>
Public Class ReadPropertyHelperAnalyzeTests

    Private Class RemoteHelper
        Inherits ReadPropertyHelper

        Public Sub New()
            ' Nothing is passed to the base constructor; no device is read.
            MyBase.New(Nothing)
        End Sub

        Public Function Analyze(results As Dictionary(Of ObjectPropertyReference, Object), properties As IEnumerable(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
            Return GetAnalyzeResult(results, properties)
        End Function

        Protected Overrides Function ReadPropertiesUsingMultipleRead(properties As List(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
            ' Any attempt to read through a device would throw here and fail the test.
            Throw New NotSupportedException()
        End Function
    End Class

    <Fact>
    Public Sub RemoteResultsAreRekeyedWithTheCallersReferencesAndAnErrorThrowsUnderThrowIfAnyFailed()
        Dim asked = {New ObjectPropertyReference(New ObjectIdentifier(ObjectType.AnalogValue, 7), PropertyIdentifier.PresentValue),
                     New ObjectPropertyReference(New ObjectIdentifier(ObjectType.AnalogValue, 8), PropertyIdentifier.PresentValue)}
        ' Keys are new objects, not the asked instances, and come in the opposite order; instance
        ' 8 holds an Error.
        Dim read As New Dictionary(Of ObjectPropertyReference, Object) From {
            {New ObjectPropertyReference(New ObjectIdentifier(ObjectType.AnalogValue, 8), PropertyIdentifier.PresentValue), New [Error]()},
            {New ObjectPropertyReference(New ObjectIdentifier(ObjectType.AnalogValue, 7), PropertyIdentifier.PresentValue), 21.5F}}
        ' Under ThrowIfAllFailed, one good value out of two throws nothing.
        Dim helper As New RemoteHelper() With {.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAllFailed}

        Dim result = helper.Analyze(read, asked)

        Assert.Same(asked(0), result.Keys.First(Function(k) k.ObjectIdentifier.InstanceId = 7))
        Assert.Equal(21.5F, result(asked(0)))
        helper.ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAnyFailed
        Assert.Throws(Of ReadPropertyException)(Sub() helper.Analyze(read, asked))
    End Sub

End Class
