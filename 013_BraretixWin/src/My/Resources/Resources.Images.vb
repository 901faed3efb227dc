' Each property looks up one bitmap by its resource name through the module's ResourceManager with
' resourceCulture and casts the result to Bitmap. Nothing is cached here, so every read goes
' through ResourceManager.
Namespace My.Resources

    ' The images of the property grid's expression editors, held in Resources.resx beside the
    ' others.
    Partial Friend Module Resources

        Friend ReadOnly Property CheckerLarge() As System.Drawing.Bitmap
            Get
                ' The name string must match the resx entry exactly. GetObject returns Nothing for
                ' an unknown name, and CType passes that through as Nothing, while an entry that
                ' is not a bitmap makes CType throw InvalidCastException.
                Return CType(ResourceManager.GetObject("CheckerLarge", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Equal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Equal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HasExpression() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HasExpression", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HasValue() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HasValue", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ModeError() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ModeError", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ModeNone() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ModeNone", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
