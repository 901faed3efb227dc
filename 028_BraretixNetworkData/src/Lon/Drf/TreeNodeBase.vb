Imports System.Collections.ObjectModel
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Lon.Drf
    ''' <summary>
    ''' TreeNode base class.
    ''' </summary>
    <DebuggerDisplay("{NodeInfo.Type}  Name={Display}")>
    Public MustInherit Class TreeNodeBase
        Inherits ObjectProperty
        Implements ICloneable
        Implements ISupportsQueryPath

#Region " Attributes "

        Private m_Parent As TreeNodeBase
        Private m_Nodes As List(Of TreeNodeBase)
        Private m_ReadOnlyNodes As TreeNodeReadOnlyCollection
        Private m_NodeInfo As NodeInfo
        Private m_RawValue As RawValueHolder
        Private m_ByteOffset As Int32 = -1
        Private m_OwnerEntity As Object
        Private m_InValueUpdate As Boolean
        Private m_Format As TypeFormatInfo

#End Region

#Region " Properties "

        ''' <summary>
        ''' Determines whether the current node is a standard scalar/array or a structure or an array of structure
        ''' </summary>
        Public MustOverride ReadOnly Property IsStructure As Boolean

        ''' <summary>
        ''' Returns a clone of the node
        ''' </summary>
        ''' <returns>The clone</returns>
        Friend MustOverride Function InternalClone(owner As TreeNodeBase) As TreeNodeBase

        Public Overrides ReadOnly Property Name As String
            Get
                If NodeInfo Is Nothing Then
                    Return MyBase.Name
                Else
                    Return NodeInfo.Name
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the parent node
        ''' </summary>
        Public ReadOnly Property Parent As TreeNodeBase
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the node information associated with the current node
        ''' </summary>
        Public ReadOnly Property NodeInfo As NodeInfo
            Get
                Return m_NodeInfo
            End Get
        End Property

        ''' <summary>
        ''' Returns the child record fields associated with the current node
        ''' </summary>
        Public Overridable Overloads ReadOnly Property Nodes As TreeNodeReadOnlyCollection
            Get
                Return m_ReadOnlyNodes
            End Get
        End Property

        Public Overrides ReadOnly Property HasChildren As Boolean
            Get
                If m_Nodes Is Nothing Then
                    Return False
                Else
                    Return (m_Nodes.Count > 0)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the current node or one of its children value.
        ''' <remarks>
        ''' If the current node has childrens then a separator will be used to delimitate
        ''' each children value.
        ''' </remarks>
        ''' </summary>
        Public Overridable Property RawValue As Byte()
            Get
                ' Need to makes sure that the current node value containing the bytes surrounding the node's size 
                ' has been loaded.
                Me.PerformInitialRefreshValue()

                ' Returns NodeInfo.Size bytes of the shared record buffer, starting at this node's
                ' offset.
                Return Me.RawValueHolder.GetBytes(ByteOffset, NodeInfo.Size)
            End Get
            Set
                If (Me.OwnerEntity IsNot Nothing) AndAlso (Me.OwnerEntity.ReadOnly) Then
                    Throw New InvalidOperationException(String.Format("The value of the field cannot be modified since the data entity ""{0}"" is read only.", Me.OwnerEntity.Name))
                End If
                ' The previous value is captured before writing so the entity is told only about
                ' real changes.
                Dim ancVal = Me.GetValueReadIfNotRoot()
                Me.InternalSetRawValue(Value, False, True)
                If Me.OwnerEntity IsNot Nothing AndAlso Not Object.Equals(ancVal, Me.Value) Then
                    Me.OwnerEntity.NotifyValueChanged(EventArgs.Empty)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Returns the raw value holder
        ''' </summary>
        Public ReadOnly Property RawValueHolder As RawValueHolder
            Get
                Return m_RawValue
            End Get
        End Property

        ''' <summary>
        ''' Returns the node byte offset i.e. its relative position inside the raw value data.
        ''' </summary>
        Public ReadOnly Property ByteOffset As Int32
            Get
                ' -1 means no override has been applied, so the offset comes from NodeInfo.
                If m_ByteOffset = -1 Then
                    Return NodeInfo.Offset
                Else
                    Return m_ByteOffset
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the root node of the current node
        ''' </summary>
        Public ReadOnly Property RootNode As TreeNodeBase
            Get
                If Parent Is Nothing Then
                    Return Me
                Else
                    Return Parent.RootNode
                End If
            End Get
        End Property

        ''' <summary>
        ''' Determines if the current node is the root node
        ''' </summary>
        Public ReadOnly Property IsRoot As Boolean
            Get
                Return (Parent Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Returns the prodabase entity wich this node belongs to
        ''' </summary>
        Public ReadOnly Property OwnerEntity As Object
            Get
                If IsRoot Then
                    Return m_OwnerEntity
                Else
                    ' Only the root stores the entity. Other nodes always resolve it through the
                    ' root, so SetOwnerEntity on a child has no effect on reads.
                    Return RootNode.OwnerEntity
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the node relative or full units i.e. with array index, record, etc.
        ''' </summary>
        Public ReadOnly Property Units As String
            Get
                Dim owner = Me.OwnerEntity

                Dim relativeUnits As String
                ' Get the relative units
                If (Me.Format IsNot Nothing AndAlso
                    Me.Format.ConversionInfo IsNot Nothing) Then
                    If Me.IsRoot Then
                        relativeUnits = Me.Format.ConversionInfo.GetUnits
                    Else
                        relativeUnits = Me.Format.ConversionInfo.GetUnits(Me.FullName)
                    End If
                Else
                    relativeUnits = String.Empty
                End If

                ' Falls back to the NodeInfo units when the conversion gives none.
                If String.IsNullOrEmpty(relativeUnits) Then
                    Return Me.NodeInfo.Units
                Else
                    Return relativeUnits
                End If

            End Get
        End Property

        ''' <summary>
        ''' Returns the full node name i.e. relative to the last record and including the index as number when
        ''' we have an array.
        ''' </summary>
        Public ReadOnly Property FullName As String
            Get
                ' The root contributes an empty name, so paths are relative to the record and
                ' never start with the root's name.
                If Parent Is Nothing Then Return String.Empty

                Dim parentName = Parent.FullName

                ' Array nodes add no name segment, and array children add their index. Example:
                ' root -> array -> element "temp" at index 2 gives ".temp[2]", trimmed to
                ' "temp[2]".
                If Not TypeOf Me Is ArrayTreeNode Then
                    parentName &= String.Format(".{0}", Name)
                End If

                If TypeOf Parent Is ArrayTreeNode Then
                    ' IndexOf scans the parent's children, so the index is this node's position in
                    ' the list.
                    parentName &= String.Format("[{0}]", Parent.Nodes.IndexOf(Me))
                End If

                Return parentName.TrimStart("."c)
            End Get
        End Property

        ''' <summary>
        ''' Returns the query path used to identify the node
        ''' </summary>
        ReadOnly Property QueryPath As String Implements ISupportsQueryPath.QueryPath
            Get
                Dim path As String = String.Empty
                ' An unowned node has no entity prefix, and the root adds no lookup segment.
                If Me.OwnerEntity IsNot Nothing Then path &= String.Format("{0}/RootFieldNode", Me.OwnerEntity.QueryPath)
                If Not Me.IsRoot Then path &= String.Format("/GetNodeFromPath({0})", Me.FullName)
                Return path
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType As Type
            Get
                Return GetType(Object)
            End Get
        End Property

        ''' <summary>
        ''' Returns or sets the type format tied to the current node. If an owner entity is available then
        ''' it will be used to get the value of the format.
        ''' </summary>
        Public Property Format As TypeFormatInfo
            Get
                ' An owner entity's format overrides every node's own format. Without an owner,
                ' the root uses its stored format and children inherit their parent's.
                If Me.OwnerEntity IsNot Nothing Then
                    Return Me.OwnerEntity.Format
                Else
                    If Me.IsRoot OrElse (Me.Parent Is Nothing) Then
                        Return Me.m_Format
                    Else
                        Return Me.Parent.Format
                    End If
                End If

            End Get
            Set(value As TypeFormatInfo)
                Me.m_Format = value
            End Set
        End Property

        ''' <summary>
        ''' A new collection of the direct children is built on each call.
        ''' </summary>
        Public Overrides ReadOnly Property Properties As ObjectPropertyCollection(Of ObjectProperty)
            Get
                Dim result As New ObjectPropertyCollection(Of ObjectProperty)

                If m_Nodes IsNot Nothing Then
                    For Each node In Me.Nodes
                        result.Add(node)
                    Next
                End If

                Return result
            End Get
        End Property

#End Region

        Protected Sub New(ByVal parent As TreeNodeBase, ByVal nodeInfo As NodeInfo)
            ' nodeInfo is dereferenced here, so it must not be Nothing.
            MyBase.New(parent, nodeInfo.Name)

            m_Parent = parent
            m_NodeInfo = nodeInfo

            ' Only the root allocates the byte buffer, sized to the whole record. Every descendant
            ' shares that same holder and reads or writes its own ByteOffset/Size slice, so writes
            ' through any node are visible to all nodes.
            If (m_Parent Is Nothing) Then
                ' The current node is the root node and it doesn't have a parent so it is the base holder for 
                ' the  value. Other nodes will have the RawValueHolder attached to the root and will read their 
                ' portion for their value  (Substring)
                m_RawValue = New RawValueHolder(Me.NodeInfo.Size)
            Else
                m_RawValue = m_Parent.RawValueHolder
            End If
        End Sub

        Public Shared Function FromBasicType(format As TypeFormatInfo) As TreeNodeBase
            Dim info As New NodeInfo
            ' TypeName must be a NodeType member name, otherwise Enum.Parse throws. Types not
            ' listed below return Nothing.
            info.Type = [Enum].Parse(GetType(NodeType), format.TypeName)
            info.TypeFile = DrfManager.GetFileFromProgramId(Of TypeFile)(FileScope.Standard, ProgramIdInfo.Empty, True)
            info.Name = format.TypeName

            Select Case info.Type
                Case NodeType.BitField : info.Size = 1 : Return New BitFieldTreeNode(Nothing, info, 0, 1, 1, 0, 0, False, 7, 1)
                Case NodeType.Enumeration : info.Size = 1 : Return New EnumTreeNode(Nothing, info, SByte.MinValue, SByte.MaxValue, FileScope.Standard, -1)
                Case NodeType.Float : info.Size = 4 : Return New ScalarTreeNode(Nothing, info, Int32.MinValue, Int32.MaxValue, 1, 0, 0)
                Case NodeType.SignedChar : info.Size = 1 : Return New ScalarTreeNode(Nothing, info, SByte.MinValue, SByte.MaxValue, 1, 0, 0)
                ' In this type set Long is 2 bytes and Short is 1 byte, and the limits follow
                ' those widths.
                Case NodeType.SignedLong : info.Size = 2 : Return New ScalarTreeNode(Nothing, info, Int16.MinValue, Int16.MaxValue, 1, 0, 0)
                Case NodeType.SignedQuad : info.Size = 4 : Return New ScalarTreeNode(Nothing, info, Int32.MinValue, Int32.MaxValue, 1, 0, 0)
                Case NodeType.SignedShort : info.Size = 1 : Return New ScalarTreeNode(Nothing, info, SByte.MinValue, SByte.MaxValue, 1, 0, 0)
                Case NodeType.UnsignedChar : info.Size = 1 : Return New ScalarTreeNode(Nothing, info, Byte.MinValue, Byte.MaxValue, 1, 0, 0)
                Case NodeType.UnsignedLong : info.Size = 2 : Return New ScalarTreeNode(Nothing, info, UInt16.MinValue, UInt16.MaxValue, 1, 0, 0)
                Case NodeType.UnsignedShort : info.Size = 1 : Return New ScalarTreeNode(Nothing, info, Byte.MinValue, Byte.MaxValue, 1, 0, 0)
                ' Three bytes hold -2^23 through 2^23-1.
                Case NodeType.S24 : info.Size = 3 : Return New ScalarTreeNode(Nothing, info, -8388608, 8388607, 1, -2, 0)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Returns the node fully qualified path.
        ''' </summary>
        Public Overridable Function Display() As String
            Return Me.Name
        End Function

        Public Overridable Function GetNodeFromPath(path As String) As TreeNodeBase
            ' if the path is the same as the node's name then return it
            If String.Equals(path, Me.Name) Then Return Me

            ' If the node has no child then it can't hold the node for the specified path
            If Not Me.HasChildren Then Return Nothing

            ' Segments are field names split by '.', or numeric indexes in [] or (). For example,
            ' "rec.vals[2]" matches "rec", "vals" and "[2]". Characters the pattern does not match
            ' are skipped.
            Dim pattern As String = "\s*(?<FieldName>[^\.\[\]\(\)]+)|([\[\(](?<Index>\d+)[\]\)])\.?\s*"

            Dim matches = Regex.Matches(path, pattern)

            Dim cur = Me
            Dim memo As TreeNodeBase = Nothing
            ' To load all nodes unless one specified contains all later nodes
            For Each match As Match In matches
                If match.Groups("FieldName").Success Then
                    ' If the field name matches the name of the current node then no need to go further
                    If String.Equals(Me.Name, match.Groups("FieldName").Value, StringComparison.InvariantCultureIgnoreCase) Then
                        memo = cur
                    Else
                        memo = cur.GetChildFromName(match.Groups("FieldName").Value)
                    End If
                ElseIf match.Groups("Index").Success Then
                    ' Comparing as Double means an overlong index string yields Nothing instead of
                    ' overflowing CInt.
                    If (cur.HasChildren) AndAlso
                        (CDbl(match.Groups("Index").Value) < cur.Nodes.Count) Then
                        memo = cur.Nodes(CInt(match.Groups("Index").Value))
                    Else
                        memo = Nothing
                    End If
                End If

                ' Any unresolved segment makes the whole lookup return Nothing.
                If memo Is Nothing Then Return Nothing Else cur = memo
            Next

            Return cur

        End Function

        ''' <summary>
        ''' The first child whose name matches, ignoring case, is returned.
        ''' </summary>
        Private Function GetChildFromName(name As String) As TreeNodeBase
            If Not Me.HasChildren Then Return Nothing

            For Each node In Me.Nodes
                If String.Equals(node.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return node
                End If
            Next

            Return Nothing
        End Function

        Public Shadows Function Clone() As TreeNodeBase
            ' The clone is created with no owner node.
            Return Me.InternalClone(Nothing)
        End Function

        ''' <summary>
        ''' Copies all properties implementation of the current object to the specified object
        ''' </summary>
        ''' <param name="toNode">The destination object</param>
        Friend Sub CopyProperties(ByVal toNode As TreeNodeBase)
            toNode.m_ByteOffset = Me.m_ByteOffset
        End Sub

        Private Function CloneObject() As Object Implements System.ICloneable.Clone
            Return Me.Clone()
        End Function

        Protected Overridable Function CollectValue() As Object
            If Not HasChildren Then
                Return GetValueFromStoredRawValue()
            Else
                Dim res As String = String.Empty

                For Each node In Me.Nodes
                    res &= node.Value & DrfManager.Options.FieldSeparator
                Next

                ' TrimEnd removes every trailing separator, so trailing empty child values
                ' disappear. With ';', children "1","2","" give "1;2".
                Return res.TrimEnd(CChar(DrfManager.Options.FieldSeparator))
            End If
        End Function

        ''' <summary>
        ''' Assigns to the current leaf value the raw byte present in the specified range
        ''' </summary>
        ''' <param name="rawValue">The raw value information containing the new raw byte to apply</param>
        ''' <param name="startByteIndex">The index of the first byte to consider while assigning the current node and to apply to the
        ''' current node value.</param>
        ''' <param name="performValidation">When true the value is validated before being applied</param>
        ''' <remarks>
        ''' <para>First the raw value is validated. It is validated by forwarding the validation call to all nodes
        ''' present between the first byte of the specified raw value and the last byte of the current node.</para>
        ''' </remarks>
        Protected Overridable Sub AssignRawValueLeaf(rawValue As RawValueHolder, startByteIndex As Integer, performValidation As Boolean)
            ' Validation runs only when the caller asks for it and the global option is enabled.
            If (performValidation) AndAlso (DrfManager.Options.RawValueValidationEnabled) Then
                ValidateRawValue(rawValue, startByteIndex)
            End If

            ' Flush the value after retrieving it if needed
            Dim ancVal = GetValueReadIfNotRoot()

            ' rawValue(0) matches holder byte startByteIndex, so this node's bytes start at
            ' ByteOffset - startByteIndex. Example: start 4, node offset 6, size 2 copies input
            ' bytes 2..3 into holder bytes 6..7.
            m_RawValue.WriteBytes(rawValue.RawValue, Me.ByteOffset - startByteIndex, Me.ByteOffset, NodeInfo.Size)

            If Not Object.Equals(ancVal, Value) Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, ancVal, Value))
            End If
        End Sub

        ''' <summary>
        ''' Assigns to the current node value the raw byte present in the specified range
        ''' </summary>
        ''' <param name="rawValue">The raw value information containing the new raw byte to apply</param>
        ''' <param name="startByteIndex">The index of the first byte to consider while assigning the current node and to apply to the
        ''' current node value.</param>
        ''' <param name="performValidation">When true the value is validated before being applied</param>
        ''' <remarks>
        ''' <para>First the raw value is validated. It is validated by forwarding the validation call to all nodes
        ''' present between the first byte of the specified raw value and the last byte of the current node.</para>
        ''' </remarks>
        Protected Sub AssignRawValue(rawValue As RawValueHolder, startByteIndex As Integer, performValidation As Boolean, isTransactionOwner As Boolean)
            ' Check if first data need to be refresh
            ' Flush the value after retrieving it if needed
            Dim ancVal = GetValueReadIfNotRoot()

            ' Start the transaction in this node
            If (isTransactionOwner) Then m_RawValue.StartTransaction()

            ' While this flag is set, a child's change event still fires on the child, but the
            ' bubbled call into this node returns early. Ancestors get one event for the whole
            ' batch after EndValueUpdate, not one per child.
            BeginValueUpdate()
            Try
                For Each node As TreeNodeBase In m_Nodes
                    ' Children are visited in list order. The loop stops at the first child whose
                    ' offset lies past the end of the supplied bytes, so shorter input updates only
                    ' the leading fields.
                    If node.ByteOffset - startByteIndex >= rawValue.RawValue.Length Then Exit For
                    If node.HasChildren Then
                        node.AssignRawValue(rawValue, startByteIndex, performValidation, False)
                    Else
                        node.AssignRawValueLeaf(rawValue, startByteIndex, performValidation)
                    End If
                Next
            Finally
                EndValueUpdate()
            End Try

            ' Save all nodes under this one together
            If isTransactionOwner Then Me.RawValueHolder.CommitTransaction()

            If Not Object.Equals(ancVal, Value) Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, ancVal, Value))
            End If
        End Sub

        ''' <summary>
        ''' Assigns to the current node the raw byte present in the specified raw value
        ''' </summary>
        ''' <param name="rawValue">The raw value information containing the new raw byte to apply</param>
        ''' <param name="saveAfter">Indicates that the node's value needs to be saved after reflected the changes.</param>
        ''' <param name="performValidation">Validates the new raw value before applying the changes.</param>
        Public Sub InternalSetRawValue(rawValue As Byte(), saveAfter As Boolean, performValidation As Boolean)
            ' The array is wrapped with index 0 at this node's first byte, which is why ByteOffset
            ' is passed as the start index.
            Dim info As New RawValueHolder(rawValue)

            If (HasChildren) Then
                ' Any failure while assigning a structure rolls back every child write made since
                ' the transaction started. Leaf assignments open no transaction.
                Try
                    AssignRawValue(info, Me.ByteOffset, performValidation, True)
                Catch ex As Exception
                    m_RawValue.RollbackTransaction()
                    Throw
                End Try
            Else
                AssignRawValueLeaf(info, Me.ByteOffset, performValidation)
            End If


            If (saveAfter) Then m_RawValue.Save()
        End Sub

        ''' <summary>
        ''' Assigns a specific value to the current leaf node
        ''' </summary>
        ''' <remarks>
        ''' <para>Once the new raw value extracted from the value it will be applied.</para>
        ''' </remarks>
        Friend Overridable Sub AssignValueLeaf(ByVal value As Object)
            ' Validation runs before the old value is read or any byte is written, so a rejected
            ' value leaves the holder unchanged.
            ValidateValue(value)

            ' Flush the value after retrieving it if needed
            Dim ancVal = GetValueReadIfNotRoot()

            ' The converted bytes are copied from index 0 for exactly NodeInfo.Size bytes at this
            ' node's offset.
            m_RawValue.WriteBytes(GetRawValueFromValue(value), 0, Me.ByteOffset, NodeInfo.Size)

            If Not Object.Equals(ancVal, Me.Value) Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, ancVal, Me.Value))
            End If
        End Sub

        ''' <summary>
        ''' Used to assign a value to a specific node. This function is recursive
        ''' </summary>
        ''' <param name="fields">The array of fields</param>
        ''' <param name="currentFieldIndex">The current field index</param>
        Protected Overridable Sub AssignValue(fields As String(), ByRef currentFieldIndex As Int32, isTransactionOwner As Boolean)
            ' Flush the value after retrieving it if needed
            Dim ancVal = GetValueReadIfNotRoot()

            ' Start the transaction in this node
            If (isTransactionOwner) Then m_RawValue.StartTransaction()

            BeginValueUpdate()
            Try
                For Each node As TreeNodeBase In m_Nodes
                    If (currentFieldIndex >= fields.Length) Then Exit For
                    If node.HasChildren Then
                        node.AssignValue(fields, currentFieldIndex, False)
                    Else
                        node.AssignValueLeaf(fields(currentFieldIndex))
                        currentFieldIndex += 1
                    End If
                Next
            Finally
                EndValueUpdate()
            End Try

            ' Save all nodes under this one together
            If isTransactionOwner Then Me.RawValueHolder.CommitTransaction()

            If Not Object.Equals(ancVal, Value) Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, ancVal, Value))
            End If
        End Sub

        ''' <summary>
        ''' Gets the node value form the stored raw value in the value holder instance
        ''' </summary>
        ''' <remarks>
        ''' Implementors should extract the value from the stored raw value.
        ''' </remarks>
        Protected Overridable Function GetValueFromStoredRawValue() As Object
            Return String.Empty
        End Function

        ''' <summary>
        ''' Extracts from the specified value the raw value associated.
        ''' </summary>
        Protected Overridable Function GetRawValueFromValue(value As Object) As Byte()
            Return New Byte() {}
        End Function

        ''' <summary>
        ''' Validates the data present into the specified chunck of bytes. If the validation
        ''' fails then an exception will be raised.
        ''' </summary>
        ''' <param name="rawValue">The raw value containing the bytes to validate</param>
        ''' <param name="startByteIndex">The global index from where a the value will be extracted</param>
        ''' <remarks>
        ''' Validation should not raise any PropertyChanged event since this node will be validated
        ''' before applying the new value.
        ''' </remarks>
        Protected Overridable Sub ValidateRawValue(rawValue As RawValueHolder, startByteIndex As Integer)
            ' By default nothing is done. This is the role of the implementor
        End Sub

        ''' <summary>
        ''' Validates the leaf value before being assigned
        ''' </summary>
        ''' <param name="value">The leaf value</param>
        ''' <remarks>
        ''' Throws an exception if not valid.
        ''' </remarks>
        Protected Overridable Sub ValidateValue(value As Object)
            ' By default nothing is done. This is the role of the implementor
        End Sub

        ''' <summary>
        ''' Adds a new valid node as a child of the current node and sets its byteOffset accordingly
        ''' </summary>
        Public Sub AddNode(ByVal node As TreeNodeBase)
            ' Structure changes are refused once the entity is bound to a network. InternalAddNode
            ' skips this check.
            If ((TypeOf Me.OwnerEntity Is DataEntity) AndAlso (Me.OwnerEntity.Network IsNot Nothing)) Then
                Throw New InvalidOperationException("A node can be added only into unbound entities.")
            End If

            InternalAddNode(node)
        End Sub

        Friend Sub InternalAddNode(ByVal node As TreeNodeBase)
            ' Created lazily. The read-only wrapper views the same list, so later additions show
            ' through Nodes.
            If (m_Nodes Is Nothing) Then
                m_Nodes = New List(Of TreeNodeBase)
                m_ReadOnlyNodes = New TreeNodeReadOnlyCollection(m_Nodes, Me)
            End If

            m_Nodes.Add(node)
            ' The child is pointed at this node's holder. Its parent link and offset are not
            ' changed here.
            node.m_RawValue = m_RawValue
        End Sub

        Protected Overrides Sub OnValueChanged(e As PropertyValueChangedEventArgs)
            If Me.m_InValueUpdate Then Return
            ' When the synchronizer needs marshalling, the same method is invoked again on its
            ' thread. There InvokeRequired is False, so the event is raised and bubbled exactly
            ' once.
            If ((TypeOf Me.OwnerEntity Is DataEntity) AndAlso
                (Me.OwnerEntity.ObjectServer IsNot Nothing) AndAlso
                (Me.OwnerEntity.ObjectServer.Synchronizer IsNot Nothing) AndAlso
                (Me.OwnerEntity.ObjectServer.Synchronizer.InvokeRequired)) Then

                Me.OwnerEntity.ObjectServer.Synchronizer.Invoke(New EventHandlerCallback(AddressOf Me.OnValueChanged), New Object() {e})
            Else
                MyBase.OnValueChanged(e)
                ' Bubbles the child's event arguments up through every ancestor to the root.
                If Me.Parent IsNot Nothing Then Me.Parent.OnValueChanged(e)
            End If
        End Sub

        Public Sub SetOwnerEntity(entity As Object)
            m_OwnerEntity = entity
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

        ''' <summary>
        ''' Stores only this node's byte range from the shared holder.
        ''' </summary>
        Public Overrides Sub Save(force As Boolean)
            Me.RawValueHolder.SaveBytes(Me.ByteOffset, Me.NodeInfo.Size)
        End Sub

        Public Overrides Sub Cancel()
            Dim prevVal As Object = Nothing
            ' Value is read only when the holder is initialized, because reading it otherwise
            ' would refresh the whole entity just to cancel.
            If m_RawValue.Initialized Then prevVal = Me.Value
            Me.RawValueHolder.CancelBytes(Me.ByteOffset, Me.NodeInfo.Size)
            If m_RawValue.Initialized Then
                If Not Object.Equals(prevVal, Me.Value) Then
                    OnValueChanged(New PropertyValueChangedEventArgs(Me, prevVal, Me.Value))
                End If

                If ((Me.OwnerEntity IsNot Nothing) AndAlso (Not Object.Equals(prevVal, Me.Value))) Then
                    Me.OwnerEntity.NotifyValueChanged(EventArgs.Empty)
                End If
            End If
        End Sub

        Friend Overridable Function GetRawValueOfSize(size As Integer) As Byte()
            Return RawValueHolder.GetRawValueOfSize(Me.RawValue, size)
        End Function

        ''' <summary>
        ''' The Refreshing flag stops re-entry, because reads made during the entity refresh come
        ''' back through here. The refresh happens only while the holder is uninitialized, and the
        ''' Finally block clears the flag even if Refresh throws.
        ''' </summary>
        Protected Overridable Sub PerformInitialRefreshValue()
            If (Not Me.RawValueHolder.Refreshing) AndAlso
               (Me.OwnerEntity IsNot Nothing) AndAlso
               (Not Me.RawValueHolder.Initialized) Then
                ' Refresh the entity to get the node's value. It will update the raw value holder accordingly.
                Try
                    Me.RawValueHolder.Refreshing = True
                    Me.OwnerEntity.Refresh()
                Finally
                    Me.RawValueHolder.Refreshing = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Reading Value can start a lazy refresh that loads the bytes, so the old value has to be
        ''' read before anything is written. For a root with an owner that is in a transaction or
        ''' not yet loaded, Value is not read. The holder is marked as initialized instead, so a
        ''' later read never refreshes over the pending bytes, and Nothing is returned. Callers then
        ''' compare Nothing with the new value, which normally counts as a change.
        ''' </summary>
        Protected Function GetValueReadIfNotRoot() As Object
            Dim ancVal As Object = Nothing
            If Me.OwnerEntity Is Nothing Then
                ancVal = Me.Value
            ElseIf Not Me.IsRoot Then
                ' Non root node value relies on the root node
                ' therefore we need to read its value before 
                ' any changes.
                ancVal = Me.Value
            ElseIf Not m_RawValue.InTransaction AndAlso m_RawValue.Initialized Then
                ancVal = Me.Value
            ElseIf Me.IsRoot Then
                Me.m_RawValue.MarkAsInitialized()
            End If

            Return ancVal
        End Function

        Protected Sub BeginValueUpdate()
            m_InValueUpdate = True
        End Sub

        Protected Sub EndValueUpdate()
            m_InValueUpdate = False
        End Sub

        ''' <summary>
        ''' Clears (sets to min and max of type) the custom limits for this scalar node.
        ''' </summary>
        ''' <param name="recursive">indicates if the custom limits in the scalar children nodes will also be cleared</param>
        Public Sub ClearCustomLimits(recursive As Boolean)
            ' Both custom limits are reset to the type limits.
            If TypeOf Me Is ScalarTreeNode Then
                TryCast(Me, ScalarTreeNode).CustomLimits.Maximum = TryCast(Me, ScalarTreeNode).TypeLimits.Maximum
                TryCast(Me, ScalarTreeNode).CustomLimits.Minimum = TryCast(Me, ScalarTreeNode).TypeLimits.Minimum
            End If
            If (recursive AndAlso Me.HasChildren) Then
                For Each node In Me.Nodes
                    node.ClearCustomLimits(True)
                Next
            End If
        End Sub

        Friend Sub SetNodeInfo(info As NodeInfo)
            m_NodeInfo = info
        End Sub

        ''' <summary>
        ''' Goes through the full SetValue path, with the same read-only check and notifications.
        ''' </summary>
        Public Overrides Sub FastSetValue(value As Object)
            Me.SetValue(value)
        End Sub

        Protected Overrides Function GetValue() As Object
            ' Refresh the value from the entity if needed
            Me.PerformInitialRefreshValue()

            Return Me.CollectValue
        End Function

        ''' <summary>
        ''' check if value has changed
        ''' </summary>
        ''' <returns>true if value changed</returns>
        Public Overrides Function HasChanged() As Boolean
            Return Me.RawValueHolder.HasChanged
        End Function

        Protected Overrides Sub SetValue(value As Object)
            ' Nothing becomes an empty string. For a structure this yields no fields, so no leaf
            ' is changed.
            If value Is Nothing Then value = String.Empty
            If (Me.OwnerEntity IsNot Nothing) AndAlso (Me.OwnerEntity.ReadOnly) Then
                Throw New InvalidOperationException(String.Format("The value of the field cannot be modified since the data entity ""{0}"" is read only.", Me.OwnerEntity.Name))
            End If

            ' Flush the value after retrieving it if needed
            Dim ancVal = GetValueReadIfNotRoot()

            If (Me.HasChildren) Then
                ' Only the first character of FieldSeparator is used. Empty entries are dropped,
                ' so the non-empty values map to the leaves in order.
                Dim fields() As String = CStr(value).Split(New Char() {CChar(DrfManager.Options.FieldSeparator)}, StringSplitOptions.RemoveEmptyEntries)
                Try
                    AssignValue(fields, 0, True)
                Catch ex As ArgumentOutOfRangeException
                    m_RawValue.RollbackTransaction()
                    Throw
                End Try
            Else
                AssignValueLeaf(value)
            End If

            If (Me.OwnerEntity IsNot Nothing) AndAlso Not Object.Equals(ancVal, Me.Value) Then
                Me.OwnerEntity.NotifyValueChanged(EventArgs.Empty)
            End If
        End Sub

        Friend Sub ApplyByteOffset(offset As Int32)
            ' The shift is added to the current effective offset, recursively, so repeated calls
            ' accumulate. Example: NodeInfo.Offset 4 shifted by 10 gives 14, and a second shift by
            ' 10 gives 24.
            m_ByteOffset = Me.ByteOffset + offset
            If m_Nodes IsNot Nothing Then
                For Each node In Me.Nodes
                    node.ApplyByteOffset(offset)
                Next
            End If
        End Sub

        Friend Sub SetParent(parent As TreeNodeBase)
            m_Parent = parent
        End Sub
    End Class

    Public Class TreeNodeReadOnlyCollection
        Inherits ReadOnlyCollection(Of TreeNodeBase)

        Private m_Owner As TreeNodeBase

        Default Public Shadows ReadOnly Property Item(ByVal index As Int32) As TreeNodeBase
            Get
                Return MyBase.Item(index)
            End Get
        End Property

        Default Public Shadows ReadOnly Property Item(ByVal path As String) As TreeNodeBase
            Get
                Return m_Owner.GetNodeFromPath(path)
            End Get
        End Property

        Public ReadOnly Property Owner As TreeNodeBase
            Get
                Return m_Owner
            End Get
        End Property

        Public Sub New(ByVal list As System.Collections.Generic.IList(Of TreeNodeBase), ByVal owner As TreeNodeBase)
            MyBase.New(list)
            m_Owner = owner
        End Sub
    End Class

    Public Class TypeDictionary
        Inherits Dictionary(Of Int32, TreeNodeBase)

        Private m_TypeFile As TypeFile

        Public ReadOnly Property TypeFile As TypeFile
            Get
                Return m_TypeFile
            End Get
        End Property

        Public Sub New(owner As TypeFile)
            m_TypeFile = owner
        End Sub

        ''' <summary>
        ''' Both bounds are inclusive.
        ''' </summary>
        Public Function GetTypes(minLength As Integer, maxLength As Integer) As List(Of TreeNodeBase)
            Dim result As New List(Of TreeNodeBase)

            For Each type In Me.Values
                Dim typeSize As Integer = type.NodeInfo.Size
                If (typeSize >= minLength) AndAlso (typeSize <= maxLength) Then
                    result.Add(type)
                End If
            Next

            Return result
        End Function

    End Class

End Namespace
