' Stand-in for the LonMark LCADRF32 COM library (LCADRF32Lib): the file header and the functional profile
' (FPT) reads of its resource file manager, over the XML form of the resource files that LdrfTypesClass opens.
' A profile file holds FPTs/FPT elements (id, key, name, nameScope/nameId, commentScope/commentId, principalNv,
' inherit), each with NVs/NV and CPs/CP members (name, member, mandatory, typeScope, typeIndex, flags, min, max,
' nameScope/nameId, commentScope/commentId; a CP also lonMarkMember and value). Members are numbered from 1 in
' file order.
Imports System.Xml.Linq

Namespace LCADRF32Lib

    ''' <summary>
    ''' Reads functional profiles from the XML already loaded by LdrfTypesClass, so a handle from
    ''' OpenFile is a handle into that shared file registry. A profile is found by its id attribute,
    ''' and an unknown id throws ArgumentException. Members are found by their 1-based position
    ''' among the profile's NV or CP descendants, and a position out of range also throws. A missing
    ''' numeric attribute reads as 0, and a missing min, max or value reads as an empty string.
    ''' </summary>
    Public Class LdrfFileManagerClass

        ''' <summary>Opens a resource file and returns its handle.</summary>
        Public Shared Function OpenFile(path As String) As Integer
            Return LdrfTypesClass.OpenTypeFile(path)
        End Function

        ''' <summary>The scope and the program ID template of a resource file.</summary>
        Public Sub GetFileScope(fileHandle As Integer, ByRef scope As Integer, ByRef programIdTemplate As String)
            Dim root As XElement = LdrfTypesClass.Root(fileHandle)
            scope = CInt(If(CStr(root.Attribute("scope")), "0"))
            programIdTemplate = If(CStr(root.Attribute("programId")), String.Empty)
        End Sub

        Public Sub GetFPTInherit(fileHandle As Integer, fptIndex As Integer, ByRef inherit As Boolean)
            inherit = (CStr(LdrfResourcesClass.Fpt(fileHandle, fptIndex).Attribute("inherit")) = "true")
        End Sub

        Public Sub GetFPTNVMemberNumber(fileHandle As Integer, fptIndex As Integer, nvIndex As Integer, ByRef memberNumber As Integer)
            memberNumber = LdrfResourcesClass.Number(LdrfResourcesClass.Member(fileHandle, fptIndex, "NV", nvIndex), "member")
        End Sub

        Public Sub GetFPTCPMemberNumber(fileHandle As Integer, fptIndex As Integer, cpIndex As Integer, ByRef memberNumber As Integer)
            memberNumber = LdrfResourcesClass.Number(LdrfResourcesClass.Member(fileHandle, fptIndex, "CP", cpIndex), "member")
        End Sub
    End Class

    Public Class LdrfResourcesClass

        ''' <summary>The indexes of the functional profiles of a profile file.</summary>
        Public Function GetFPTIndexes(fileHandle As Integer) As Integer()
            Return LdrfTypesClass.Root(fileHandle).Descendants("FPTs").Elements("FPT").Select(Function(x) CInt(x.Attribute("id"))).ToArray()
        End Function

        ''' <summary>
        ''' Reads a functional profile. Its members all count as variable ones: the fixed counts are 0.
        ''' </summary>
        Public Sub GetFPT(fileHandle As Integer, fptIndex As Integer, ByRef typeIndex As Integer, ByRef name As String, ByRef nameScope As Integer, ByRef nameIndex As Integer, ByRef commentScope As Integer, ByRef commentIndex As Integer, ByRef variableNvCount As Integer, ByRef fixedNvCount As Integer, ByRef variableCpCount As Integer, ByRef fixedCpCount As Integer, ByRef principalNvIndex As Integer)
            Dim fpt As XElement = LdrfResourcesClass.Fpt(fileHandle, fptIndex)
            typeIndex = Number(fpt, "key")
            name = CStr(fpt.Attribute("name"))
            ReadLanguage(fpt, nameScope, nameIndex, commentScope, commentIndex)
            variableNvCount = fpt.Descendants("NV").Count()
            fixedNvCount = 0
            variableCpCount = fpt.Descendants("CP").Count()
            fixedCpCount = 0
            principalNvIndex = Number(fpt, "principalNv")
        End Sub

        Public Sub GetFPTNV(fileHandle As Integer, fptIndex As Integer, nvIndex As Integer, ByRef name As String, ByRef mandatory As Boolean, ByRef nameScope As Integer, ByRef nameIndex As Integer, ByRef commentScope As Integer, ByRef commentIndex As Integer, ByRef typeScope As Integer, ByRef typeIndex As Integer, ByRef flags As Integer, ByRef minimum As String, ByRef maximum As String)
            Dim nv As XElement = Member(fileHandle, fptIndex, "NV", nvIndex)
            ReadMember(nv, name, mandatory, nameScope, nameIndex, commentScope, commentIndex, typeScope, typeIndex, flags, minimum, maximum)
        End Sub

        Public Sub GetFPTCP(fileHandle As Integer, fptIndex As Integer, cpIndex As Integer, ByRef lonMarkMemberNumber As Integer, ByRef name As String, ByRef mandatory As Boolean, ByRef nameScope As Integer, ByRef nameIndex As Integer, ByRef commentScope As Integer, ByRef commentIndex As Integer, ByRef typeScope As Integer, ByRef typeIndex As Integer, ByRef flags As Integer, ByRef value As String, ByRef minimum As String, ByRef maximum As String)
            Dim cp As XElement = Member(fileHandle, fptIndex, "CP", cpIndex)
            ReadMember(cp, name, mandatory, nameScope, nameIndex, commentScope, commentIndex, typeScope, typeIndex, flags, minimum, maximum)
            lonMarkMemberNumber = Number(cp, "lonMarkMember")
            value = If(CStr(cp.Attribute("value")), String.Empty)
        End Sub

        Private Shared Sub ReadMember(element As XElement, ByRef name As String, ByRef mandatory As Boolean, ByRef nameScope As Integer, ByRef nameIndex As Integer, ByRef commentScope As Integer, ByRef commentIndex As Integer, ByRef typeScope As Integer, ByRef typeIndex As Integer, ByRef flags As Integer, ByRef minimum As String, ByRef maximum As String)
            name = CStr(element.Attribute("name"))
            mandatory = (CStr(element.Attribute("mandatory")) = "true")
            ReadLanguage(element, nameScope, nameIndex, commentScope, commentIndex)
            typeScope = Number(element, "typeScope")
            typeIndex = Number(element, "typeIndex")
            flags = Number(element, "flags")
            minimum = If(CStr(element.Attribute("min")), String.Empty)
            maximum = If(CStr(element.Attribute("max")), String.Empty)
        End Sub

        Private Shared Sub ReadLanguage(element As XElement, ByRef nameScope As Integer, ByRef nameIndex As Integer, ByRef commentScope As Integer, ByRef commentIndex As Integer)
            nameScope = Number(element, "nameScope")
            nameIndex = Number(element, "nameId")
            commentScope = Number(element, "commentScope")
            commentIndex = Number(element, "commentId")
        End Sub

        Friend Shared Function Fpt(fileHandle As Integer, fptIndex As Integer) As XElement
            Dim result As XElement = LdrfTypesClass.Root(fileHandle).Descendants("FPTs").Elements("FPT").FirstOrDefault(Function(x) CInt(x.Attribute("id")) = fptIndex)
            If result Is Nothing Then Throw New ArgumentException("No functional profile " & fptIndex & ".")
            Return result
        End Function

        ''' <summary>The member (NV or CP) of a functional profile, numbered from 1.</summary>
        Friend Shared Function Member(fileHandle As Integer, fptIndex As Integer, kind As String, index As Integer) As XElement
            Dim members As List(Of XElement) = Fpt(fileHandle, fptIndex).Descendants(kind).ToList()
            If index < 1 OrElse index > members.Count Then Throw New ArgumentException("No " & kind & " " & index & " in functional profile " & fptIndex & ".")
            Return members(index - 1)
        End Function

        Friend Shared Function Number(element As XElement, name As String) As Integer
            Return CInt(If(CStr(element.Attribute(name)), "0"))
        End Function
    End Class

End Namespace
