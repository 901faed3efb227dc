' Builds lists of property descriptors in which each property's visibility and read-only state can
' be decided per object by callbacks. GetProperties filters the type's properties: it drops any
' whose DynamicBrowsableAttribute callback returns False or whose attributes fail to match a
' requested one. Each property that passes is wrapped in an ObjectPropertyDescriptor bound to the
' inspected object. That wrapper evaluates the dynamic attributes again each time IsReadOnly or
' IsBrowsable is read, and passes value access straight to the inner descriptor.
Imports System.ComponentModel

Namespace ComponentModel
    Public Class ObjectPropertyDescriptor
        Inherits PropertyDescriptor

        Private m_Descriptor As PropertyDescriptor
        ''' <summary>
        ''' The object the dynamic callbacks run against; value calls use their component argument
        ''' instead.
        ''' </summary>
        Private m_Object As Object

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return m_Descriptor.ComponentType
            End Get
        End Property

        ''' <summary>
        ''' The first DynamicReadOnlyAttribute found decides; without one, the inner descriptor's
        ''' flag is used.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                For Each item As Attribute In m_Descriptor.Attributes
                    If TypeOf (item) Is DynamicReadOnlyAttribute Then
                        Return CType(item, DynamicReadOnlyAttribute).IsReadOnly(m_Object)
                    End If
                Next
                Return m_Descriptor.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property IsBrowsable As Boolean
            Get
                For Each item As Attribute In m_Descriptor.Attributes
                    If TypeOf (item) Is DynamicBrowsableAttribute Then
                        Return CType(item, DynamicBrowsableAttribute).CanBrowse(m_Object)
                    End If
                Next
                Return m_Descriptor.IsBrowsable
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return m_Descriptor.PropertyType
            End Get
        End Property

        Public Sub New(obj As Object, descriptor As PropertyDescriptor)
            ' Passing the descriptor to the base copies its name and attributes, so this wrapper's
            ' Attributes match the inner descriptor's.
            MyBase.New(descriptor)
            m_Descriptor = descriptor
            m_Object = obj
        End Sub

        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return m_Descriptor.CanResetValue(component)
        End Function

        Public Overrides Function GetValue(component As Object) As Object
            Return m_Descriptor.GetValue(component)
        End Function

        Public Overrides Sub ResetValue(component As Object)
            m_Descriptor.ResetValue(component)
        End Sub

        Public Overrides Sub SetValue(component As Object, value As Object)
            m_Descriptor.SetValue(component, value)
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return m_Descriptor.ShouldSerializeValue(component)
        End Function
    End Class

    Public NotInheritable Class ObjectTypeDescriptorHelper
        Private Sub New()

        End Sub

        Public Shared Function GetProperties(obj As Object) As PropertyDescriptorCollection
            Return GetProperties(obj, New Attribute() {})
        End Function

        Public Shared Function GetProperties(obj As Object, attributes() As Attribute) As PropertyDescriptorCollection
            ' True skips any custom type descriptor on obj, so only the type's own properties are
            ' read; the requested attributes filter them here as well as in the loop below.
            Dim properties = TypeDescriptor.GetProperties(obj, attributes, True)

            Dim propertyList As New PropertyDescriptorCollection({})

            For Each prop As PropertyDescriptor In properties
                Dim canAdd As Boolean = True

                ' A property with a DynamicBrowsableAttribute is judged by its callback, and every
                ' other attribute is compared with requested attributes of the same type. For
                ' example, a request for Browsable(True) drops a property marked Browsable(False),
                ' because Match finds the two unequal.
                For Each att As Attribute In prop.Attributes
                    If TypeOf (att) Is DynamicBrowsableAttribute Then
                        Dim dynBrowsable = CType(att, DynamicBrowsableAttribute)
                        If Not dynBrowsable.CanBrowse(obj) Then
                            canAdd = False
                        End If
                    Else
                        For Each parentAtt In attributes
                            If parentAtt.GetType Is att.GetType AndAlso Not parentAtt.Match(att) Then
                                canAdd = False
                            End If
                        Next
                    End If
                Next

                If canAdd Then
                    propertyList.Add(New ObjectPropertyDescriptor(obj, prop))
                End If
            Next

            Return propertyList
        End Function

    End Class

End Namespace
