' Configuration properties made of one or more elements. The property's value, raw value, root
' field node and memory offset all come from element 0. Refresh, save, cancel, reset and change
' checks loop over every element in order. Each element owns a root field tree node, built lazily
' from its format, that holds its value and raw bytes. Subclasses supply the server bytes through
' GetRawValueFromServer. A value change on the element with index 0 is also raised on the owning
' property.
Imports Braretix.Network.Data.Lon

Namespace Lon
    Public MustInherit Class ConfigurationProperty
        Inherits DataEntity
        Implements IXmlTemplateLoadable, IConfigurationProperty

        ''' <summary>
        ''' Several members below read Elements(0), so a concrete property needs at least one
        ''' element before they are used.
        ''' </summary>
        Public MustOverride ReadOnly Property Elements() As List(Of ConfigurationPropertyElement)
        Public MustOverride ReadOnly Property Flags() As ConfigurationPropertyFlags
        Public MustOverride ReadOnly Property TypeIndex() As Integer
        Public MustOverride ReadOnly Property TypeScope() As Drf.FileScope
        Public MustOverride ReadOnly Property TypeInherited() As Boolean Implements IConfigurationProperty.TypeInherited
        Public MustOverride ReadOnly Property IsNci() As Boolean

        Public Overrides ReadOnly Property RootFieldNode() As Drf.TreeNodeBase
            Get
                Return Elements(0).RootFieldNode
            End Get
        End Property

        Friend Overrides ReadOnly Property RootFieldCreated() As Boolean
            Get
                Return Elements(0).RootFieldCreated
            End Get
        End Property

        Public Overrides Property Value() As Object
            Get
                Return Elements(0).Value
            End Get
            Set(ByVal value As Object)
                Me.Elements(0).Value = value
            End Set
        End Property

        Public Overrides Property RawValue() As Byte()
            Get
                Return Elements(0).RawValue
            End Get
            Set(ByVal value As Byte())
                Me.Elements(0).RawValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property [ReadOnly]() As Boolean
            Get
                ' A bitwise test: the property is read-only exactly when the Constant flag is set,
                ' whatever other flags are present.
                Return (Me.Flags And ConfigurationPropertyFlags.Constant) = ConfigurationPropertyFlags.Constant
            End Get
        End Property


        Public Overrides ReadOnly Property QueryPath() As String
            Get
                If Me.Owner Is Nothing Then Return String.Empty
                ' With owner path "Dev", the result is
                ' Dev/ConfigurationProperties:ProgrammaticName="x". When the owner's path is
                ' empty, TrimStart removes the leading slash.
                Return (Me.Owner.QueryPath & "/ConfigurationProperties:ProgrammaticName=""" & Me.ProgrammaticName & """").TrimStart("/"c)
            End Get
        End Property

        Public ReadOnly Property MemoryOffset() As Integer
            Get
                Return Me.Elements(0).MemoryOffset
            End Get
        End Property

        ''' <summary>
        ''' Cached after the first lookup that finds a variable; a lookup that returns Nothing is
        ''' not cached, so it runs again on the next read.
        ''' </summary>
        Private m_LinkedNci As NetworkVariable
        Public ReadOnly Property LinkedNci() As NetworkVariable
            Get
                ' Only NCI properties have a linked variable. It is found on the device by
                ' matching its ConfigurationPropertyName to this property's programmatic name.
                If Not Me.IsNci() Then Return Nothing
                If m_LinkedNci Is Nothing Then
                    m_LinkedNci = Me.Device.GetEntityFromQuery(Of NetworkVariable)(String.Format("NetworkVariables:ConfigurationPropertyName=""{0}""", Me.ProgrammaticName))
                End If
                Return m_LinkedNci
            End Get
        End Property

        ''' <summary>
        ''' No default unless a subclass overrides it; elements fall back to this value, and
        ''' ResetToDefaultValue writes it.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultValue As Byte() Implements IConfigurationProperty.DefaultValue
            Get
                Return Nothing
            End Get
        End Property

        ' IConfigurationProperty, as the platforms ask for a configuration property.
        Private ReadOnly Property IConfigurationProperty_Elements As List(Of IConfigurationPropertyElement) Implements IConfigurationProperty.Elements
            Get
                ' Builds a new list on every call, so changes to the returned list do not reach
                ' Elements.
                Return Me.Elements.Cast(Of IConfigurationPropertyElement)().ToList()
            End Get
        End Property

        Protected Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Empty hook for subclasses that read their setup from a device template node.
        ''' </summary>
        Public Overridable Sub InitializeFromDeviceTemplate(ByVal cpNode As System.Xml.XmlNode) Implements IXmlTemplateLoadable.InitializeFromDeviceTemplate
        End Sub

        Public Overrides Sub Refresh()
            Me.Refresh(False)
        End Sub

        ''' <summary>
        ''' Each element reads its own bytes, so a multi-element property makes one server read per
        ''' element.
        ''' </summary>
        Public Overloads Sub Refresh(ByVal forceReadFromDevice As Boolean) Implements IConfigurationProperty.Refresh
            For Each element As ConfigurationPropertyElement In Me.Elements
                element.Refresh(forceReadFromDevice)
            Next
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            For Each element As ConfigurationPropertyElement In Me.Elements
                element.Save(force)
            Next
        End Sub

        Public Overrides Sub Cancel()
            For Each element As ConfigurationPropertyElement In Me.Elements
                element.Cancel()
            Next
        End Sub

        ''' <summary>
        ''' Copies elements pairwise by index, and extra elements on either side are ignored. A
        ''' 3-element source into a 2-element target copies elements 0 and 1 only, and a target that
        ''' is not a configuration property gets nothing.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)
            Dim targetCp As ConfigurationProperty = TryCast(entity, ConfigurationProperty)
            If targetCp Is Nothing Then Return
            For i As Integer = 0 To Me.Elements.Count - 1
                If targetCp.Elements.Count <= i Then Exit For
                Me.Elements(i).CopyTo(targetCp.Elements(i), options)
            Next
        End Sub

        ''' <summary>
        ''' Stops at the first changed element.
        ''' </summary>
        Public Overrides Function IsValueChanged() As Boolean
            For Each element As ConfigurationPropertyElement In Me.Elements
                If element.IsValueChanged() Then Return True
            Next
            Return False
        End Function

        Public Overridable Sub ResetToDefaultValue()
            For Each element As ConfigurationPropertyElement In Me.Elements
                element.ResetToDefaultValue()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One element of a configuration property. Its value lives in a root field tree node built
    ''' from the element's format on first use.
    ''' </summary>
    Public MustInherit Class ConfigurationPropertyElement
        Inherits DataEntity
        Implements IConfigurationPropertyElement

#Region " RootFieldNode "

        ''' <summary>
        ''' Nothing until RootFieldNode is first read or the root is rebuilt; RootFieldCreated
        ''' reports whether it exists.
        ''' </summary>
        Private m_RootField As Drf.TreeNodeBase

#End Region

#Region " Properties "

        Public MustOverride ReadOnly Property Index() As Int32 Implements IConfigurationPropertyElement.Index

        Public MustOverride ReadOnly Property MemoryOffset As Integer Implements IConfigurationPropertyElement.MemoryOffset

        ''' <summary>
        ''' The name always comes from the owning property, and the setter always throws.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Return Me.ConfigurationProperty.Name
            End Get
            Set(ByVal value As String)
                'Second element cannot have a different value from the Configuration property that owns it.
                Throw New NotSupportedException("The name of a configuration property element cannot be changed.")
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                Return Me.RootFieldNode.Value
            End Get
            Set(ByVal value As Object)
                Me.RootFieldNode.Value = value
            End Set
        End Property

        Public Overrides Property RawValue() As Byte()
            Get
                Return Me.RootFieldNode.RawValue
            End Get
            Set(ByVal value As Byte())
                ' A value longer than the field keeps its rightmost bytes: with a field size of 2,
                ' {1,2,3,4} becomes {3,4}. Nothing or a shorter value is passed through unchanged.
                If value IsNot Nothing AndAlso value.Length > Me.RootFieldNode.NodeInfo.Size Then
                    Dim reducedValue As Byte() = New Byte(Me.RootFieldNode.NodeInfo.Size - 1) {}
                    Array.Copy(value, value.Length - reducedValue.Length, reducedValue, 0, reducedValue.Length)
                    Me.RootFieldNode.RawValue = reducedValue
                Else
                    Me.RootFieldNode.RawValue = value
                End If
            End Set
        End Property

        Public ReadOnly Property ConfigurationProperty() As ConfigurationProperty
            Get
                Return CType(Owner, ConfigurationProperty)
            End Get
        End Property

        ''' <summary>
        ''' Reading this creates the node, so members that must not create it test RootFieldCreated
        ''' or m_RootField instead.
        ''' </summary>
        Public Overrides ReadOnly Property RootFieldNode() As Drf.TreeNodeBase
            Get
                If Me.m_RootField Is Nothing Then Me.CreateRootFieldNode()
                Return Me.m_RootField
            End Get
        End Property

        Friend Overrides ReadOnly Property RootFieldCreated() As Boolean
            Get
                Return Me.m_RootField IsNot Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property [ReadOnly]() As Boolean
            Get
                Return Me.ConfigurationProperty.ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                Return Me.ConfigurationProperty.MaxLength
            End Get
        End Property

        Public Overrides ReadOnly Property Length() As Integer
            Get
                Return Me.ConfigurationProperty.Length
            End Get
        End Property

        ''' <summary>
        ''' Appends the element index to the property path, for example .../Elements:Index=1.
        ''' </summary>
        Public Overrides ReadOnly Property QueryPath() As String Implements IConfigurationPropertyElement.QueryPath
            Get
                If Me.Owner Is Nothing Then Return String.Empty
                Return (Me.Owner.QueryPath & "/Elements:Index=" & Me.Index).TrimStart("/"c)
            End Get
        End Property

        Protected Overridable ReadOnly Property UseLeftBytePadding() As Boolean Implements IConfigurationPropertyElement.UseLeftBytePadding
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Falls back to the owning property's default, and to Nothing when there is no owner.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultValue As Byte() Implements IConfigurationPropertyElement.DefaultValue
            Get
                If Me.ConfigurationProperty IsNot Nothing Then
                    Return Me.ConfigurationProperty.DefaultValue
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region " Methods "

        ' IConfigurationPropertyElement, as the platforms ask for an element of a configuration property.
        Private ReadOnly Property IConfigurationPropertyElement_ConfigurationProperty As IConfigurationProperty Implements IConfigurationPropertyElement.ConfigurationProperty
            Get
                Return Me.ConfigurationProperty
            End Get
        End Property

        Protected Sub New(ByVal owner As ConfigurationProperty)
            MyBase.New(owner)
        End Sub

        Public NotOverridable Overrides Sub Refresh()
            Me.Refresh(False)
        End Sub

        ''' <summary>
        ''' Reads the server bytes first, then loads them into the root node. It saves the holder
        ''' and raises ValueChanged only when the node was just created or the holder reports a
        ''' change. An unchanged refresh of an existing node therefore raises no event.
        ''' </summary>
        Public Overloads Sub Refresh(ByVal forceReadFromDevice As Boolean) Implements IConfigurationPropertyElement.Refresh
            Dim isNew As Boolean
            Dim serverValue() As Byte = Me.GetRawValueFromServer(forceReadFromDevice)
            ' Must be captured before RootFieldNode is read below, because that read creates the
            ' node.
            isNew = Not Me.RootFieldCreated
            ' A node of unknown type has no size of its own, so it takes the length of the server
            ' bytes.
            If TypeOf Me.RootFieldNode Is Drf.UnknownTreeNode Then
                DirectCast(Me.RootFieldNode, Drf.UnknownTreeNode).SetSize(serverValue.Length)
            End If
            Me.RootFieldNode.InternalSetRawValue(serverValue, False, False)

            If isNew OrElse Me.RootFieldNode.RawValueHolder.HasChanged Then
                Me.RootFieldNode.RawValueHolder.Save()
                OnValueChanged(EventArgs.Empty)
            End If

        End Sub

        Protected MustOverride Function GetRawValueFromServer(ByVal forceReadFromDevice As Boolean) As Byte()

        Protected Sub CreateRootFieldNode()
            ' When the type is inherited from an owning network variable whose format type
            ' differs, the element first takes that format permanently, so the tree below is built
            ' from it.
            If Me.ConfigurationProperty.TypeInherited AndAlso TypeOf Me.ConfigurationProperty.Owner Is NetworkVariable Then
                Dim nv As NetworkVariable = DirectCast(Me.ConfigurationProperty.Owner, NetworkVariable)
                If Me.Format.Type <> nv.Format.Type Then
                    Me.ChangeFormat(nv.Format, True)
                End If
            End If

            Me.m_RootField = Drf.DrfManager.GetTypeTreeRootNode(Me.Format)

            ' Falls back to an unknown node when no tree exists for the format, so RootFieldNode
            ' never returns Nothing after creation.
            If Me.m_RootField Is Nothing Then Me.m_RootField = New Drf.UnknownTreeNode(Nothing)
            Me.m_RootField.SetOwnerEntity(Me)
            Me.AfterRootFieldNodeCreated()

            ' Raised only after the node is assigned, owned and passed to the hook, so handlers
            ' see a complete node.
            OnRootFieldNodeChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Sub AfterRootFieldNodeCreated()
        End Sub

        Public Overrides Sub Cancel()
            ' Cancelling only an existing node avoids building a tree just to discard it.
            If Me.RootFieldCreated Then Me.RootFieldNode.Cancel()
        End Sub

        ''' <summary>
        ''' Rebuilds the root node, after a format change for example, carrying the old bytes
        ''' resized to the new node size. The initial value is set first, and the pending value is
        ''' applied on top only if the old node had an unsaved change. A read-only element gets the
        ''' new node without carried values, and nothing happens if no root was created yet.
        ''' </summary>
        Protected Sub ResetRootField()

            If Me.m_RootField Is Nothing Then Return

            Dim oldField As Drf.TreeNodeBase = Me.m_RootField
            Me.CreateRootFieldNode()

            If Not Me.ReadOnly Then

                'Set initial value of new root
                'Set raw value first with save (so that initial raw value is up to date)
                Dim hasChanged As Boolean = oldField.RawValueHolder.HasChanged

                Dim initialValue As Byte()
                Dim newRawValue As Byte()
                ' The left-padding variant also passes the signedness of the new node to the
                ' resize.
                If Me.UseLeftBytePadding Then
                    initialValue = Drf.RawValueHolder.GetRawValueOfSize(oldField.RawValueHolder.InitialRawValue, Me.m_RootField.NodeInfo.Size, True, Me.m_RootField.NodeInfo.Signed)
                    newRawValue = Drf.RawValueHolder.GetRawValueOfSize(oldField.RawValueHolder.RawValue, Me.m_RootField.NodeInfo.Size, True, Me.m_RootField.NodeInfo.Signed)
                Else
                    initialValue = Drf.RawValueHolder.GetRawValueOfSize(oldField.RawValueHolder.InitialRawValue, Me.m_RootField.NodeInfo.Size)
                    newRawValue = Drf.RawValueHolder.GetRawValueOfSize(oldField.RawValueHolder.RawValue, Me.m_RootField.NodeInfo.Size)
                End If

                ' The resize may give Nothing, which is replaced by an empty array before being
                ' set as the initial value.
                If initialValue Is Nothing Then initialValue = New Byte() {}

                Me.RootFieldNode.InternalSetRawValue(initialValue, True, False)

                If hasChanged Then
                    Me.RootFieldNode.InternalSetRawValue(newRawValue, False, False)
                    ' Only a carried-over unsaved change raises ValueChanged; a plain rebuild does
                    ' not.
                    OnValueChanged(EventArgs.Empty)
                End If


            End If

        End Sub

        ''' <summary>
        ''' Steps run in a fixed order: format change, clearing custom limits, optional source
        ''' refresh, value copy, then save. ChangeFormat wins over ChangeFormatPermanent, and
        ''' CopyValue wins over CopyRawValue when both are set.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)
            Dim target As ConfigurationPropertyElement = TryCast(entity, ConfigurationPropertyElement)
            If target Is Nothing Then Exit Sub

            If (options And DataEntityCopyOptions.ChangeFormat) = DataEntityCopyOptions.ChangeFormat Then
                target.ChangeFormat(Me.Format, False)
            ElseIf (options And DataEntityCopyOptions.ChangeFormatPermanent) = DataEntityCopyOptions.ChangeFormatPermanent Then
                target.ChangeFormat(Me.Format, True)
            End If

            'Reset AFTER copy
            If (options And DataEntityCopyOptions.ResetCustomLimits) = DataEntityCopyOptions.ResetCustomLimits AndAlso target.RootFieldCreated Then
                ' Limits are cleared only on an existing target root, so no tree is created just
                ' to clear them.
                target.RootFieldNode.ClearCustomLimits(True)
            End If

            'Refresh Value
            If (options And DataEntityCopyOptions.RefreshSourceValueBefore) = DataEntityCopyOptions.RefreshSourceValueBefore Then
                ' Refreshing the source first makes the copy carry current server bytes instead of
                ' a possibly stale cache.
                Me.Refresh()
            End If

            If (options And DataEntityCopyOptions.CopyValue) = DataEntityCopyOptions.CopyValue Then
                ' Copying Value goes through the source's and target's formats. CopyRawValue
                ' copies bytes, which the RawValue setter trims to the target's field size.
                target.Value = Me.Value
            ElseIf (options And DataEntityCopyOptions.CopyRawValue) = DataEntityCopyOptions.CopyRawValue Then
                target.RawValue = Me.RawValue
            End If

            If (options And DataEntityCopyOptions.SaveAfter) = DataEntityCopyOptions.SaveAfter Then
                target.Save()
            End If
        End Sub

        Public Overrides Function IsValueChanged() As Boolean
            ' Without a root node nothing can have been edited; returning early also avoids
            ' creating the node.
            If Me.m_RootField Is Nothing Then Return False
            Return Me.RootFieldNode.RawValueHolder.HasChanged
        End Function

        Protected Overrides Sub OnValueChanged(ByVal e As System.EventArgs)
            MyBase.OnValueChanged(e)
            'If ConfigurationProperty has first element index = 0, we should warn it that the value has changed.
            If Me.Index = 0 AndAlso Me.ConfigurationProperty IsNot Nothing Then Me.ConfigurationProperty.NotifyValueChanged(e)
        End Sub

        Public Overridable Sub ResetToDefaultValue() Implements IConfigurationPropertyElement.ResetToDefaultValue
            If Not Me.ReadOnly Then
                ' Goes through the RawValue setter, so a default longer than the field keeps its
                ' rightmost bytes.
                Me.RawValue = Me.DefaultValue
            End If
        End Sub

#End Region


    End Class
End Namespace
