''' <summary>The ShortStack controller's resource tree OK after Synchronize › Upload from device, over LonWorks AX.</summary>
Public Class ShortStackTreeOKOverAXTests

    <Fact>
    Public Sub TheResourceTreeOKChangesTheHardwareInputsTypesAfterUpload()
        GfxLonBuildTests.WithGfxOnLonWorksAX(AddressOf ShortStackTreeOKTests.UploadThenOKChangesTheHardwareInputsTypes)
    End Sub

End Class
