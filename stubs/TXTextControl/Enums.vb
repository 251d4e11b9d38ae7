' Stand-in for the outside TX Text Control library (namespace TXTextControl), which cannot be had
' (see README.md). Written from the program's own calls.

Namespace TXTextControl

    ''' <summary>How the control shows the document. PageView and PrintLayout are the same page
    ''' view (the report window checks either); Normal is the continuous view.</summary>
    Public Enum ViewMode
        PageView = 256
        PrintLayout = 256
        Normal = 512
    End Enum

    Public Enum StreamType
        PlainText = 1
        RichTextFormat = 2
        ''' <summary>The control's own format: rich text with its targets and tables kept.</summary>
        InternalFormat = 3
    End Enum

    Public Enum AppendSettings
        None = 0
    End Enum

    ''' <summary>Embedded and SaveAsData keep the picture in the document; SaveAsFileReference and URL
    ''' also write it to its ExportFileName beside SaveSettings.ImageSavePath.</summary>
    Public Enum ImageSaveMode
        Embedded = 1
        SaveAsData = 2
        SaveAsFileReference = 3
        URL = 4
    End Enum

    Public Enum HorizontalAlignment
        Left = 0
        Right = 1
        Center = 2
        Justify = 3
    End Enum

    Public Enum VerticalAlignment
        Top = 0
        Center = 1
    End Enum

    ''' <summary>The kinds a report ruler gives its stops (ReportTypes.RulerType.Style): 1 regular
    ''' (left), 2 right, 3 centred, 4 decimal.</summary>
    Public Enum TabType
        LeftTab = 1
        RightTab = 2
        CenterTab = 3
        DecimalTab = 4
    End Enum

    Public Enum TableAddPosition
        After = 1
    End Enum

    Public Enum FontUnderlineStyle
        None = 0
        [Single] = 1
    End Enum

    Public Enum HeaderFooterType
        Header = 1
    End Enum

    Public Enum NumberFormat
        ArabicNumbers = 1
    End Enum

    ''' <summary>Arguments of ImageRightClicked and ImageDoubleClicked; the clicked picture is the
    ''' selected one (Images.GetItem).</summary>
    Public Class ImageEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' The link types and their event arguments exist for the report window's link handlers. No text
    ''' of this stand-in holds links, so the control raises no link events and ScrollTo has nowhere
    ''' to go.
    ''' </summary>
    Public Class DocumentLink
        Public Function ScrollTo() As Boolean
            Return False
        End Function
    End Class

    Public Class DocumentLinkEventArgs
        Inherits EventArgs
        Public ReadOnly Property DocumentLink As DocumentLink
    End Class

    Public Class HypertextLink
        Public ReadOnly Property Target As String
    End Class

    Public Class HypertextLinkEventArgs
        Inherits EventArgs
        Public ReadOnly Property HypertextLink As HypertextLink
    End Class

End Namespace
