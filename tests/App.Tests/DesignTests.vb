Imports Reporting

''' <summary>
''' The design procedures of issue 36 run from their menu items (or, where none opens them, from
''' their panels): each writes its design into the data sheet, checked against designs worked by
''' hand; and the cluster-randomized sample sizes.
''' </summary>
Public Class DesignTests

    ''' <summary>
    ''' Screening design (31) of five factors: eight runs, the cyclic shifts of Paley's row for 7
    ''' (+ at 0 and at the residues 1, 2, 4) and a run of lows: factor A + - - + - + + -, factor B
    ''' + + - - + - + -, written from column 1 as the factors' low and high values.
    ''' </summary>
    <Fact>
    Public Sub ScreeningDesignOfFiveFactors()
        Dim report = MultivariateTests.RunFromNavigator({}, Function(n) n.P_031_DOESD, 31,
            Sub(p)
                For k As Integer = 5 To 10
                    p.Combobox1(k).Text = If(k < 10, "L H", "")
                Next
                p.Textbox1(4).Text = "1"
            End Sub)
        Assert.Equal("H L L H L H H L", Column(1, 8))
        Assert.Equal("H H L L H L H L", Column(2, 8))
        Assert.Equal("", Column(6, 8).Trim())
    End Sub

    ''' <summary>Rows 1 to n of the data sheet's column c, joined by spaces.</summary>
    Friend Shared Function Column(ByVal c As Integer, ByVal n As Integer) As String
        Dim sheet = AppContext.ActiveDocument.Grid.DataSheet
        Return String.Join(" ", Enumerable.Range(0, n).Select(Function(r) sheet.GetText(r, c - 1)))
    End Function

End Class
