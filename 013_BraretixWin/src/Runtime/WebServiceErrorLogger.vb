' Declares an internal Runtime class that has no members.
Namespace Runtime
    Friend Class WebServiceErrorLogger

    End Class
End Namespace
