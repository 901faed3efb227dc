Imports System.Reflection
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

''' <summary>
''' Base of the BACnet records and objects. Each BACnet property is a GenericBacnetProperty field
''' that names itself after the field; Properties lists those fields.
''' </summary>
<Serializable()> _
Public MustInherit Class BacnetObject
    Inherits Component

#Region "Constructors"

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The BACnet properties of the object: every BacnetProperty field, those of the most derived
    ''' class first. The list is built on each call, so it follows fields assigned after
    ''' construction.
    ''' </summary>
    Public Shadows ReadOnly Property Properties As BacnetPropertyList
        Get
            Dim list As New BacnetPropertyList()
            Dim inspectingType As Type = Me.GetType()

            Do While inspectingType IsNot Nothing
                For Each field As FieldInfo In inspectingType.GetFields(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    Dim prop As BacnetProperty = TryCast(field.GetValue(Me), BacnetProperty)
                    If prop IsNot Nothing AndAlso Not list.Contains(prop) Then
                        list.Add(prop)
                    End If
                Next
                inspectingType = inspectingType.BaseType
            Loop

            Return list
        End Get
    End Property

#End Region

End Class
