#Region " Imports "

Imports Braretix.Network.Data.Lon.Drf

#End Region


Namespace Lon

    ''' <summary>
    ''' Represents an element part of a configuration property.
    ''' </summary>
    Public MustInherit Class ConfigurationPropertyElement
        Inherits DataEntity
        Implements IConfigurationPropertyElement

#Region " Fields "

        Private m_ConfigurationProperty As IConfigurationProperty

#End Region

#Region " Properties "

        Public Overrides Property Name() As String
            Get
                ' The name always comes from the owning property, which is why the setter below
                ' rejects changes.
                Return ConfigurationProperty.Name
            End Get
            Set(ByVal value As String)
                Throw New NotSupportedException("The name of a configuration property element cannot be changed.")
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                Return RootFieldNode.Value
            End Get
            Set(ByVal value As Object)
                RootFieldNode.Value = value
            End Set
        End Property

        Public Overrides Property RawValue() As Byte()
            Get
                Return RootFieldNode.RawValue
            End Get
            Set(ByVal value As Byte())
                ' Check if the new value is to big
                If (value IsNot Nothing) AndAlso (value.Length > RootFieldNode.NodeInfo.Size) Then
                    Dim trimmedValue(RootFieldNode.NodeInfo.Size - 1) As Byte
                    Array.Copy(value, value.Length - trimmedValue.Length, trimmedValue, 0, trimmedValue.Length)
                    RootFieldNode.RawValue = trimmedValue
                Else
                    RootFieldNode.RawValue = value
                End If
            End Set
        End Property

        Public ReadOnly Property ConfigurationProperty() As IConfigurationProperty Implements IConfigurationPropertyElement.ConfigurationProperty
            Get
                ' Throws InvalidCastException if the owner is not an IConfigurationProperty.
                ' Returns Nothing when there is no owner.
                Return DirectCast(Owner, IConfigurationProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property RootFieldNode() As TreeNodeBase
            Get
                ' The tree is built on first access, so merely reading this property creates it.
                ' Use RootFieldCreated or m_RootField to test for it without building it.
                If m_RootField Is Nothing Then
                    CreateRootFieldNode()
                End If

                Return m_RootField
            End Get
        End Property

        Friend Overrides ReadOnly Property RootFieldCreated() As Boolean
            Get
                Return (m_RootField IsNot Nothing)
            End Get
        End Property

        Public Overrides ReadOnly Property [ReadOnly]() As Boolean
            Get
                Return ConfigurationProperty.ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                Return ConfigurationProperty.MaxLength
            End Get
        End Property

        Public Overrides ReadOnly Property Length() As Integer
            Get
                Return ConfigurationProperty.Length
            End Get
        End Property

        Public Overrides ReadOnly Property QueryPath() As String Implements IConfigurationPropertyElement.QueryPath
            Get

                If Owner Is Nothing Then
                    Return String.Empty
                Else
                    ' Example: an owner path "CP1" and index 2 give "CP1/Elements:Index=2". If the
                    ' owner path is empty, the leading "/" is trimmed.
                    Return String.Concat(Owner.QueryPath, "/", "Elements", ":", "Index", "=", Index).TrimStart("/"c)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Indicates if this value should be padded with \0 on the left.
        ''' </summary>
        ''' <returns>Returns true for a MSD type </returns>
        Protected Overridable ReadOnly Property UseLeftBytePadding() As Boolean Implements IConfigurationPropertyElement.UseLeftBytePadding
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The default value associated with this ConfigurationPropertyElement.
        ''' </summary>
        ''' <returns>A byte array representing the default value.</returns>
        Public Overridable ReadOnly Property DefaultValue() As Byte() Implements IConfigurationPropertyElement.DefaultValue
            Get
                If ConfigurationProperty IsNot Nothing Then
                    Return ConfigurationProperty.DefaultValue
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region " Construction "

        ''' <summary>
        ''' Creates a new configuration property element.
        ''' </summary>
        ''' <param name="owner">Parent configuration property.</param>
        Protected Sub New(ByVal owner As IConfigurationProperty)
            ' The owner must also derive from RootEntity, otherwise the cast throws.
            MyBase.New(DirectCast(owner, RootEntity))
        End Sub

#End Region

#Region " Methods "

        Public NotOverridable Overrides Sub Refresh()
            ' Uses the cached value unless a caller explicitly forces a device read.
            Refresh(False)
        End Sub

        Public Overloads Sub Refresh(ByVal forceReadFromDevice As Boolean) Implements IConfigurationPropertyElement.Refresh
            Dim serverValue As Byte() = GetRawValueFromServer(forceReadFromDevice)
            ' Must be captured before RootFieldNode is touched, because that access creates the
            ' node.
            Dim rootFieldWasMissing As Boolean = Not RootFieldCreated

            ' Set the size of the node to the size of the server type.
            If (TypeOf RootFieldNode Is UnknownTreeNode) Then
                DirectCast(RootFieldNode, UnknownTreeNode).SetSize(serverValue.Length)
            End If

            ' Set the value
            RootFieldNode.InternalSetRawValue(serverValue, False, False)
            ' Saving makes the server value the new baseline, so HasValueChanged is false
            ' afterwards. The event fires only for a new tree or a value that actually differs.
            If rootFieldWasMissing OrElse RootFieldNode.RawValueHolder.HasChanged() Then
                RootFieldNode.RawValueHolder.Save()
                OnValueChanged(EventArgs.Empty)
            End If
        End Sub

        Protected Sub CreateRootFieldNode()
            ' When the type is inherited from the owning network variable, the format is aligned
            ' permanently first, so the tree is built for the variable's type.
            If ConfigurationProperty.TypeInherited AndAlso (TypeOf ConfigurationProperty.Owner Is INetworkVariable) Then
                Dim variable As INetworkVariable = DirectCast(ConfigurationProperty.Owner, INetworkVariable)
                If (Me.Format.Type <> variable.Format.Type) Then
                    Me.ChangeFormat(variable.Format, True)
                End If
            End If

            m_RootField = DrfManager.GetTypeTreeRootNode(Me.Format)
            ' With no known type definition, an untyped node still gives the element somewhere to
            ' hold raw bytes.
            If m_RootField Is Nothing Then m_RootField = New UnknownTreeNode(Nothing)
            ' Ownership is set before the hook and the event, so both see a node already attached
            ' to this element.
            m_RootField.SetOwnerEntity(Me)
            AfterRootFieldNodeCreated()
            OnRootFieldNodeChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Sub AfterRootFieldNodeCreated()
            ' Nothing to do
        End Sub

        Public Overrides Sub Cancel()
            If RootFieldCreated Then
                RootFieldNode.Cancel()
            End If
        End Sub

        Protected Sub ResetRootField()
            ' With no tree built yet there is nothing to carry over. The next access builds the
            ' tree with the new format.
            If m_RootField IsNot Nothing Then
                ' Save a copy of the root field and recreate it.
                Dim oldRoot As TreeNodeBase = m_RootField
                CreateRootFieldNode()

                ' The old tree's baseline and any pending edit are carried over, resized to the
                ' new node size. A read-only element starts from the fresh tree's defaults
                ' instead.
                If Not [ReadOnly] Then
                    ' Save the initial value
                    Dim initial As Byte()

                    ' Save the current value
                    Dim current As Byte()

                    ' Check if there were changes done
                    Dim changed As Boolean = oldRoot.RawValueHolder.HasChanged

                    ' Save the current values
                    If UseLeftBytePadding Then
                        ' Left padding extends to the new size according to the node's signedness.
                        initial = RawValueHolder.GetRawValueOfSize(oldRoot.RawValueHolder.InitialRawValue, m_RootField.NodeInfo.Size, True, m_RootField.NodeInfo.Signed)
                        current = RawValueHolder.GetRawValueOfSize(oldRoot.RawValueHolder.RawValue, m_RootField.NodeInfo.Size, True, m_RootField.NodeInfo.Signed)
                    Else
                        initial = RawValueHolder.GetRawValueOfSize(oldRoot.RawValueHolder.InitialRawValue, m_RootField.NodeInfo.Size)
                        current = RawValueHolder.GetRawValueOfSize(oldRoot.RawValueHolder.RawValue, m_RootField.NodeInfo.Size)
                    End If

                    ' If no size
                    If initial Is Nothing Then
                        initial = New Byte(-1) {}
                    End If

                    ' The initial bytes become the baseline first. Current bytes are then
                    ' reapplied only if they had been edited, so an unmodified element still
                    ' reports no change.
                    RootFieldNode.InternalSetRawValue(initial, True, False)

                    ' Reapply changes, if needed.
                    If changed Then
                        RootFieldNode.InternalSetRawValue(current, False, False)
                        OnValueChanged(EventArgs.Empty)

                    End If
                End If
            End If
        End Sub

        Public Overrides Sub CopyTo(ByVal obj As ILonDataObject, ByVal options As DataEntityCopyOptions)
            ' Load the copy to object
            Dim copyToConfigPropElement As IConfigurationPropertyElement = TryCast(obj, IConfigurationPropertyElement)

            ' Do not copy if the data type is not the same
            If copyToConfigPropElement IsNot Nothing Then

                ' Check if the target format must be modified. The modify must be done before the index
                ' specified is checked.
                If (options And DataEntityCopyOptions.ChangeFormat) = DataEntityCopyOptions.ChangeFormat Then
                    copyToConfigPropElement.ChangeFormat(Me.Format, False)
                ElseIf (options And DataEntityCopyOptions.ChangeFormatPermanent) = DataEntityCopyOptions.ChangeFormatPermanent Then
                    copyToConfigPropElement.ChangeFormat(Me.Format, True)
                End If

                ' Reset the custom limits of the RFDN, if needed.
                If ((options And DataEntityCopyOptions.ResetCustomLimits) = DataEntityCopyOptions.ResetCustomLimits) AndAlso copyToConfigPropElement.RootFieldCreated Then
                    copyToConfigPropElement.RootFieldNode.ClearCustomLimits(True)
                End If

                ' Refresh the value from the server before copying the value, if needed.
                If ((options And DataEntityCopyOptions.RefreshSourceValueBefore) = DataEntityCopyOptions.RefreshSourceValueBefore) Then
                    Me.Refresh()
                End If

                ' Copy the value
                If (options And DataEntityCopyOptions.CopyValue) = DataEntityCopyOptions.CopyValue Then
                    copyToConfigPropElement.Value = Value
                ElseIf (options And DataEntityCopyOptions.CopyRawValue) = DataEntityCopyOptions.CopyRawValue Then
                    copyToConfigPropElement.RawValue = RawValue
                End If

                ' Save the target object, if needed.
                If (options And DataEntityCopyOptions.SaveAfter) = DataEntityCopyOptions.SaveAfter Then
                    copyToConfigPropElement.Save()
                End If
            End If
        End Sub

        Public Overrides Function HasValueChanged() As Boolean
            ' If the root field hasnt been created, the value has not been changed.
            If m_RootField Is Nothing Then Return False
            Return RootFieldNode.RawValueHolder.HasChanged
        End Function

        Protected Overrides Sub OnValueChanged(ByVal e As System.EventArgs)
            MyBase.OnValueChanged(e)

            ' Notify the parent configuration property of the change.
            If (Index = 0) AndAlso (ConfigurationProperty IsNot Nothing) Then
                ConfigurationProperty.NotifyValueChanged(e)
            End If
        End Sub

        ''' <summary>
        ''' Resets the value of this configuration property element to the default value.
        ''' </summary>
        Public Overridable Sub ResetToDefaultValue() Implements IConfigurationPropertyElement.ResetToDefaultValue
            If Not [ReadOnly] Then
                ' Goes through the RawValue setter, so an oversized default is trimmed as
                ' described there.
                RawValue = DefaultValue
            End If
        End Sub

#End Region

    End Class

End Namespace
