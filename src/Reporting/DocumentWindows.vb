Namespace Reporting
''' <summary>
''' The registry of the program's windows, reached as AppContext.ActiveDocument, in the way of
''' My.Forms: each member returns the window its callers expect. The callers name the one main data
''' window (the startup form, My.Forms.MainForm) in many ways; each of those names returns it.
''' </summary>
Partial Friend NotInheritable Class DocumentWindows

    ''' <summary>
    ''' All the other main-window names in this class read this property, so each returns the same
    ''' object as My.Forms.MainForm. DocumentMaintenance.FillList relies on that when it compares a
    ''' window with GridWindow by identity.
    ''' </summary>
    Public ReadOnly Property MainForm As MainForm
        Get
            Return My.Forms.MainForm
        End Get
    End Property

    ''' <summary>
    ''' Each name from here on returns the MainForm object typed as FENBEFEN.GridForm, so callers
    ''' see only GridForm's members through it.
    ''' </summary>
    Public ReadOnly Property MainWindow As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    Public ReadOnly Property Grid As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    Public ReadOnly Property GridForm As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    Public ReadOnly Property GridWindow As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    Public ReadOnly Property WorkForm As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    Public ReadOnly Property Spreadsheet As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    Public ReadOnly Property ActiveGrid As FENBEFEN.GridForm
        Get
            Return MainForm
        End Get
    End Property

    ''' <summary>
    ''' These methods differ from the properties above only in call syntax. None of them keeps its
    ''' own reference, so each returns whatever instance My.Forms currently holds.
    ''' </summary>
    Public Function GetGridForm() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetDocumentView() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetCurrent() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetDocument() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetDataForm() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function CurrentForm() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetForm() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetGrid() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetDataSheet() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetDataWindow() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetHomeForm() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function GetOwnerWindow() As FENBEFEN.GridForm
        Return MainForm
    End Function

    Public Function SpreadSheetHandler() As FENBEFEN.GridForm
        Return MainForm
    End Function

    ''' <summary>
    ''' GetLabelResolver, like SpreadSheetHandler above, returns the main form itself.
    ''' </summary>
    Public Function GetLabelResolver() As FENBEFEN.GridForm
        Return MainForm
    End Function

End Class
End Namespace
