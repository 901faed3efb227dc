' Represents one X/Y pair of a lookup table as a composite property made of two scalar properties.
' Its binary image is the X bytes followed by the Y bytes. Its serialized form is that image in
' little-endian order, encoded as Base64. Save, cancel and change tracking are delegated to the
' two scalars. Notifications the entry receives are forwarded to its lookup table, which may pass
' them further up.
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

Namespace Configuration
    Public Class LookupTableEntry
        Inherits ResourceProperty
        Implements IObjectPropertyValueHandler

        Private m_XValue As ScalarProperty
        Private m_YValue As ScalarProperty
        ''' <summary>
        ''' The table that owns this entry. It is Nothing when the entry is built without a table,
        ''' and then notifications stop here.
        ''' </summary>
        Private m_LookupTable As LookupTable

        <BindableProperty(False)>
        Public ReadOnly Property XValue() As ScalarProperty
            Get
                Return Me.m_XValue
            End Get
        End Property

        <BindableProperty(False)>
        Public ReadOnly Property YValue() As ScalarProperty
            Get
                Return Me.m_YValue
            End Get
        End Property

        Public ReadOnly Property LookupTable() As LookupTable
            Get
                Return Me.m_LookupTable
            End Get
        End Property

        Public Overrides ReadOnly Property Properties() As [Shared].Properties.ObjectPropertyCollection(Of [Shared].Properties.ObjectProperty)
            Get
                ' A new collection is built on each call, holding X then Y, so callers see the two
                ' scalars as this entry's child properties.
                Dim props As New [Shared].Properties.ObjectPropertyCollection(Of [Shared].Properties.ObjectProperty)()
                props.Add(Me.XValue)
                props.Add(Me.YValue)
                Return props
            End Get
        End Property

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                ' If X takes 4 bytes and Y takes 2, the entry takes 6.
                Return Me.XValue.BinarySize + Me.YValue.BinarySize
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                Return GetType(LookupTableEntry)
            End Get
        End Property

        Public Sub New(ByVal lookupTable As LookupTable, ByVal name As String, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            MyBase.New(lookupTable, name)
            Me.m_LookupTable = lookupTable
            ' Both scalars are created with this entry as their owner. The factory methods are
            ' overridable so derived entries can supply their own scalars.
            Me.m_XValue = CreateXProperty(xType)
            Me.m_YValue = CreateYProperty(yType)
        End Sub

        Public Sub New(ByVal name As String, ByVal xType As ScalarPropertyType, ByVal yType As ScalarPropertyType)
            Me.New(Nothing, name, xType, yType)
        End Sub

        Public Overrides Sub Cancel()
            Me.m_YValue.Cancel()
            Me.m_XValue.Cancel()
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            Me.m_XValue.Save(force)
            Me.m_YValue.Save(force)
        End Sub

        Public Overrides Function HasChanged() As Boolean
            ' An entry counts as changed when either coordinate has an unsaved change.
            Return Me.m_XValue.HasChanged OrElse Me.m_YValue.HasChanged
        End Function

        Protected Overridable Function CreateXProperty(ByVal xType As ScalarPropertyType) As ScalarProperty
            Return New ScalarProperty(Me, "X", xType)
        End Function

        Protected Overridable Function CreateYProperty(ByVal yType As ScalarPropertyType) As ScalarProperty
            Return New ScalarProperty(Me, "Y", yType)
        End Function

        Private Sub NotifyValueChanged(ByVal prop As ObjectProperty, ByVal changeEvent As PropertyValueChangedEventArgs) Implements IObjectPropertyValueHandler.NotifyValueChanged
            ' The cast to the interface is needed because the table implements NotifyValueChanged
            ' as a private member.
            If Me.m_LookupTable IsNot Nothing Then
                CType(Me.m_LookupTable, IObjectPropertyValueHandler).NotifyValueChanged(prop, changeEvent)
            End If
        End Sub

        Private Sub ReadPropertyValue(ByVal prop As ObjectProperty) Implements IObjectPropertyValueHandler.ReadPropertyValue
        End Sub

        Private Sub SaveValue(ByVal prop As ObjectProperty) Implements IObjectPropertyValueHandler.SaveValue
        End Sub

        Public Sub SetValues(ByVal xValue As Double, ByVal yValue As Double)
            Me.m_XValue.Value = xValue
            Me.m_YValue.Value = yValue
        End Sub

        ''' <summary>
        ''' The entry holds no value of its own: GetValue returns Nothing and the setters ignore
        ''' their input. Values are changed through XValue and YValue.
        ''' </summary>
        Public Overrides Sub FastSetValue(ByVal value As Object)
        End Sub

        Protected Overrides Function GetValue() As Object
            Return Nothing
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
        End Sub

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            Dim data As New List(Of Byte)()
            data.AddRange(Me.XValue.GetBinaryData(endianness))
            data.AddRange(Me.YValue.GetBinaryData(endianness))
            Return data.ToArray()
        End Function

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            ' The first XValue.BinarySize bytes go to X and the next YValue.BinarySize bytes go to
            ' Y. With 4 and 2 bytes, X reads bytes 0 to 3 and Y reads bytes 4 to 5.
            Me.XValue.SetBinaryData(ArrayTools.GetRange(Of Byte)(data, 0, Me.XValue.BinarySize), endianness, saveAfter)
            Me.YValue.SetBinaryData(ArrayTools.GetRange(Of Byte)(data, Me.XValue.BinarySize, Me.YValue.BinarySize), endianness, saveAfter)
        End Sub

        Public Overrides Function GetSerializedValue() As String
            ' Little-endian is fixed here, so the text form does not depend on the target's byte
            ' order.
            Return Convert.ToBase64String(GetBinaryData(Endianness.Little))
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            ' Loading with save makes the decoded pair the new baseline for HasChanged and Cancel.
            SetBinaryData(Convert.FromBase64String(value), Endianness.Little, True)
        End Sub
    End Class
End Namespace
