' Chains several PrintDocuments into one print job by forwarding the base class's protected On*
' methods to the current child through reflection. OnBeginPrint starts the first child, and
' page-settings and page calls go to the child at m_DocIndex. When a child reports no more pages,
' OnPrintPage ends that child, advances the index and begins the next, setting HasMorePages so the
' job continues. m_Args keeps the job's PrintEventArgs so the same instance goes to every child's
' begin and end calls.
Imports System.Drawing.Printing

Namespace Printing
    ''' <summary>
    ''' This class can be used in order to print multiple print documents 
    ''' </summary>
    Public Class MultiPrintDocument
        Inherits PrintDocument

        ''' <summary>
        ''' Add and Insert copy the contents into a new list, so a collection passed to the
        ''' constructor is never modified.
        ''' </summary>
        Private m_Documents As IEnumerable(Of PrintDocument)
        ''' <summary>
        ''' Index of the child currently printing; it is reset to 0 at each OnBeginPrint.
        ''' </summary>
        Private m_DocIndex As Integer
        Private m_Args As PrintEventArgs
        ''' <summary>
        ''' This constructor can be used in order to create empty document and fill it later using Add method.
        ''' </summary>
        Public Sub New()
            m_Documents = New List(Of PrintDocument)
        End Sub
        ''' <summary>
        ''' This constructor create documents from a enumerable list of printdocument
        ''' </summary>
        Public Sub New(ByVal documents As IEnumerable(Of PrintDocument))
            m_Documents = documents
        End Sub

        Public Sub Add(ByVal printDocument As PrintDocument)
            Dim documents = New List(Of PrintDocument)(m_Documents)
            documents.Add(printDocument)
            m_Documents = documents
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal printDocument As PrintDocument)
            Dim documents = New List(Of PrintDocument)(m_Documents)
            documents.Insert(index, printDocument)
            m_Documents = documents
        End Sub

        Protected Overloads Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            MyBase.OnBeginPrint(e)

            ' With no children the job is cancelled before any child is touched.
            If m_Documents.Count = 0 Then e.Cancel = True

            If Not e.Cancel Then
                m_Args = e
                m_DocIndex = 0
                CallMethod(m_Documents(m_DocIndex), "OnBeginPrint", e)
            End If
        End Sub

        Protected Overloads Overrides Sub OnQueryPageSettings(ByVal e As QueryPageSettingsEventArgs)
            ' Seed the page settings with the child's defaults before the child can adjust them.
            e.PageSettings = m_Documents(m_DocIndex).DefaultPageSettings
            CallMethod(m_Documents(m_DocIndex), "OnQueryPageSettings", e)
            MyBase.OnQueryPageSettings(e)
        End Sub

        Protected Overloads Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            CallMethod(m_Documents(m_DocIndex), "OnPrintPage", e)
            MyBase.OnPrintPage(e)

            ' The child has finished its last page, so end it with the job-level args.
            If Not e.Cancel AndAlso Not e.HasMorePages Then
                CallMethod(m_Documents(m_DocIndex), "OnEndPrint", m_Args)

                ' A child cancelling in its end handler stops the chain.
                If Not m_Args.Cancel Then
                    m_DocIndex += 1
                    If m_DocIndex < m_Documents.Count Then
                        CallMethod(m_Documents(m_DocIndex), "OnBeginPrint", m_Args)
                        ' After the last child, HasMorePages stays false and the job ends. For
                        ' example, children with 2 and 1 pages produce 3 PrintPage calls.
                        e.HasMorePages = Not m_Args.Cancel
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Allows to call a protected method in a base class
        ''' </summary>
        Private Sub CallMethod(ByVal document As PrintDocument, ByVal methodName As String, ByVal args As Object)
            ' Looks the method up on PrintDocument with NonPublic binding. Invoking it on a
            ' derived instance still runs that instance's override, and the base method raises its
            ' events, so handlers such as CoverPage's fire.
            Dim [type] As Type = GetType(PrintDocument)
            Dim method = [type].InvokeMember(methodName, Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, document, New Object() {args})
        End Sub

    End Class
End Namespace
