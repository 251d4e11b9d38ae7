' Stand-ins for the panel layout modules that ButtonMetrics.DispatchRecord names and the first commit
' does not hold. Each throws NotImplementedException naming the layout (the procedure id) it was
' asked for, until the module is written.
Namespace Reporting

    ''' <summary>Layouts 1, 2, 3, 4, 5, 6, 7, 8, 9, 10.</summary>
    Module BasicRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (BasicRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 11, 12, 13, 14, 15, 16, 17, 18, 19, 20.</summary>
    Module ExtendedRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ExtendedRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 21, 23, 24, 27, 28, 29, 30.</summary>
    Module ArrayRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ArrayRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 61, 63, 70.</summary>
    Module ColumnRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ColumnRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 72, 74, 75, 76, 78, 79, and 110 (which LayoutTables hands on).</summary>
    Module GroupRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (GroupRecordParser) is not in this build")
        End Sub

        Public Sub FillLayout(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (GroupRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 81, 82, 83, 84, 85, 86, 87, 88, 89, 387, 388.</summary>
    Module ValueRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ValueRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 111, 112, 113, 114, 115, 116, 117, 118, 119.</summary>
    Module FieldRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (FieldRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 120.</summary>
    Module ReferenceRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ReferenceRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 121.</summary>
    Module LinkRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (LinkRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 151, 153, 154, 155, 156, 157, 158, 159, 160, 427, 428, 429, 430.</summary>
    Module SummaryRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (SummaryRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 161, 164, 165, 166.</summary>
    Module HeadingRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (HeadingRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 393, 397, 424, 425, 426.</summary>
    Module FooterRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (FooterRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 171, 172, 173, 174, 175, 176, 177, 178, 179, 180.</summary>
    Module CommentRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (CommentRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 181, 182, 184, 186, 187.</summary>
    Module PageLayouts
        Public Sub BuildPage(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (PageLayouts) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 200.</summary>
    Module StartRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (StartRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 201.</summary>
    Module EndRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (EndRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 202.</summary>
    Module PageRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (PageRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 203.</summary>
    Module BreakRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (BreakRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layout 260.</summary>
    Module SymbolRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (SymbolRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 261, 262, 263.</summary>
    Module ImageRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ImageRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 300, 301, 302, 303, 304, 305, 306, 307, 308, 309.</summary>
    Module MetaRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (MetaRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 310, 311, 312, 313, 314, 315, 316, 317, 318, 319.</summary>
    Module ScriptRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ScriptRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 320, 321, 322, 323, 324, 325, 326, 327, 328, 329.</summary>
    Module StyleRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (StyleRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 330, 331, 333, 334.</summary>
    Module LayoutRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (LayoutRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 340, 341, 342, 343, 344, 345, 346, 347, 348.</summary>
    Module BorderRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (BorderRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 352, 353, 354, 355.</summary>
    Module ShapeRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ShapeRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 361, 362, 363, 364, 365, 366, 367, 368, 369.</summary>
    Module LineRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (LineRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 370, 371, 372, 373, 374, 375, 376, 377, 378, 379.</summary>
    Module PathRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (PathRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 390, 391, 392, 395, 396, 398, 399.</summary>
    Module GroupEndRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (GroupEndRecordParser) is not in this build")
        End Sub
    End Module

    ''' <summary>Layouts 410, 411, 412, 413, 414.</summary>
    Module ImageDataRecordParser
        Public Sub Parse(ByRef recordType As Integer, ByRef text As String, ByRef count As Integer, ByRef lines() As String, ByRef calculator As ButtonMetrics.ButtonWidthCalculator)
            Throw New NotImplementedException("layout " & recordType & " (ImageDataRecordParser) is not in this build")
        End Sub
    End Module

End Namespace
