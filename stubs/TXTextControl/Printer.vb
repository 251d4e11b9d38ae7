' Stand-in for a printer, a device this machine does not have: Mono's printing stops at its first
' page setting when no printer is installed. The text control's print path hands its document to
' this instead: the pages are laid out and drawn as printing draws them, each one handed to a print
' controller that needs no printer and keeps the page as a picture. Printing ends there; the print
' preview shows the pictures.

Imports System.Drawing.Printing

Namespace TXTextControl

    ''' <summary>
    ''' A document printed without a printer: PrintPictures raises BeginPrint, PrintPage once a page
    ''' until a page has no more after it, and EndPrint, as PrintDocument.Print does, and returns the
    ''' pages as pictures of the paper (its size in hundredths of an inch, at 100 dots an inch).
    ''' </summary>
    Friend NotInheritable Class PaperDocument
        Inherits PrintDocument

        Private ReadOnly _paper As Rectangle

        Friend Sub New(name As String, paper As Size)
            DocumentName = name
            _paper = New Rectangle(Point.Empty, paper)
        End Sub

        Friend Function PrintPictures() As List(Of Bitmap)
            Dim controller As New PaperController()
            Dim run As New PrintEventArgs()
            OnBeginPrint(run)
            controller.OnStartPrint(Me, run)
            Dim page As PrintPageEventArgs
            Do
                Dim settings As New PageSettings()
                Dim g As Graphics = controller.OnStartPage(Me, New PrintPageEventArgs(Nothing, _paper, _paper, settings))
                page = New PrintPageEventArgs(g, _paper, _paper, settings)
                OnPrintPage(page)
                controller.OnEndPage(Me, page)
            Loop While page.HasMorePages And Not page.Cancel
            controller.OnEndPrint(Me, run)
            OnEndPrint(run)
            Return controller.Pages
        End Function

        ''' <summary>The print preview: the pages one under another in a window of their own, closed with its button or Esc.</summary>
        Friend Shared Sub ShowPages(owner As Control, title As String, pages As List(Of Bitmap))
            Using preview As New Form With {.Text = title, .ClientSize = New Size(640, 800), .AutoScroll = True},
                  closeButton As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel, .Location = New Point(10, 10)}
                preview.Controls.Add(closeButton)
                preview.CancelButton = closeButton
                For p As Integer = 0 To pages.Count - 1
                    preview.Controls.Add(New PictureBox With {.Image = pages(p), .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle,
                                                              .Bounds = New Rectangle(10, 45 + p * 790, 600, 780)})
                Next
                preview.ShowDialog(owner)
            End Using
        End Sub

    End Class

    ''' <summary>A print controller that needs no printer: each page is drawn on a white picture, which it keeps.</summary>
    Friend NotInheritable Class PaperController
        Inherits PrintController

        Friend ReadOnly Pages As New List(Of Bitmap)
        Private _graphics As Graphics

        Public Overrides Function OnStartPage(document As PrintDocument, e As PrintPageEventArgs) As Graphics
            Dim picture As New Bitmap(e.PageBounds.Width, e.PageBounds.Height)
            picture.SetResolution(100, 100)
            Pages.Add(picture)
            _graphics = Graphics.FromImage(picture)
            _graphics.Clear(Color.White)
            Return _graphics
        End Function

        Public Overrides Sub OnEndPage(document As PrintDocument, e As PrintPageEventArgs)
            _graphics.Dispose()
        End Sub

    End Class

End Namespace
