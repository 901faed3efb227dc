' Base implementation of IReference that stores the analyzed item, an owner wrapped in
' ReferenceOwner, and a target. Subclasses choose ReferenceType and may override the update hooks,
' which by default do nothing and need no post-update. The two description methods produce the
' texts that ReferenceAnalysisResultHelper joins into comma lists.
Imports Braretix.Gpl.Model.Configuration

Public MustInherit Class ReferenceInfo
    Implements IReference

    ''' <summary>
    ''' The item under analysis; subclasses compare it with To to tell direct references from
    ''' indirect ones.
    ''' </summary>
    Public ReadOnly Property Referenceable As IReferenceable

    Public ReadOnly Property From As IReferenceOwner Implements IReference.From

    Public ReadOnly Property [To] As IReferenceable Implements IReference.To

    Public MustOverride ReadOnly Property ReferenceType As ReferenceType Implements IReference.ReferenceType

    Public ReadOnly Property SourceReference As IReference Implements IReference.SourceReference
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property DirectReference As Boolean Implements IReference.DirectReference
        Get
            ' Bitwise test of the reference kind against a fixed mask.
            Return (5 And Me.ReferenceType) > 0
        End Get
    End Property

    ''' <summary>
    ''' Protected, so callers reach it only through IReference, as UpdateReferences does.
    ''' </summary>
    Protected Overridable Function NeedPostUpdate() As Boolean Implements IReference.NeedPostUpdate
        Return False
    End Function

    Protected Overridable Function GetPostUpdateKey() As Object Implements IReference.GetPostUpdateKey
        Return Nothing
    End Function

    Protected Sub New(referenceable As IReferenceable, fromObject As Object, toReferenceable As IReferenceable)
        Me._Referenceable = referenceable
        Me._To = toReferenceable
        Me._From = New ReferenceOwner(fromObject)
    End Sub

    Protected Overridable Sub Update() Implements IReference.Update
    End Sub

    Protected Overridable Sub PostUpdate() Implements IReference.PostUpdate
    End Sub

    Public Overridable Function GetReferenceableDescription() As String Implements IReference.GetReferenceableDescription
        ' Resources use their default display name; any other target uses its Name.
        If (TypeOf Me.To Is ResourceUsageInfo) Then
            Return CType(Me.To, ResourceUsageInfo).GetDefaultNameToDisplay()
        End If
        Return Me.To.Name
    End Function

    ''' <summary>
    ''' Fallback order: an empty string when there is no owner, then the resource display name if it
    ''' is not empty, then the type's Description attribute, then its DisplayName attribute, then
    ''' the type name. Attributes inherited from base types are ignored, because inherit is False.
    ''' </summary>
    Public Overridable Function GetReferenceTypeDescription() As String Implements IReference.GetReferenceTypeDescription
        If Me.From.Owner Is Nothing Then
            Return String.Empty
        End If
        If TypeOf Me.From.Owner Is ResourceUsageInfo Then
            Dim displayName As String = ResourceManager.GetResourceDisplayName(Me.From.Owner.GetType)
            If Not String.IsNullOrEmpty(displayName) Then
                Return displayName
            End If
        End If
        Dim descriptionAttr As System.ComponentModel.DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.From.Owner.GetType, GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute)
        If descriptionAttr IsNot Nothing Then
            Return descriptionAttr.Description
        End If
        Dim nameAttribute As System.ComponentModel.DisplayNameAttribute = CType(Attribute.GetCustomAttribute(Me.From.Owner.GetType, GetType(System.ComponentModel.DisplayNameAttribute), False), System.ComponentModel.DisplayNameAttribute)
        If nameAttribute IsNot Nothing Then
            Return nameAttribute.DisplayName
        Else
            Return Me.From.Owner.GetType.Name
        End If
    End Function

End Class
