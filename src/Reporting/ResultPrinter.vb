Namespace Reporting
''' <summary>The mixed models' progress notes of their term tests.</summary>
Module ResultPrinter

    ''' <summary>A note on the panel for each term tested: its name, F and probability.</summary>
    Sub PrintTermTests(ByRef model As Analysis3.AnalysisData, ByRef panel As FENBEFEN.PanelFrm)
        For t As Integer = 1 To model.SigRegModel.NumTerms
            With model.SigRegModel.Terms(t).Test0
                If .Columns IsNot Nothing Then NoteWriter.AppendText(panel.RichTextBox_Notes, .Ls.Label & ": F " & Format(.F, "0.0000") & ", p " & Format(.Prob, "0.0000"))
            End With
        Next
    End Sub

End Module
End Namespace
