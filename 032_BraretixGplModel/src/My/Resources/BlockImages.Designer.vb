Namespace My.Resources

    '''<summary>
    '''  Images of the blocks and resources (Braretix.Gpl.Model.BlockImages.resources); a skin may
    '''  override them through ResourceObjectStore.
    '''</summary>
    Public Class BlockImages

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Sub New()
            MyBase.New
        End Sub

        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Braretix.Gpl.Model.BlockImages", GetType(BlockImages).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public Shared ReadOnly Property Alarm() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Alarm"), System.Drawing.Bitmap)
            End Get
        End Property

        Public Shared ReadOnly Property Device() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Device"), System.Drawing.Bitmap)
            End Get
        End Property

        Public Shared ReadOnly Property Email() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Email"), System.Drawing.Bitmap)
            End Get
        End Property

        Public Shared ReadOnly Property SmartSensorInput() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SmartSensorInput"), System.Drawing.Bitmap)
            End Get
        End Property

        Public Shared ReadOnly Property SpaceTemp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SpaceTemp"), System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
