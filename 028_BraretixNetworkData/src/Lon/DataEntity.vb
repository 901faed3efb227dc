' Abstract base for LON data objects whose value lives in a field tree. It defines the value,
' format and persistence members that subclasses implement. It walks the owner chain to find the
' enclosing LonMark object and device, and resolves field paths. ValueChanged and
' RootFieldNodeChanged are raised on the object server's synchronizer thread when one requires it.
' Every copy helper funnels into the abstract CopyTo(entity, options), with CopyFrom reversing the
' direction.
Namespace Lon
    Public MustInherit Class DataEntity
        Inherits Entity
        Implements ILonDataObject

#Region " CONSTRUCTORS "

        Protected Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

#End Region

#Region " EVENTS "

        Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Implements ILonDataObject.ValueChanged

        Public Event RootFieldNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Implements ILonDataObject.RootFieldNodeChanged

#End Region

#Region " PROPERTIES "

        Public MustOverride ReadOnly Property Format() As TypeFormatInfo Implements ILonDataObject.Format
        Public MustOverride Property Value() As Object Implements ILonDataObject.Value
        Public MustOverride Property RawValue() As Byte() Implements ILonDataObject.RawValue
        Public MustOverride ReadOnly Property RootFieldNode() As Drf.TreeNodeBase Implements ILonDataObject.RootFieldNode
        Friend MustOverride ReadOnly Property RootFieldCreated() As Boolean Implements ILonDataObject.RootFieldCreated
        Public MustOverride ReadOnly Property [ReadOnly]() As Boolean Implements ILonDataObject.ReadOnly
        Public MustOverride ReadOnly Property MaxLength() As Integer Implements ILonDataObject.MaxLength
        Public MustOverride ReadOnly Property Length() As Integer Implements ILonDataObject.Length

        ''' <summary>
        ''' Walks up the owners until one is a LonMarkObject, and gives Nothing if the chain ends
        ''' first.
        ''' </summary>
        Public ReadOnly Property LonMarkObject() As LonMarkObject
            Get
                Dim currentOwner As RootEntity = Me.Owner
                While currentOwner IsNot Nothing AndAlso Not TypeOf currentOwner Is LonMarkObject
                    currentOwner = currentOwner.Owner
                End While
                Return TryCast(currentOwner, LonMarkObject)
            End Get
        End Property

        ''' <summary>
        ''' Same walk as LonMarkObject, stopping at the first LonDevice owner.
        ''' </summary>
        Public ReadOnly Property Device() As LonDevice
            Get
                Dim currentOwner As RootEntity = Me.Owner
                While currentOwner IsNot Nothing AndAlso Not TypeOf currentOwner Is LonDevice
                    currentOwner = currentOwner.Owner
                End While
                Return TryCast(currentOwner, LonDevice)
            End Get
        End Property

        ''' <summary>
        ''' The path goes to GetNodeFromPath unchanged, with 0-based array indices, unlike
        ''' GetTreeNodeBase.
        ''' </summary>
        Public Function GetField(ByVal path As String) As Drf.TreeNodeBase Implements ILonDataObject.GetField
            Return Me.RootFieldNode.GetNodeFromPath(path)
        End Function

        ''' <summary>
        ''' Gets the field node at memberPath (fields joined by '.', array elements as 1-based
        ''' [n]) in the data object that entityQuery finds from owner; an empty query takes owner
        ''' itself and an empty member path the root field node. Nothing when nothing matches.
        ''' </summary>
        Public Shared Function GetTreeNodeBase(ByVal owner As Object, ByVal entityQuery As String, ByVal memberPath As String) As Drf.TreeNodeBase
            ' A query result that is not an ILonDataObject becomes Nothing through TryCast and
            ' yields Nothing.
            Dim entity = TryCast(If(String.IsNullOrEmpty(entityQuery), owner, Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(owner, entityQuery, False)), ILonDataObject)
            If entity Is Nothing OrElse entity.RootFieldNode Is Nothing Then Return Nothing
            ' In the conversion below, the member path Values[3].Unit becomes Values[2].Unit
            ' before lookup.
            If String.IsNullOrEmpty(memberPath) Then Return entity.RootFieldNode
            ' GetNodeFromPath counts array elements from 0.
            Return entity.RootFieldNode.GetNodeFromPath(System.Text.RegularExpressions.Regex.Replace(memberPath, "\[(\d+)\]", Function(m) "[" & (CInt(m.Groups(1).Value) - 1) & "]"))
        End Function

#End Region

#Region " METHODS "

        ''' <summary>
        ''' The short form changes the format without making it permanent.
        ''' </summary>
        Public Sub ChangeFormat(ByVal newFormat As TypeFormatInfo) Implements ILonDataObject.ChangeFormat
            Me.ChangeFormat(newFormat, False)
        End Sub

        Public MustOverride Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean) Implements ILonDataObject.ChangeFormat

        ''' <summary>
        ''' US selects the default US units, and any other system selects SI.
        ''' </summary>
        Public Overridable Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            If newSystem = MeasurementSystem.US Then
                Me.Format.ChangeToDefaultUS()
            Else
                Me.Format.ChangeToDefaultSI()
            End If
        End Sub

        Public Overridable Sub Save() Implements ILonDataObject.Save
            Me.Save(False)
        End Sub

        Public MustOverride Sub Save(ByVal force As Boolean) Implements ILonDataObject.Save

        Public MustOverride Sub Cancel() Implements ILonDataObject.Cancel

        Public MustOverride Sub ResetFormat() Implements ILonDataObject.ResetFormat

        Public MustOverride Sub Refresh() Implements ILonDataObject.Refresh

        Public Overridable Sub CopyTo(ByVal entity As DataEntity)
            Me.CopyTo(entity, DataEntityCopyOptions.Default)
        End Sub

        Public Overridable Sub CopyFrom(ByVal entity As DataEntity)
            Me.CopyFrom(entity, DataEntityCopyOptions.Default)
        End Sub

        ''' <summary>
        ''' Delegates to the source's CopyTo, so the source type's copy rules apply.
        ''' </summary>
        Public Sub CopyFrom(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)
            entity.CopyTo(Me, options)
        End Sub

        Public MustOverride Sub CopyTo(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)

        ''' <summary>
        ''' CType throws InvalidCastException when the interface object is not a DataEntity.
        ''' </summary>
        Private Sub LonDataObject_CopyTo(obj As ILonDataObject) Implements ILonDataObject.CopyTo
            Me.CopyTo(CType(obj, DataEntity))
        End Sub

        Private Sub LonDataObject_CopyTo(obj As ILonDataObject, options As DataEntityCopyOptions) Implements ILonDataObject.CopyTo
            Me.CopyTo(CType(obj, DataEntity), options)
        End Sub

        Private ReadOnly Property LonObject_ProgrammaticName As String Implements ILonObject.ProgrammaticName
            Get
                Return ProgrammaticName
            End Get
        End Property

        Private Function LonObject_GetObjectFromQuery(query As String, caseSensitive As Boolean) As INetworkObject Implements ILonObject.GetObjectFromQuery
            Return TryCast(GetObjectFromQuery(query, caseSensitive), INetworkObject)
        End Function

        Public MustOverride Function IsValueChanged() As Boolean Implements ILonDataObject.HasValueChanged

        ''' <summary>
        ''' Lets another object, such as a configuration property element, raise this object's
        ''' ValueChanged through the same thread marshalling.
        ''' </summary>
        Public Sub NotifyValueChanged(ByVal e As EventArgs) Implements ILonDataObject.NotifyValueChanged
            Me.OnValueChanged(e)
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            ' Invoke re-enters this method on the synchronizer's thread and blocks the caller
            ' until the event handlers have run.
            If Me.ObjectServer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
                Me.ObjectServer.Synchronizer.Invoke(New EventHandlerCallback(AddressOf Me.OnValueChanged), New Object() {e})
            Else
                RaiseEvent ValueChanged(Me, e)
            End If
        End Sub

        Protected Overridable Sub OnRootFieldNodeChanged(ByVal e As EventArgs)
            If Me.ObjectServer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
                Me.ObjectServer.Synchronizer.Invoke(New EventHandlerCallback(AddressOf Me.OnRootFieldNodeChanged), New Object() {e})
            Else
                RaiseEvent RootFieldNodeChanged(Me, e)
            End If
        End Sub


#End Region

    End Class
End Namespace
