' Extends ConfigurationProperty with extra data (an Fpt name, a check state, a C file name and an
' item list) and produces plain ConfigurationProperty copies through GetInstance. Every line this
' class creates is a LineType built from a LinkTypeAttribute with index 0, the label Config and
' the enum ConfigurationPropertyDimension. That keeps the lines of copies and originals aligned
' for Line.Copy.
Namespace Lon.Xif

    Public Class TableConfigurationProperty
        Inherits ConfigurationProperty

        ''' <summary>
        ''' Shadows only redeclares access: both the getter and the setter go straight to
        ''' MyBase.Format, so there is no separate storage.
        ''' </summary>
        Public Shadows Property Format As TypeFormatInfo
            Get
                Return MyBase.Format
            End Get

            Set(value As TypeFormatInfo)
                MyBase.Format = value
            End Set
        End Property

        Private m_Items As New List(Of ConfigurationProperty)

        Public Property FptName As String

        Public Property FptChecked As Integer = 0


        Public Property CFileName As String

        Public ReadOnly Property Items As List(Of ConfigurationProperty)
            Get
                Return m_Items
            End Get
        End Property


        Public Sub New()
            MyBase.New(New LineType(New LinkTypeAttribute(0, "Config", GetType(ConfigurationPropertyDimension))))
        End Sub

        Public Sub New(value As LineType)
            MyBase.New(value)
        End Sub

        ''' <summary>
        ''' Passes item's Line object to the base constructor and copies format, raw value, index,
        ''' offset and sort data; other base members keep their defaults.
        ''' </summary>
        Public Sub New(item As ConfigurationProperty)
            MyBase.New(item.Line)
            Me.Format = item.Format
            Me.RawValue = item.RawValue
            Me.Index = item.Index
            Me.Offset = item.Offset
            Me.SortValue = item.SortValue
            Me.SortKey = item.SortKey

        End Sub

        Public Function GetInstance() As ConfigurationProperty

            Dim cp As New ConfigurationProperty(New LineType(New LinkTypeAttribute(0, "Config", GetType(ConfigurationPropertyDimension))))

            ' Line.Copy moves field values into the new line and leaves constant fields untouched.
            cp.Line.Copy(Me.Line)
            cp.Inherited = Inherited
            cp.Format = Format

            Dim cpI As ConfigurationProperty
            ' Elements are copied only when there are two or more, so with zero or one the copy
            ' gets none. Each copied element receives this property's line values together with
            ' its own RawValue.
            If Elements.Count > 1 Then
                For Each item As ConfigurationProperty In Elements
                    cpI = New ConfigurationProperty(New LineType(New LinkTypeAttribute(0, "Config", GetType(ConfigurationPropertyDimension))))
                    cpI.Line.Copy(Me.Line)
                    cpI.RawValue = item.RawValue
                    cp.Elements.Add(cpI)
                Next
            End If

            ' RawValue is assigned only after Elements have been filled.
            cp.RawValue = RawValue
            Return cp
        End Function

        ''' <summary>
        ''' Lets outside code set the base class's m_Parent.
        ''' </summary>
        Public Sub SetParent(value As Object)
            Me.m_Parent = value
        End Sub

    End Class
End Namespace
