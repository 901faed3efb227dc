' Maps a SimpleVariableType value to the .NET Type named by TypeMapAttribute on its enum member.
' It returns Nothing when there is no such member or the member has no such attribute.
Namespace Configuration.Variables
    Public Module SimpleVariableTypeExtensions

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetNativeMappedType(ByVal varType As SimpleVariableType) As Type
            Dim mi() As Reflection.MemberInfo = varType.GetType.GetMember(varType.ToString)
            If mi.Length = 0 Then Return Nothing
            ' Only the first matching attribute is used.
            Dim attr As TypeMapAttribute = mi(0).GetCustomAttributes(GetType(TypeMapAttribute), False).FirstOrDefault
            If attr Is Nothing Then
                Return Nothing
            Else
                Return attr.Type
            End If
        End Function

    End Module


End Namespace
