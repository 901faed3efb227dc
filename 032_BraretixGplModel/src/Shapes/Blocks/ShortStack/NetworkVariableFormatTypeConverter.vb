Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Shapes.Blocks.ShortStack

      ''' <summary>
      ''' Property grid converter that lists the formats of the network variable type behind the
      ''' selected block's resource. Only listed formats are accepted.
      ''' </summary>
      Public Class NetworkVariableFormatTypeConverter
            Inherits TypeConverter


            Public Sub New()
            End Sub


            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                  ' We can return a collection of standard values that the user can select from
                  Return True
            End Function

            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                  ' Only accept the values in the collection as standard values. The user cannot set their own values
                  Return True
            End Function

            ' The method returns a list of all valid drf format to be used with the Set Scale drf method, as a standard value list

            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection

                  Dim res As ILimitedResource

                  ' When several blocks are selected, Instance is an array, and only the first
                  ' block's resource defines the list.
                  If TypeOf (context.Instance) Is Array Then
                        res = CType(DirectCast(context.Instance, Array).GetValue(0), ILimitedResource)
                  Else
                        res = CType(context.Instance, ILimitedResource)
                  End If

                  Dim list As New List(Of Braretix.Network.Data.Lon.TypeFormatInfo)
                  ' No resource gives an empty list. A resource that does not implement
                  ' INetworkVariableChangeableType makes CType throw.
                  Dim datapointToRename As INetworkVariableChangeableType = CType(res.IndexProperty.Resource, INetworkVariableChangeableType)

                  If datapointToRename IsNot Nothing Then
                        For Each drfFormat As KeyValuePair(Of String, RootFormatConversionInfo) In datapointToRename.Type.FormatConverter.Formats
                              ' Besides the format name, each entry carries the type's scope and
                              ' program ID.
                              list.Add(New TypeFormatInfo(drfFormat.Value.FormatName, datapointToRename.Type.Scope, datapointToRename.Type.ProgramId))
                        Next drfFormat
                  End If

                  Return New TypeConverter.StandardValuesCollection(list)

            End Function


            ' This method lets the Property Grid component test if conversion from a particular data type to a TypeFormatInfo is supported

            Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
                  If sourceType Is GetType(String) Then
                        Return True
                  End If
                  Return MyBase.CanConvertFrom(context, sourceType)
            End Function

            ' The CanConvertFrom method is called by the PropertyGrid component to test if our data type is supported, i.e. we have done appropirate checks earlier.
            ' So we don't need to do checks here now

            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

                  Dim s As String = TryCast(value, String)

                  If s Is Nothing Then
                        ' Non-string values go to the base converter, which throws
                        ' NotSupportedException.
                        Return MyBase.ConvertFrom(context, culture, value)
                  End If

                  ' Construct a new TypeFormatInfo from the data we got from the Property Grid. 
                  Dim newFormat As New TypeFormatInfo(s)

                  ' Get the available collection of format types of the same type as the we can valid that we are trying to set is valid
                  Dim typeFormatCollection As TypeConverter.StandardValuesCollection = Me.GetStandardValues(context)

                  ' Find a match in the TypeConverter standard value collection
                  For Each tfInfo As TypeFormatInfo In typeFormatCollection
                        ' The list entry is returned instead of newFormat, so the result carries
                        ' the scope and program ID.
                        If newFormat = tfInfo Then
                              Return tfInfo
                        End If
                  Next

                  ' Return nothing if no match was found
                  Return Nothing
            End Function

      End Class

End Namespace
