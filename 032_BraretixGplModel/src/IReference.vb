''' ============================================================
''' <summary>
''' Enumerates possible types of explicit data references 
''' </summary>
''' ============================================================
<Flags()> _
Public Enum ReferenceType
   ''' <summary>
   ''' All = 1 + 2 + 4 + 8 = 15. Adding with + works only because each member used here is a
   ''' distinct single bit. Adding a composite such as Explicit to a bit it already holds would
   ''' double count, so use Or when combining overlapping values. No member is zero, so an empty
   ''' combination has no name and formats as "0".
   ''' </summary>
   All = DirectExplicit + DirectImplicit + IndirectExplicit + IndirectImplicit

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Direct explicit refrrence
   ''' </summary>
   ''' ------------------------------------------------------------------------
   DirectExplicit = 1

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Indirect explicit references
   ''' </summary>
   ''' ------------------------------------------------------------------------
   IndirectExplicit = DirectExplicit << 1

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Direct implicit reference
   ''' </summary>
   ''' ------------------------------------------------------------------------
   DirectImplicit = DirectExplicit << 2

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Indirect implicit references
   ''' </summary>
   ''' ------------------------------------------------------------------------
   IndirectImplicit = DirectExplicit << 3

   ''' <summary>
   ''' Explicit = 1 + 2 = 3. Test (value And Explicit) &lt;&gt; 0 for either explicit kind, or =
   ''' Explicit for both.
   ''' </summary>
   Explicit = DirectExplicit + IndirectExplicit
   ''' <summary>
   ''' Implicit = 4 + 8 = 12. Explicit Or Implicit gives All, 15.
   ''' </summary>
   Implicit = DirectImplicit + IndirectImplicit
   ''' <summary>
   ''' Direct = 1 + 4 = 5, which cuts across the Explicit and Implicit groups.
   ''' </summary>
   Direct = DirectExplicit + DirectImplicit
   ''' <summary>
   ''' Indirect = 2 + 8 = 10. Direct Or Indirect also gives All, 15.
   ''' </summary>
   Indirect = IndirectExplicit + IndirectImplicit
End Enum

''' ============================================================
''' <summary>
''' Enumerates possible reference analysis
''' </summary>
''' ------------------------------------------------------------
<Flags()> _
   Public Enum ReferenceAnalysisCriterias
   ''' <summary>
   ''' All = 1 + 2 + 4 + 8 = 15. These bits do not line up with ReferenceType.
   ''' CheckForImplicitReferences is 2, the same number as IndirectExplicit, and
   ''' CheckForDirectReferences is 4, the same as DirectImplicit. Never convert between the two
   ''' enums by numeric cast.
   ''' </summary>
   All = _
      CheckForExplictReferences + _
      CheckForImplicitReferences + _
      CheckForDirectReferences + _
      CheckForIndirectReferences

   ''' ----------------------------------------------------------
   ''' <summary>
   ''' Check explicit references, such as metting, objects, etc...
   ''' </summary>
   ''' ----------------------------------------------------------
   CheckForExplictReferences = 1

   ''' ----------------------------------------------------------
   ''' <summary>
   ''' Check obvious references, like bacnet instance created
   ''' on a BacnetShape
   ''' </summary>
   ''' ----------------------------------------------------------
   CheckForImplicitReferences = CheckForExplictReferences << 1

   ''' ----------------------------------------------------------
   ''' <summary>
   ''' Check direct references
   ''' </summary>
   ''' <remarks>An indirect reference is a reference on a 
   ''' referenced object</remarks>
   ''' ------------------------------------------------------------
   CheckForDirectReferences = CheckForExplictReferences << 2

   ''' ----------------------------------------------------------
   ''' <summary>
   ''' Check indirect references
   ''' </summary>
   ''' ------------------------------------------------------------
   CheckForIndirectReferences = CheckForExplictReferences << 3
End Enum


''' ============================================================
''' <summary>
''' Enumerates scanning scopes to apply along with analysis
''' </summary>
''' ------------------------------------------------------------
Public Enum ReferenceAnalysisScope
   ''' ----------------------------------------------------------
   ''' <summary>
   ''' The scan scope is the global scope 
   ''' </summary>
   ''' ----------------------------------------------------------
   [Global]

   ''' ----------------------------------------------------------
   ''' <summary>
   ''' The scan scope stops at the first found reference
   ''' </summary>
   ''' ----------------------------------------------------------
   FirstRef

   ''' <summary> The scan scope collects every reference, as Global does. </summary>
   AllRefs = [Global]

   ''' <summary> The scan scope takes every reference found below the analyzed element (IP2 association handler). </summary>
   Descendants = 2
   ''' <summary> The scope the SmartSense resources name. No file settles its value. </summary>
   Project = 3
End Enum

''' =======================================================================
''' <summary>
''' The IReference interface defines a reference between a ReferenceShape 
''' and another Shape.
''' </summary>
''' =======================================================================
Public Interface IReference
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gives the type of the reference
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property ReferenceType() As ReferenceType

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the source of the reference (the 'ReferenceOwner')
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property From() As IReferenceOwner

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the target of the reference (the 'Shape')
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property [To]() As IReferenceable

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the source reference
   ''' </summary>
   ''' <remarks>Relevant for indirect references only
   ''' </remarks>
   ''' ----------------------------------------------------------------------
   ReadOnly Property SourceReference() As IReference

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets a boolean value indicating whether the reference is direct
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property DirectReference() As Boolean

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets a boolean value indicating whether the referenceonwer
   ''' needs to be updated
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Function NeedPostUpdate() As Boolean

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets a key used while updating the post
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Function GetPostUpdateKey() As Object

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the referenceable description
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Function GetReferenceableDescription() As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the reference type description
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Function GetReferenceTypeDescription() As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Update the IReference
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub Update()

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Post update the IReference
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub PostUpdate()

End Interface
