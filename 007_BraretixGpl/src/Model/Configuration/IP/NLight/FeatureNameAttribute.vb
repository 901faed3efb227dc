Imports System


Namespace Model.Configuration.IP.NLight

   ''' <summary>
   ''' Attribute used to hold the descriptive name of a nLIght feature.
   ''' </summary>
   <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
   Public Class FeatureNameAttribute
      Inherits Attribute

      Private m_Name As String

      Public ReadOnly Property Name As String
         Get
            Return m_Name
         End Get
      End Property

      ''' <summary>
      ''' Read by ShortFormatFeature. An empty or Nothing name falls back to the enum member name.
      ''' </summary>
      Public Sub New(name As String)
         m_Name = name
      End Sub

   End Class
End Namespace
