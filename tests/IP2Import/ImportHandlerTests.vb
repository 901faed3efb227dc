' RecordingHandler lists two objects. It records the name of each object it imports, and it throws
' for the one named "bad". The test passes that list to ImportObjectsAsync, which returns one item
' per object. It waits for every item, then checks that the failure stays on its own item while
' the other item succeeds.
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.Import

''' <summary>IP2 imports (034): the import handler queues each listed object on its worker, which imports it.</summary>
Public Class ImportHandlerTests

    Private Class Info
        Implements IObjectImportInfo
        Public Property Name As String Implements Braretix.Shared.Identity.ISimpleIdentification.Name
    End Class

    Private Class RecordingHandler
        Inherits ImportHandler
        Public ReadOnly Imported As New List(Of String)
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Overrides ReadOnly Property ImportedObjectType As Type = GetType(Object)
        Public Overrides ReadOnly Property ImportInfoType As Type = GetType(Info)
        Public Overrides Function ListObjects() As List(Of IObjectImportInfo)
            Return New List(Of IObjectImportInfo) From {New Info With {.Name = "AV1"}, New Info With {.Name = "bad"}}
        End Function
        Public Overrides Sub ImportObject(obj As IObjectImportInfo, cancellationToken As CancellationToken)
            If obj.Name = "bad" Then Throw New InvalidOperationException("not on the device")
            ' Imports run on the handler's worker, so the list is locked when it is added to.
            SyncLock Imported
                Imported.Add(obj.Name)
            End SyncLock
        End Sub
    End Class

    <Fact>
    Public Sub ListedObjectsAreImportedOnTheWorkerAndAFailureStaysWithItsItem()
        Using handler As New RecordingHandler()
            ' The result maps each import info, as the key, to its item, as the value.
            Dim items = handler.ImportObjectsAsync(handler.ListObjects())
            For Each item In items.Values
                ' The 20-second limit makes Wait return False instead of hanging if an item never
                ' completes.
                Assert.True(item.WaitForCompletionAsync().Wait(TimeSpan.FromSeconds(20)))
            Next

            Dim byName = items.ToDictionary(Function(p) p.Key.Name, Function(p) p.Value)
            Assert.True(byName("AV1").Succeeded)
            Assert.False(byName("bad").Succeeded)
            Assert.IsType(Of InvalidOperationException)(byName("bad").Error)
            ' "bad" throws before its Add, so only AV1 is recorded.
            Assert.Equal({"AV1"}, handler.Imported)
        End Using
    End Sub

End Class
