' Mutable pairing of a model type string with an integer file id. The constructor sets both
' through the public properties, which stay writable afterwards, and no value is validated, so
' Nothing or any integer is accepted.
Namespace Platforms.Common.DeviceTemplates
    Public Class DeviceExtensionFirmwareInfo
        Private _ModelType As String
        Private _FileId As Integer

        Property ModelType As String
            Get
                Return Me._ModelType
            End Get
            Set(value As String)
                Me._ModelType = value
            End Set
        End Property

        Property FileId As Integer
            Get
                Return Me._FileId
            End Get
            Set(value As Integer)
                Me._FileId = value
            End Set
        End Property

        Sub New(ByVal modelType As String, ByVal fileId As Integer)
            Me.ModelType = modelType
            Me.FileId = fileId
        End Sub
    End Class
End Namespace
