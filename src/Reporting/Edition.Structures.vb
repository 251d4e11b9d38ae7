' Declares plain value structures for report settings, margins, page images and a three-level
' outline tree. OutputState holds NamedValue children, each NamedValue holds OutlineEntry items,
' and each OutlineEntry holds OutlineLink items. Each level's Allocate stores its count and then
' sizes that level's array from it. None of these structures carries other behaviour.
Namespace Reporting
Partial Module Edition

    Public Structure ReportOptions

        Public FileName As String

        Public Scale As Double

        Public Visible As Boolean

        ''' <summary>
        ''' When a ReportOptions is created without setting this field, Status reads as
        ''' StatusCode.Unknown, whose value is 0.
        ''' </summary>
        Public Status As StatusCode

        Public Author As String

        Public Subject As String

        Public Keywords As String

        Public Creator As String

        Public Producer As String

        Public Header As String

        Public Footer As String

        Public LeftMargin As Integer

        Public TopMargin As Integer

        Public Zoom As Double

        Public Rotation As Double

        Public Copies As Integer

        Public Collate As Boolean

        Public Duplex As Boolean

        Public Landscape As Boolean

        Public Grayscale As Boolean

    End Structure

    Public Structure Margins

        Public Left As Integer

        Public Top As Integer

        Public Right As Integer

        Public Bottom As Integer

    End Structure

    Public Structure PageImage

        Public PageNumber As Integer

        Public PageLabel As String

        Public Width As Integer

        Public Thumbnail As Drawing.Bitmap

        Public Preview As Drawing.Bitmap

        Public Heading As String

        Public Summary As String

        Public Title As String

        Public Subtitle As String

        Public Path As String

        Public Columns As Integer

        Public Rows As Integer

        Public Bounds As MenuSetup.HelpTopic

        Public Order As Integer

    End Structure

    Public Structure OutlineEntry

        Public Title As String

        Public Destination As String

        Public Depth As Integer

        Public Links() As OutlineLink

        ''' <summary>
        ''' ReDim takes an inclusive upper bound, so Allocate(3) sets Depth to 3 and creates
        ''' Links(0) to Links(3), four empty links. Without Preserve, links already in the array are
        ''' discarded.
        ''' </summary>
        Public Sub Allocate(ByVal d As Integer)

            Depth = d

            ReDim Links(Depth)

        End Sub

    End Structure
    Public Structure NamedValue

        Public Position As FENBEFEN.Enums._OutLineTop

        Public Title As String

        Public Target As String

        Public Index As Integer

        Public Entries() As OutlineEntry

        ''' <summary>
        ''' Works like OutlineEntry.Allocate: Allocate(d) yields d + 1 entries and drops any
        ''' existing ones.
        ''' </summary>
        Public Sub Allocate(ByVal d As Integer)

            Index = d

            ReDim Entries(Index)

        End Sub

    End Structure


    Public Structure OutputState

        Public Depth As Integer

        Public Children() As NamedValue

        ''' <summary>
        ''' Yields Depth + 1 children. Copying an OutputState copies only the array reference, so
        ''' both copies share the same children.
        ''' </summary>
        Public Sub Allocate(ByVal d As Integer)

            Depth = d

            ReDim Children(Depth)

        End Sub

    End Structure

    Public Structure OutlineLink

        Public Title As String

        Public Destination As String

    End Structure

End Module
End Namespace
