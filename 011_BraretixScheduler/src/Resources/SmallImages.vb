' Each property reads an icon from the project resources under a key equal to the property's own
' name, taken with NameOf. Renaming a property therefore changes the key it looks up, and a
' resource with the new name must exist. Nothing is cached: every read goes back to the
' ResourceManager. When no resource has the key, GetObject returns Nothing and so does the
' property. A resource of another type makes the CType throw an InvalidCastException.
Namespace Resources

    ''' <summary>
    ''' The small tool images. The tool attributes name them with NameOf, and the tools read them
    ''' by that key from My.Resources (SchedulerApplication.GetScheduleImage).
    ''' </summary>
    Public NotInheritable Class SmallImages

        ''' <summary>
        ''' The private constructor means the class is never instantiated; it has only shared
        ''' members.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property CalendarAdd() As System.Drawing.Icon
            Get
                ' NameOf(CalendarAdd) gives the key "CalendarAdd"; every other property follows
                ' the same pattern with its own name.
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(CalendarAdd)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Copy() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Copy)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Delete() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Delete)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Device() As System.Drawing.Icon
            Get
                ' Device is looked up under the key "Device", the same way as the icons above.
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Device)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Exchange() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Exchange)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Help() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Help)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property ImportFromDatabase() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(ImportFromDatabase)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property ImportFromDevice() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(ImportFromDevice)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property ImportFromFile() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(ImportFromFile)), System.Drawing.Icon)
            End Get
        End Property

        ''' <summary>
        ''' The key is "ImportFromSchedule"; the getter returns Nothing when the resource has a
        ''' different name.
        ''' </summary>
        Public Shared ReadOnly Property ImportFromSchedule() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(ImportFromSchedule)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Paste() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Paste)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property PriorityDown() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(PriorityDown)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property PriorityUp() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(PriorityUp)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Properties() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Properties)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Rename() As System.Drawing.Icon
            Get
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Rename)), System.Drawing.Icon)
            End Get
        End Property

        Public Shared ReadOnly Property Save() As System.Drawing.Icon
            Get
                ' The key "Save" is read again on every access, as in every property of this
                ' class.
                Return CType(My.Resources.ResourceManager.GetObject(NameOf(Save)), System.Drawing.Icon)
            End Get
        End Property

    End Class
End Namespace
