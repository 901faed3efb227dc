Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Linq
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compatibility

    Public Class ProjectSerializationBinder
        Inherits SerializationBinder
        Implements IDisposable

        Private Shared _AutoBindings As Dictionary(Of String, Type)

        Private WithEvents m_AppDomain As AppDomain

        Private m_MissingReferenceList As New List(Of MissingReferenceInfo)


        ''' <summary>
        ''' The serialization binder used to manage type when the serialized object reference other objects part of another assembly. 
        ''' Typically used when the Shape Toolbox serialized object is part of a platform. 
        ''' </summary>
        Public Sub New()
            Me.m_AppDomain = AppDomain.CurrentDomain
        End Sub

        Public ReadOnly Property MissingReferenceList As List(Of MissingReferenceInfo)
            Get
                Return Me.m_MissingReferenceList
            End Get
        End Property


        Shared Sub New()

            ProjectSerializationBinder._AutoBindings = New Dictionary(Of String, Type)

            'Replace back the CustomEnumeration and EnumerationCollection in the Braretix.Gpl.Model namespace
            ProjectSerializationBinder.AddAutoBinding(GetType(ProjectSerializationBinder).Assembly.GetName().Name, GetType(Enumeration).Namespace & ".CustomEnumeration", GetType(Enumeration))
            ProjectSerializationBinder.AddAutoBinding(GetType(ProjectSerializationBinder).Assembly.GetName().Name, GetType(Enumeration).Namespace & ".CustomEnumerationCollection", GetType(EnumerationCollection))

            'Replace the enums of PrintStyleOption from pageSetupDialog of RALNEZO.Gpl.UI when using ShapeToolbox
            ProjectSerializationBinder.AddAutoBinding("RALNEZO.Gpl.UI", "Braretix.Gpl.UI.PageSetupDialog+PageSizeOptions", GetType(PageSizeOptions))
            ProjectSerializationBinder.AddAutoBinding("RALNEZO.Gpl.UI", "Braretix.Gpl.UI.PageSetupDialog+PrintZoomOptions", GetType(PrintZoomOptions))

        End Sub


#Region "IDisposable"

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.m_AppDomain = Nothing
            Me.m_MissingReferenceList.Clear()
        End Sub

#End Region

#Region "SerializationBinder"


        Public Shared Sub AddAutoBinding(assemblyName As String, typeName As String, newType As Type)
            _AutoBindings.Add(typeName.ToLower() & ", " & assemblyName.ToLower(), newType)
        End Sub


        Public Shared Function TryGetAutoBinding(oldFullTypeName As String, ByRef newType As Type) As Boolean
            Return _AutoBindings.TryGetValue(oldFullTypeName.ToLower(), newType)
        End Function

        ''' <summary>
        ''' Allow custom binding when trying to this.BindToType(string assemblyName, string typeName) during deserialization
        ''' </summary>
        ''' <param name="assemblyName">Format may be :3.0.0.0, ShapeToolbox, 3.0</param>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type

            Select Case True
                Case typeName.StartsWith("System", StringComparison.InvariantCultureIgnoreCase)
                    'Nothing to do (relay on the default binding)
                    Return Nothing

                Case Else
                    If (assemblyName.Contains(",")) Then
                        assemblyName = assemblyName.Remove(assemblyName.IndexOf(","))
                    End If

                    Dim fullTypeName As String = typeName & ", " & assemblyName
                    Dim foundType As Type = Type.GetType(fullTypeName)

                    If foundType Is Nothing Then
                        foundType = Me.GetAutoBindingType(fullTypeName.ToLower())
                        If foundType IsNot Nothing Then
                            Return foundType
                        End If

                        'Fix: Try to avoid exception when loading v3 project (from this version) or a project with a removed adn4/ip block
                        'Return a new UnkownBlock
                        If (typeName.StartsWith("Braretix.Gpl.Model.") AndAlso Not typeName.StartsWith("Braretix.Gpl.Model.Shapes.Blocks.")) Then
                            'The instance does belong to an assembly or to a .tbx file that is not found.
                            Return Nothing
                        End If

                        Dim missingReferenceInfo As MissingReferenceInfo = New MissingReferenceInfo(typeName, assemblyName)
                        UnknownBlock._MissingRerences.Enqueue(missingReferenceInfo)
                        Me.m_MissingReferenceList.Add(missingReferenceInfo)

                        Return GetType(UnknownBlock)

                    Else
                        Try
                            'Special case: If the type is a shape:
                            'HACK: Force dynamic assembly to be loaded until the dependency is resolve
                            'For interface with dynamic property, other serialized shape (VS, IPA) may have a property that return the platform property
                            'If the platform property is dynamic, the shape is always loading before the platform.
                            'By force loading the object, the dynamic platform will be visible
                            'Normally the platform project has all the reference of the shape project (including IPA and BIS that has no direct reference with VisualStat)
                            If foundType.IsSubclassOf(GetType(Shape)) AndAlso foundType.Assembly IsNot Me.GetType().Assembly Then
                                System.Activator.CreateInstance(foundType)
                            End If
                            Return foundType
                        Catch ex As Exception

                            Dim innerException As FileNotFoundException = TryCast(ex.InnerException, FileNotFoundException)
                            Dim missingInfo As MissingReferenceInfo
                            If innerException IsNot Nothing Then

                                missingInfo =
                                    New MissingReferenceInfo(
                                        typeName,
                                        assemblyName,
                                        innerException.FileName.Split(","c)(0)
                                    )
                            Else

                                missingInfo =
                                    New MissingReferenceInfo(
                                        typeName,
                                        assemblyName
                                    )

                            End If
                            UnknownBlock._MissingRerences.Enqueue(missingInfo)
                            Me.m_MissingReferenceList.Add(missingInfo)
                            Return GetType(UnknownBlock)
                        End Try
                    End If

            End Select

        End Function

#End Region

        Private Function GetAutoBindingType(typeString As String) As Type
            If _AutoBindings.ContainsKey(typeString) Then
                Return _AutoBindings.Item(typeString)
            Else
                Return Nothing
            End If
        End Function

        Private Function m_AppDomain_AssemblyResolve(sender As Object, args As ResolveEventArgs) As Assembly Handles m_AppDomain.AssemblyResolve

            Dim requestedName As String = New AssemblyName(args.Name).Name
            For Each loadedAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If loadedAssembly.GetName().Name = requestedName Then
                    Return loadedAssembly
                End If
            Next

            Dim expectedAssemblyLocation As String = Path.Combine(GeneralSettings.ToolboxRunTimeDirectory, String.Format("{0}.{1}", requestedName, GeneralSettings.ToolboxFileExtension))
            If File.Exists(expectedAssemblyLocation) Then
                Return Assembly.LoadFrom(expectedAssemblyLocation)
            Else
                Return Nothing
            End If

        End Function
    End Class
End Namespace
