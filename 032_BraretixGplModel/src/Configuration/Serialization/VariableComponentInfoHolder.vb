' Wraps variable components in serializable info objects, gathers them in a holder, and stores
' that holder as a single XML entry named Variables.xml inside a zip file. The two
' GetVariableComponentInfoHolder overloads build a holder either from a manager's child nodes or
' from one component. SaveVariableComponentInfoHolderToFile serializes the holder with
' XmlFormatter into memory and then compresses it to disk. ReadVariableComponentInfoHolderFromFile
' reverses this, passing a DeserializationStreamingContext through the formatter and notifying it
' once reading ends. Reading yields Nothing rather than an error when the file is not a zip, holds
' no matching entry, or fails to decompress or deserialize.
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Namespace Configuration.Serialization
    <Serializable()>
    Public Class VariableComponentInfo
        Inherits SerializableObject

        <XmlElementName("VariableComponent")>
        Private ReadOnly m_VariableComponent As IVariableComponent
        Public ReadOnly Property VariableComponent As IVariableComponent
            Get
                Return m_VariableComponent
            End Get
        End Property

        Public Sub New(ByVal variableComponent As IVariableComponent)
            MyBase.New()
            Me.m_VariableComponent = variableComponent
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The deserialization constructor assigns no field itself; it only passes info and context
        ''' to the base constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)
        End Sub

    End Class

    <Serializable()>
    Public Class VariableComponentInfoHolder
        Inherits SerializableObject

        <XmlElementName("VariableComponentInfos")>
        Private ReadOnly m_VariableComponentInfos As List(Of VariableComponentInfo)
        ''' <summary>
        ''' Typed as IEnumerable, so the only member here that adds items is
        ''' AddVariableComponentInfo.
        ''' </summary>
        Public ReadOnly Property VariableComponentInfos As IEnumerable(Of VariableComponentInfo)
            Get
                Return Me.m_VariableComponentInfos
            End Get

        End Property

        Public Sub New()
            MyBase.New()
            Me.m_VariableComponentInfos = New List(Of VariableComponentInfo)()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' The list is created here, after the base constructor has run, so the field is not
            ' Nothing once construction ends.
            Me.m_VariableComponentInfos = New List(Of VariableComponentInfo)()
        End Sub


        Public Sub AddVariableComponentInfo(variableComponent As IVariableComponent)
            Me.m_VariableComponentInfos.Add(New VariableComponentInfo(variableComponent))
        End Sub

        Public Shared Sub SaveVariableComponentInfoHolderToFile(ByVal variableComponentInfoHolder As VariableComponentInfoHolder, ByVal fileName As String)
            Dim entries As List(Of IZipEntry) = New List(Of IZipEntry)

            Try
                ' An empty holder writes nothing, so no file is created and an existing file is
                ' left as it was.
                If variableComponentInfoHolder.VariableComponentInfos.Count > 0 Then
                    ' Serialized content goes to memory first, and the file is opened only after
                    ' serialization has succeeded, so a failing serialization neither creates nor
                    ' truncates the file.
                    Dim variablesXmlStream As Stream = New MemoryStream()
                    ' The entry is added before serializing so the Finally block disposes the
                    ' stream even if serialization throws.
                    entries.Add(New ZipEntry("Variables.xml", variablesXmlStream))
                    Call New XmlFormatter().Serialize(variablesXmlStream, variableComponentInfoHolder)

                    ' FileMode.Create overwrites any existing file; the Using closes it before the
                    ' Finally disposes the entry streams.
                    Using stream As FileStream = New FileStream(fileName, FileMode.Create)
                        ZipCompressionTools.CompressStreams(entries, stream)
                    End Using
                End If
            Finally
                ' Runs on every path, including when creating the file or compressing fails.
                entries.ForEach(Sub(z) z.Stream.Dispose())
            End Try
        End Sub


        Public Shared Function ReadVariableComponentInfoHolderFromFile(ByVal fileName As String) As VariableComponentInfoHolder
            Dim variableComponentInfoHolder As VariableComponentInfoHolder = Nothing
            ' Opening the file sits outside both Try blocks, so a missing or locked file throws to
            ' the caller instead of yielding Nothing.
            Using stream As FileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
                ' A file that is not a zip returns Nothing without further reading.
                If ZipCompressionTools.TestZipFormat(stream, True) Then
                    ' A failure while decompressing is swallowed here and leaves the result as
                    ' Nothing.
                    Try
                        Dim zipEntries As List(Of IZipEntry) = ZipCompressionTools.DecompressStreams(stream)

                        Dim deserializationContext As DeserializationStreamingContext = New DeserializationStreamingContext()

                        Try
                            Dim formatter As XmlFormatter = New XmlFormatter()
                            ' The deserialization context is carried in StreamingContext.Context
                            ' so that the objects being rebuilt can reach it.
                            formatter.Context = New StreamingContext(StreamingContextStates.Other, deserializationContext)

                            For Each z As IZipEntry In zipEntries
                                ' Matched by name suffix, so an entry inside a folder also counts.
                                ' If several match, the last one wins.
                                If Regex.IsMatch(z.Name, "Variables.xml$") Then
                                    variableComponentInfoHolder = formatter.Deserialize(z.Stream)
                                End If
                            Next
                        Catch ex As Exception
                        Finally
                            ' Runs even when deserialization fails, so the context always gets its
                            ' completion notice before the entry streams are disposed.
                            deserializationContext.NotifyDeserializationProcessCompleted()
                            zipEntries.ForEach(Sub(z) z.Stream.Dispose())
                        End Try
                    Catch ex As Exception
                    End Try
                End If
            End Using

            ' Nothing when the file is not a zip, when no entry matches, or when reading failed.
            Return variableComponentInfoHolder
        End Function

        ''' <summary>
        ''' One info per direct child node of the manager, in enumeration order.
        ''' </summary>
        Public Shared Function GetVariableComponentInfoHolder(ByVal variableManager As VariableManager) As VariableComponentInfoHolder

            Dim variableComponentInfoHolder As New VariableComponentInfoHolder()

            For Each v As IVariableComponent In variableManager.ChildNodes
                variableComponentInfoHolder.AddVariableComponentInfo(v)
            Next

            Return variableComponentInfoHolder
        End Function
        ''' <summary>
        ''' Builds a holder with exactly one info, so a single component is saved in the same file
        ''' layout as a whole manager.
        ''' </summary>
        Public Shared Function GetVariableComponentInfoHolder(ByVal variableComponent As IVariableComponent) As VariableComponentInfoHolder

            Dim variableComponentInfoHolder As New VariableComponentInfoHolder()

            variableComponentInfoHolder.AddVariableComponentInfo(variableComponent)

            Return variableComponentInfoHolder
        End Function

    End Class

End Namespace
