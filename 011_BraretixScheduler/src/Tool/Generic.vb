' Reflection helpers: they find types by full name across loaded assemblies or by name prefix in
' one assembly, build closed generic managers and set non-public fields. InitializeLinkers pairs
' properties of a source object with properties of a destination type and adds a linker for each
' match. Couple and MultipleItems are small containers; Convert uses them for date pairs and value
' ranges.
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports System.Reflection
Imports System.Windows.Forms

Namespace Tool
Public NotInheritable Class Generic

#Region "Private Property"

    Protected Shared Property Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.Model)

#End Region

#Region "Public Method"

    ''' <summary>
    ''' Returns the ParamArray as an array, so callers can build key and value arrays inline.
    ''' </summary>
    Public Shared Function Parameters(Of T)(ByVal ParamArray value() As T) As T()
        Return value
    End Function

    Public Shared Function CreateInstanceWithTypeFullName(ByVal typefullname As String, ByVal args As Object()) As Object

        Return Activator.CreateInstance(GetTypeByTypeFullName(typefullname), args)

    End Function

    Public Shared Function GetTypeByTypeFullName(ByVal typefullname As String) As Type

        ' Assemblies are searched in order and the first match wins; a name no loaded assembly
        ' holds gives Nothing.
        For Each item In My.Application.Info.LoadedAssemblies

            Dim result = item.GetType(typefullname, False)
            If result IsNot Nothing Then
                Return result
            End If

        Next

        Return Nothing

    End Function

    Public Shared Function GetTypeFromAssemblyFromPartialTypeName(ByVal assembly As Assembly, ByVal partialtypename As String) As Type

        For Each typeValue In assembly.GetTypes

            ' Matches by prefix of the short name. Generic names carry an arity suffix such as
            ' "`1", so a bare name can still find a generic definition.
            If typeValue.Name.StartsWith(partialtypename) Then
                Return typeValue
            End If

        Next

        Return Nothing

    End Function

    Public Shared Function LoadGenericManager(ByVal typevalue As Type, genericManagerName As String, ParamArray args As Object()) As Object

        ' The generic definition is looked up by prefix in the executing assembly and closed over
        ' typevalue. A failing constructor is logged and yields Nothing.
        Dim genericManagerType = GetTypeFromAssemblyFromPartialTypeName(System.Reflection.Assembly.GetExecutingAssembly, genericManagerName)
        Dim genericManagerFinalType = genericManagerType.MakeGenericType(New Type() {typevalue})

        Dim result As Object = Nothing

        Try
            result = Activator.CreateInstance(genericManagerFinalType, args)
        Catch ex As Exception
            Logger.Error("", ex)
        End Try

        Return result

    End Function

    Public Shared Sub SetField(Of T)(ByVal name As String, ByVal value As Object, ByVal owner As T)
        ' The field is looked up on GetType(T), not on owner's runtime type.
        GetType(T).InvokeMember(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.SetField, Nothing, owner, New Object() {value})
    End Sub

    Public Shared Sub InitializeLinkers(ByVal sourceObject As Object, ByVal distinationType As Type, distinationObjectKey As String, ByVal linkers As LinkerCollection, ByVal [extension] As String)

        Dim groups = Attribute.FillAttributeAndPropertyInfo(sourceObject.GetType)
        Dim destinationgroups = Attribute.FillAttributeAndPropertyInfo(distinationType)

        Dim groupProperty = groups(distinationObjectKey).ItemA

        linkers.Manual = True
        ' Source property name plus extension must name a destination property, e.g. "Mode" with
        ' extension "Enum" links to "ModeEnum". Enum-typed destinations get an EnumListLinker, and
        ' all others get a plain Linker.
        For Each name In groups.Keys

            Dim enumname As String = name & [extension]

            If (destinationgroups.ContainsKey(enumname)) Then

                Dim combogroup = groups(name)
                Dim combocontrol = CType(combogroup.ItemA.GetValue(sourceObject, Nothing), Control)

                '*** Enum

                Dim enumgroup = destinationgroups(enumname)
                If enumgroup.ItemA.PropertyType.IsEnum Then

                    Dim itempropertyinfo = Attribute.GetPropertyInfoByLinkAttributeKey(combogroup.ItemB.ItemCheckingLinkKey, combogroup.ItemB.ListItemType)
                    linkers.Add(New EnumListLinker(linkers, sourceObject, groupProperty, enumgroup.ItemA, combocontrol, itempropertyinfo, combogroup.ItemB))

                Else

                    linkers.Add(New Linker(linkers, sourceObject, groupProperty, enumgroup.ItemA, combocontrol))

                End If

            End If

        Next
        linkers.Manual = False

    End Sub

#End Region

#Region "MultipleItems"

    Public Class Couple(Of T, V)

        Public ItemA As T
        Public ItemB As V

        Public Sub New(ByVal item1 As T, ByVal item2 As V)
            ItemA = item1
            ItemB = item2
        End Sub

    End Class

    Public Class MultipleItems(Of T, V)
        Inherits Dictionary(Of T, V)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Keys and values are paired by index. A duplicate key throws ArgumentException, and
        ''' values beyond the key count are ignored.
        ''' </summary>
        Public Sub New(key() As T, value() As V)
            For i = 0 To key.Length - 1
                MyBase.Add(key(i), value(i))
            Next
        End Sub

    End Class

#End Region

End Class

End Namespace
