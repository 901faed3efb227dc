Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Specifies that the class is used to provide a device template manager.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class DeviceTemplateManagerProviderAttribute
        Inherits Attribute

#Region " Attributes "

        Private m_GetManagerMethodName As String

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the name of the method to request an instance of <see cref="DeviceTemplateManager"></see>.
        ''' </summary>
        Public ReadOnly Property GetManagerMethodName() As String
            Get
                Return m_GetManagerMethodName
            End Get
        End Property

#End Region

#Region " Initialization "

        ''' <summary>
        ''' Creates a new <see cref="DeviceTemplateManagerProviderAttribute"></see> instance with the given GetManager method name.
        ''' </summary>
        ''' <param name="getManagerMethodName"></param>
        Public Sub New(getManagerMethodName As String)
            ' Only the name is stored. Nothing here checks that such a method exists. The
            ' attribute applies to classes only.
            m_GetManagerMethodName = getManagerMethodName
        End Sub

#End Region
    End Class
End Namespace
