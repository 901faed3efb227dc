''' ============================================================
''' <summary>
''' Actions applicable to tags
''' </summary>
''' ============================================================
Public Enum TagAction
   None = 0
   AddHubAndTargets = 1
   RemoveHubAndTargets = 2
   RemoveTargets = 3
   ''' <summary>
   ''' LinksToTag, TagToLinks and MixedToLinks alias values 1, 2 and 3.
   ''' </summary>
   LinksToTag = AddHubAndTargets
   TagToLinks = RemoveHubAndTargets
   MixedToLinks = RemoveTargets
End Enum
