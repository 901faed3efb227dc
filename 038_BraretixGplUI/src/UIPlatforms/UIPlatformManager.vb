Imports Braretix.Gpl.Model.Platforms

Namespace UIPlatforms

    ''' <summary>
    ''' This class has the responsibility to find the active IOPlatforms
    ''' and to instantiate them.
    ''' </summary>
    Public NotInheritable Class UIPlatformManager

        ''' <summary>
        ''' Search order follows registration order. When two UI platforms claim the same device
        ''' type, the one registered first is returned.
        ''' </summary>
        Private Shared ReadOnly m_PlatformTypes As New List( Of Type )
        ' Cache of IOPlatform types.

        Private Sub New()
        End Sub

        ''' <summary>
        ''' This runs once, before any shared member is first used, so the three built-in platforms
        ''' are always registered before a lookup.
        ''' </summary>
        Shared Sub New()
            RegisterUIPlatform( GetType( NeuronChip.NeuronChipUIPlatform ) )
            RegisterUIPlatform( GetType( Bacnet.BacnetUIPlatform ) )
            RegisterUIPlatform( GetType( ShortStack.ShortStackUIPlatform ) )
            ' The IP and IP2 UI platforms stand in assemblies that reference this one, so they are
            ' found by name; one that is not deployed is left out.
            For Each typeName As String In {"Braretix.Gpl.UI.UIPlatforms.IP.IPUIPlatform, RALNEZO.Gpl.UI.UIPlatforms.IP", "Braretix.Gpl.UI.UIPlatforms.IP2.IP2UIPlatform, RALNEZO.Gpl.UI.UIPlatforms"}
                Dim uiPlatformType As Type = Type.GetType( typeName, False )
                If uiPlatformType IsNot Nothing Then RegisterUIPlatform( uiPlatformType )
            Next
        End Sub

        ''' <summary>
        ''' Gets the active IOPlatform instance able to support the specified 
        ''' GplApplication. 
        ''' </summary>
        ''' <param name="devicePlatformType">The type of the <see cref="devicePlatformType"/> to evaluate.
        ''' The specified type must be a sub-type of <see cref="Platform"/>.</param>
        ''' <param name="application">The <see cref="GplApplication"/> used to validate whether the 
        ''' IOPlatform can support it.</param>
        ''' <returns>A <see cref="UIPlatform"/> instance specific to an ActiveIOPlatform if 
        ''' the IOPlatform type can support the specified <see cref="GplApplication"/>, 
        ''' otherwise; returns Nothing</returns>
        Public Shared Function GetUIPlatform( ByVal devicePlatformType As Type, ByVal application As GplApplication ) As UIPlatform
            Dim platformType As Type = GetUIPlatformType( devicePlatformType )

            If platformType IsNot Nothing Then
                ' The UI platform type needs a public constructor that takes one GplApplication.
                ' Otherwise CreateInstance throws MissingMethodException.
                Return CType( Activator.CreateInstance( platformType, application ), UIPlatform )
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Gets the <see cref="UIPlatform"/> type associated to the specified Device Platform type.
        ''' </summary>
        ''' <param name="devicePlatformType">The <see cref="Platform"/> type.</param>
        ''' <returns>The <see cref="UIPlatform"/> associated to the <see cref="Platform"/>.</returns>
        Public Shared Function GetUIPlatformType( devicePlatformType As Type ) As Type
            For Each uiPlatformType As Type In m_PlatformTypes

                If IsUIPlatformSupportsDevicePlatform(uiPlatformType, devicePlatformType) Then
                    Return uiPlatformType
                End If

            Next

            ' Not found.
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets a value indicating whether the specified <see cref="uiPlatformType"/> supports the specified <see cref="devicePlatformType"/>.
        ''' </summary>
        ''' <param name="uiPlatformType">A <see cref="UIPlatform"/> type.</param>
        ''' <param name="devicePlatformType">A <see cref="Platform"/> type.</param>
        ''' <returns>True if the <see cref="uiPlatformType"/> support the specified <see cref="PlatformType"/>, otherwise it returns False.</returns>
        Private Shared Function IsUIPlatformSupportsDevicePlatform( uiPlatformType As Type, devicePlatformType As Type ) As Boolean
            ' Inherit is False, so attributes declared on a base class are ignored. Each UI
            ' platform must carry its own attribute.
            If Not uiPlatformType.IsDefined( GetType( SupportsDevicePlatformTypeAttribute ), False ) Then
                Return False
            End If

            ' We must ensure that the type is decorated with one attribute instance
            ' holding a reference to the specified Platform type.
            Dim attributes As Object() = uiPlatformType.GetCustomAttributes( GetType( SupportsDevicePlatformTypeAttribute ), False )

            If attributes.Length = 0 Then
                Return False
            End If

            For Each deviceUIPlatform As SupportsDevicePlatformTypeAttribute In attributes

                If deviceUIPlatform.SupportedType Is devicePlatformType Then
                    Return True
                End If

            Next

            Return False
        End Function

        ''' <summary>
        ''' Initialize to the specified device platform.
        ''' </summary>
        ''' <param name="devicePlatform">The <see cref="Platform"/> used to initialize other parts of 
        ''' the these objects. </param>
        Public Shared Sub InitializeDevicePlatform( ByVal devicePlatform As Platform )
            ' devicePlatform must not be Nothing, because calling GetType on it would throw
            ' NullReferenceException.
            Dim uiPlatformType As Type = GetUIPlatformType( devicePlatform.GetType() )

            ' Unlike the lookup, inherit is True here, so the initializer attribute may come from
            ' a base class. Only the first instance is used.
            If uiPlatformType IsNot Nothing AndAlso uiPlatformType.IsDefined( GetType( PlatformInitializerAttribute ), True ) Then
                Dim initializerAttribute As PlatformInitializerAttribute = CType(
                    uiPlatformType.GetCustomAttributes( GetType( PlatformInitializerAttribute ), True )( 0 ), PlatformInitializerAttribute )
                ' The named method must be Shared and accept the Platform as its single argument.
                ' If the name is not found, initialization is skipped silently. Overloads of that
                ' name make GetMethod throw AmbiguousMatchException.
                Dim initializerMethod As System.Reflection.MethodInfo = uiPlatformType.GetMethod( _
                    initializerAttribute.InitializePlatformMethodName, (System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static) )

                If initializerMethod IsNot Nothing Then
                    initializerMethod.Invoke( Nothing, New Object() {devicePlatform} )
                End If
            End If
        End Sub

        ''' <summary>
        ''' Registers the uiPlatformType to enable it for new code generation project.
        ''' </summary>
        ''' <param name="uiPlatformType">A <see cref="UIPlatform"/> type.</param>
        Public Shared Sub RegisterUIPlatform( uiPlatformType As Type )
            ' A duplicate registration is ignored, so the type keeps its original place in the
            ' search order.
            If Not m_PlatformTypes.Contains( uiPlatformType ) Then
                m_PlatformTypes.Add( uiPlatformType )
            End If
        End Sub

    End Class

End Namespace
