Namespace Json

   ''' <summary>
   ''' The kinds of difference <see cref="JsonDiffAnalyzer"/> reports. Container mismatches hold the
   ''' item diffs as inner diffs; Missing items exist only in the expected token, Unexpected ones
   ''' only in the actual token.
   ''' </summary>
   Public Enum JsonDiffType
      ObjectMismatch
      ObjectPropertyMissing
      ObjectPropertyUnexpected
      ObjectPropertyMismatch
      KeyedCollectionMismatch
      KeyedCollectionItemMissing
      KeyedCollectionItemUnexpected
      KeyedCollectionItemMismatch
      ArrayMismatch
      ArrayItemMissing
      ArrayItemUnexpected
      ArrayItemMismatch
      DataTypeMismatch
      DataMismatch
   End Enum

   ''' <summary>
   ''' Which object keys are compared: all keys of both sides, or only the keys of the first
   ''' (actual) side, so keys found only in the expected side are not reported missing.
   ''' </summary>
   Public Enum JsonDiffMode
      AllKeys
      KeysInFirstSection
   End Enum

   ''' <summary>
   ''' How array items are paired: by position, or each actual item with any equal expected item.
   ''' </summary>
   Public Enum JsonArrayDiffAlgorithm
      ByIndex
      Unordered
   End Enum

End Namespace
