' Holds an error reply for a job as a component named "Error" in XML, with two integer and two
' string properties. Each property is created in InitializeProperties under a string key, and its
' getter reads the same key back from Properties, so the getters only work after initialization
' has run.
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    <XmlElementName("Error")>
    Public Class BacnetIPJobErrorResponse
        Inherits Component

        Public ReadOnly Property ErrorCode As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return Properties("ErrorCode")
            End Get
        End Property

        Public ReadOnly Property ErrorMessage As [Shared].Properties.GenericProperty(Of String)
            Get
                Return Properties("ErrorMessage")
            End Get
        End Property

        Public ReadOnly Property Status As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return Properties("Status")
            End Get
        End Property

        Public ReadOnly Property Details As [Shared].Properties.GenericProperty(Of String)
            Get
                Return Properties("Details")
            End Get
        End Property

        ''' <summary>
        ''' The base properties are registered first; a key renamed here must also be renamed in the
        ''' matching getter.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            AddProperty(New [Shared].Properties.GenericProperty(Of Integer)(Me, "ErrorCode"))
            AddProperty(New [Shared].Properties.GenericProperty(Of String)(Me, "ErrorMessage"))
            AddProperty(New [Shared].Properties.GenericProperty(Of Integer)(Me, "Status"))
            AddProperty(New [Shared].Properties.GenericProperty(Of String)(Me, "Details"))
        End Sub
    End Class
End Namespace
