' Holds a configuration value as a tree of typed nodes cloned from a TypeFormatInfo, and serves
' its bytes, Base64 text and value from that one node. Until a format supplies the node,
' serialized bytes and set values wait in two temporary fields. Assigning Format later clones a
' fresh node, carries over compatible old bytes and then replays whatever was waiting. Change
' events from the node are re-raised with this property as the source. The unit members pass
' through to the node only when it is scalar.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf


Namespace Configuration

    Public Class DrfConfigurationProperty
        Inherits ResourceProperty
        Implements IPropertyWithUnits

        ''' <summary>
        ''' WithEvents means each reassignment moves the ValueChanged subscription to the new node,
        ''' so a replaced node's events are no longer forwarded; stays Nothing until a format is
        ''' given.
        ''' </summary>
        Private WithEvents m_ValueNode As TreeNodeBase
        ''' <summary>
        ''' Filled by SetSerializedValue while there is no node; the Format setter replays it and
        ''' clears both buffers.
        ''' </summary>
        Private m_TemporaryBinaryData As Byte()
        ''' <summary>
        ''' Filled by SetValue while there is no node; replayed by the Format setter only when no
        ''' binary data is also waiting.
        ''' </summary>
        Private m_TemporaryValue As Object

        Private m_Format As TypeFormatInfo

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                ' Size comes from the node's type description, so it is 0 without a node even if
                ' bytes are buffered.
                If Me.m_ValueNode Is Nothing Then
                    Return 0
                End If
                Return Me.m_ValueNode.NodeInfo.Size
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                ' Falls back to String when there is no node or it holds no value.
                If Me.m_ValueNode Is Nothing OrElse Me.m_ValueNode.Value Is Nothing Then
                    Return GetType(String)
                End If
                Return Me.m_ValueNode.Value.[GetType]()
            End Get
        End Property

        Public Property Format() As TypeFormatInfo
            Get
                Return Me.m_Format
            End Get
            Set(ByVal value As TypeFormatInfo)
                Me.m_Format = value
                ' A Nothing format is stored, but the current node is then kept and nothing is
                ' replayed.
                If Not Me.m_Format Is Nothing Then
                    Dim rawData As Byte() = Nothing
                    ' The old node's kind, lower-cased type name and raw bytes are captured before
                    ' the clone below replaces the node.
                    Dim sameNodeType = TypeOf Me.m_ValueNode Is ScalarTreeNode
                    Dim currentTypeName As String = String.Empty
                    If Not Me.m_ValueNode Is Nothing AndAlso Not Me.m_ValueNode.Format Is Nothing Then
                        currentTypeName = Me.m_ValueNode.Format.TypeName.ToLower()
                    End If
                    If Not Me.m_ValueNode Is Nothing Then
                        rawData = Me.m_ValueNode.RawValue
                    End If
                    Me.m_ValueNode = Me.m_Format.TypeRootNode.Clone()
                    Me.m_ValueNode.Format = Me.m_Format
                    ' Old bytes are copied only when both nodes are scalar or the type names match
                    ' ignoring case, e.g. "Temp" and "TEMP". With no old node the name is empty
                    ' and rawData is Nothing. If the copy or save throws, the exception is ignored
                    ' and the clone keeps its own contents.
                    If (sameNodeType AndAlso TypeOf Me.m_ValueNode Is ScalarTreeNode) OrElse Me.m_Format.TypeName.ToLower() = currentTypeName Then
                        Try
                            Me.m_ValueNode.RawValue = rawData
                            Me.m_ValueNode.Save()
                        Catch generatedExceptionName As Exception
                        End Try
                    End If
                    ' Buffered bytes win over a buffered value and are applied as little-endian
                    ' with a save; both buffers are cleared so a later format change does not
                    ' replay them.
                    If Me.m_TemporaryBinaryData IsNot Nothing Then
                        Me.SetBinaryData(Me.m_TemporaryBinaryData, Endianness.LittleEndian, True)
                        Me.m_TemporaryBinaryData = Nothing
                        Me.m_TemporaryValue = Nothing
                    ElseIf Me.m_TemporaryValue IsNot Nothing Then
                        Me.SetValue(Me.m_TemporaryValue)
                        Me.m_TemporaryValue = Nothing
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property ValueNode() As TreeNodeBase
            Get
                Return Me.m_ValueNode
            End Get
        End Property

        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
            Me.IncludeInBinaryStream = False
        End Sub

        ''' <summary>
        ''' The format must not be Nothing, or reading TypeRootNode throws.
        ''' </summary>
        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal format As TypeFormatInfo)
            MyBase.New(owner, name)
            Me.IncludeInBinaryStream = False
            Me.m_Format = format
            Me.m_ValueNode = Me.m_Format.TypeRootNode.Clone()
        End Sub

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            ' Without a node, returns bytes buffered by SetSerializedValue, else an empty array.
            If Me.m_ValueNode Is Nothing Then
                If Me.m_TemporaryBinaryData IsNot Nothing Then
                    Return Me.m_TemporaryBinaryData
                End If
                Return New Byte() {}
            End If

            If endianness = Braretix.Shared.Tools.Endianness.LittleEndian Then
                Return Me.m_ValueNode.RawValue
            End If

            ' Big-endian callers get a reversed clone, leaving the node's bytes in little-endian
            ' order; e.g. {0x01, 0x02} comes back as {0x02, 0x01}.
            Dim result As Byte() = CType(Me.m_ValueNode.RawValue.Clone(), Byte())
            Array.Reverse(result)

            Return result
        End Function

        ''' <summary>
        ''' Inverse of GetBinaryData: big-endian input is cloned and reversed before storing, so the
        ''' caller's array is untouched. Without a node the bytes are not kept, yet saveAfter still
        ''' calls Save.
        ''' </summary>
        Public Overrides Sub SetBinaryData(ByVal data As Byte(), ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            If Me.m_ValueNode IsNot Nothing Then
                If endianness = Braretix.Shared.Tools.Endianness.BigEndian Then
                    data = CType(data.Clone(), Byte())
                    Array.Reverse(data)
                End If
                ' A FieldValueOutOfRangeException from the node is swallowed, so the caller sees
                ' no error.
                Try
                    Me.m_ValueNode.RawValue = data
                Catch ex As FieldValueOutOfRangeException
                End Try
            End If
            If saveAfter Then
                Me.Save()
            End If
        End Sub

        Public Overrides Function GetSerializedValue() As String
            Return Convert.ToBase64String(Me.GetBinaryData(Endianness.LittleEndian))
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            ' Malformed Base64 throws FormatException before any state changes; without a node the
            ' bytes are buffered for the Format setter.
            Dim binaryData As Byte() = Convert.FromBase64String(value)
            If Me.m_ValueNode Is Nothing Then
                Me.m_TemporaryBinaryData = binaryData
            Else
                Me.SetBinaryData(binaryData, Endianness.LittleEndian, True)
            End If
            Me.Save()
        End Sub

        ''' <summary>
        ''' The force flag is not consulted; the node saves whenever one exists.
        ''' </summary>
        Public Overrides Sub Save(ByVal force As Boolean)
            If Me.m_ValueNode IsNot Nothing Then
                Me.m_ValueNode.Save()
            End If
        End Sub

        Public Overrides Sub Cancel()
            ' With pending changes, the value before cancelling is captured so listeners get one
            ' event from it to the restored value; otherwise no event is raised here.
            If Me.HasChanged() AndAlso Not Me.m_ValueNode Is Nothing Then
                Dim oldValue = Me.m_ValueNode.Value
                Me.m_ValueNode.Cancel()
                Dim e2 As New PropertyValueChangedEventArgs(Me, oldValue, Me.m_ValueNode.Value)
                Me.OnValueChanged(e2)
            Else
                If Not Me.m_ValueNode Is Nothing Then
                    Me.m_ValueNode.Cancel()
                End If
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            If Me.m_ValueNode Is Nothing Then
                Return False
            End If
            ' Change tracking comes from the node's RawValueHolder, so it follows byte-level
            ' edits.
            Return Me.m_ValueNode.RawValueHolder.HasChanged()
        End Function

        Protected Overrides Function GetValue() As Object
            If Me.m_ValueNode Is Nothing Then
                Return Nothing
            End If
            ' Enum nodes report their numeric value rather than their Value object.
            If TypeOf Me.m_ValueNode Is EnumTreeNode Then
                Return CType(Me.m_ValueNode, EnumTreeNode).NumericValue
            End If
            Return Me.m_ValueNode.Value
        End Function

        Private Function IPropertyWithUnits_GetValueForUnit(unit As Unit) As Object Implements IPropertyWithUnits.GetValueForUnit
            Throw New NotImplementedException()
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            ' The readonly check runs before buffering, so a readonly property rejects values even
            ' without a node.
            If Me.IsReadOnly Then
                Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.Name, Me.Owner.[GetType]()))
            End If
            If Not Me.m_ValueNode Is Nothing Then
                ' Built before assignment so it captures the node's previous value.
                Dim changeEvent As New PropertyValueChangedEventArgs(Me, Me.m_ValueNode.Value, value)
                Me.m_ValueNode.Value = value
                Me.OnValueChanged(changeEvent)
            Else
                Me.m_TemporaryValue = value
            End If
        End Sub

        Private Sub IPropertyWithUnits_SetValueFromUnit(value As Object, unit As Unit) Implements IPropertyWithUnits.SetValueFromUnit
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Skips the readonly check; without a node the value is neither stored nor buffered.
        ''' </summary>
        Public Overrides Sub FastSetValue(ByVal value As Object)
            If Not Me.m_ValueNode Is Nothing Then
                Dim changeEvent As New PropertyValueChangedEventArgs(Me, Me.m_ValueNode.Value, value)
                Me.m_ValueNode.Value = value
                Me.OnValueChanged(changeEvent)
            End If
        End Sub

        Private Sub IPropertyWithUnits_FastSetBaseValue(value As Object) Implements IPropertyWithUnits.FastSetBaseValue
            Throw New InvalidOperationException($"Fast set base value is not allowed on {Me.GetType().FullName}")
        End Sub

        ''' <summary>
        ''' Re-raises with this property as the source so listeners see edits made directly on the
        ''' node.
        ''' </summary>
        Private Sub m_ValueNode_ValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_ValueNode.ValueChanged
            Dim newChangeEvent As New PropertyValueChangedEventArgs(Me, e.OldValue, e.NewValue)
            Me.OnValueChanged(newChangeEvent)
        End Sub

        Public Overrides Sub CopyTo(ByVal resourceProperty As ObjectProperty)
            Dim targetProperty As DrfConfigurationProperty = TryCast(resourceProperty, DrfConfigurationProperty)
            ' The target's format is aligned first, only when it differs by reference, so it has a
            ' node of the same shape before the base copy.
            If Not targetProperty Is Nothing AndAlso targetProperty.Format IsNot Me.Format Then
                targetProperty.Format = Me.Format
            End If
            MyBase.CopyTo(resourceProperty)
        End Sub

        Public ReadOnly Property BaseUnits As Unit Implements IPropertyWithUnits.BaseUnits
            Get
                ' Unit members forward only for a scalar node, which they cast to
                ' IPropertyWithUnits; other nodes give Nothing or 0 and ignore writes.
                If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                    Return CType(Me.m_ValueNode, IPropertyWithUnits).BaseUnits
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public Property BaseValue As Double Implements IPropertyWithUnits.BaseValue
            Get
                If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                    Return CType(Me.m_ValueNode, IPropertyWithUnits).BaseValue
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Double)
                If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                    CType(Me.m_ValueNode, IPropertyWithUnits).BaseValue = value
                End If
            End Set
        End Property

        Public Sub ChangeMeasurementSystem(newSystem As MeasurementSystem) Implements IPropertyWithUnits.ChangeMeasurementSystem
            If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                CType(Me.m_ValueNode, IPropertyWithUnits).ChangeMeasurementSystem(newSystem)
            End If
        End Sub

        Public ReadOnly Property FormattedValue As String Implements IPropertyWithUnits.FormattedValue
            Get
                If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                    Return CType(Me.m_ValueNode, IPropertyWithUnits).FormattedValue
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Sub ResetUnits() Implements IPropertyWithUnits.ResetUnits
            If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                CType(Me.m_ValueNode, IPropertyWithUnits).ResetUnits()
            End If
        End Sub

        Public Property Units As Unit Implements IPropertyWithUnits.Units
            Get
                If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                    Return CType(Me.m_ValueNode, IPropertyWithUnits).Units
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Unit)
                If TypeOf Me.m_ValueNode Is ScalarTreeNode Then
                    CType(Me.m_ValueNode, IPropertyWithUnits).Units = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Units are never reported as frozen; writes are ignored.
        ''' </summary>
        Public Property FreezeUnits As Boolean Implements IPropertyWithUnits.FreezeUnits
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Private Sub IPropertyWithUnits_SetBaseUnits(units As Unit) Implements IPropertyWithUnits.SetBaseUnits
            Throw New InvalidOperationException($"Changing of base units is not allowed on {Me.GetType().FullName}")
        End Sub
    End Class

End Namespace
