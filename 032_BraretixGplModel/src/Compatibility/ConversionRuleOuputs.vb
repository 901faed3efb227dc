Namespace Compatibility

End Namespace
