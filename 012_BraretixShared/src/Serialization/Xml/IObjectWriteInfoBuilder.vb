' Declares a builder that receives an ObjectWriter through a single Build call.
Imports System.Linq.Expressions

Namespace Serialization.Xml
    Public Interface IObjectWriteInfoBuilder

        Sub Build(ByVal writer As ObjectWriter)

    End Interface
End Namespace
