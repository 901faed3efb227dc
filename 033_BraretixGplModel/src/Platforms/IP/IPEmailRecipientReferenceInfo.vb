' Ties an email recipient to the email account it uses. On update, the account's index plus one is
' written into the recipient's account number and saved.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPEmailRecipientReferenceInfo
    Inherits ExplicitReferenceInfo

    Public ReadOnly Property Resource() As IPEmailAccountResource
      Get
        Return CType([To], IPEmailAccountResource)
      End Get
    End Property

    Public ReadOnly Property EmailRecipient() As BacnetIPEmailRecipient
      Get
        Return CType(From.Owner, BacnetIPEmailRecipient)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As IPEmailAccountResource, ByVal info As BacnetIPEmailRecipient)
      MyBase.New(referenceable, info, owner)
    End Sub

    Protected Overrides Sub Update()
      ' Account numbers are one-based, so the account at index 2 is stored as 3.
      EmailRecipient.AccountNumber.FastSetValue(Resource.Index + 1)
      EmailRecipient.AccountNumber.Save()
    End Sub

  End Class

End Namespace
