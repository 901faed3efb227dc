Namespace Lon
    ''' <summary>
    ''' Base for entities that hold a formatted value with raw bytes, a field tree, and save,
    ''' cancel, refresh and copy operations.
    ''' </summary>
    Public MustInherit Class DataEntity
        Inherits Entity

#Region " CONSTRUCTORS "

        Protected Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

#End Region

#Region " EVENTS "

        Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Event RootFieldNodeChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " PROPERTIES "

        Public MustOverride ReadOnly Property Format() As TypeFormatInfo
        Public MustOverride Property Value() As Object
        Public MustOverride Property RawValue() As Byte()
        Public MustOverride ReadOnly Property RootFieldNode() As Drf.TreeNodeBase
        Friend MustOverride ReadOnly Property RootFieldCreated() As Boolean
        Public MustOverride ReadOnly Property [ReadOnly]() As Boolean
        Public MustOverride ReadOnly Property MaxLength() As Integer
        Public MustOverride ReadOnly Property Length() As Integer

        ''' <summary>
        ''' Walks up from the owner, never from this entity itself, and returns Nothing when no
        ''' LonMarkObject is in the chain.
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
        ''' Same walk as LonMarkObject, stopping at the first LonDevice; Nothing when there is none.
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

        Public Function GetField(ByVal path As String) As Drf.TreeNodeBase
            Return Me.RootFieldNode.GetNodeFromPath(path)
        End Function

        ''' <summary>
        ''' Gets the field node at memberPath (fields joined by '.', array elements as 1-based
        ''' [n]) in the data object that entityQuery finds from owner; an empty query takes owner
        ''' itself and an empty member path the root field node. Nothing when nothing matches.
        ''' </summary>
        Public Shared Function GetTreeNodeBase(ByVal owner As Object, ByVal entityQuery As String, ByVal memberPath As String) As Drf.TreeNodeBase
            Dim entity = TryCast(If(String.IsNullOrEmpty(entityQuery), owner, Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(owner, entityQuery, False)), ILonDataObject)
            If entity Is Nothing OrElse entity.RootFieldNode Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(memberPath) Then Return entity.RootFieldNode
            ' GetNodeFromPath counts array elements from 0.
            Return entity.RootFieldNode.GetNodeFromPath(System.Text.RegularExpressions.Regex.Replace(memberPath, "\[(\d+)\]", Function(m) "[" & (CInt(m.Groups(1).Value) - 1) & "]"))
        End Function

#End Region

#Region " METHODS "

        ''' <summary>
        ''' Non-permanent format change.
        ''' </summary>
        Public Sub ChangeFormat(ByVal newFormat As TypeFormatInfo)
            Me.ChangeFormat(newFormat, False)
        End Sub

        Public MustOverride Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)

        ''' <summary>
        ''' Any system other than US switches to the SI defaults.
        ''' </summary>
        Public Overridable Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            If newSystem = MeasurementSystem.US Then
                Me.Format.ChangeToDefaultUS()
            Else
                Me.Format.ChangeToDefaultSI()
            End If
        End Sub

        Public Overridable Sub Save()
            Me.Save(False)
        End Sub

        Public MustOverride Sub Save(ByVal force As Boolean)

        Public MustOverride Sub Cancel()

        Public MustOverride Sub ResetFormat()

        Public MustOverride Sub Refresh()

        Public Overridable Sub CopyTo(ByVal entity As DataEntity)
            Me.CopyTo(entity, DataEntityCopyOptions.Default)
        End Sub

        Public Overridable Sub CopyFrom(ByVal entity As DataEntity)
            Me.CopyFrom(entity, DataEntityCopyOptions.Default)
        End Sub

        ''' <summary>
        ''' The roles are reversed here: entity is the source and this instance the target.
        ''' </summary>
        Public Sub CopyFrom(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)
            entity.CopyTo(Me, options)
        End Sub

        Public MustOverride Sub CopyTo(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)

        Public MustOverride Function IsValueChanged() As Boolean

        ''' <summary>
        ''' Lets an element raise the ValueChanged event of its owning entity.
        ''' </summary>
        Friend Sub NotifyValueChanged(ByVal e As EventArgs)
            Me.OnValueChanged(e)
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            ' Invoke blocks until the call has run on the synchronizer thread; the re-entered call
            ' finds InvokeRequired false and raises the event there.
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
