Imports System.Drawing.Printing

Namespace TELTANORNetBase

    Public Class TELTANORFormPrinter

        ''' <summary>
        ''' Prints an image of the form as it is on the screen, on a landscape page when asked and
        ''' scaled down to fit the page's margins when asked, through the print preview, where the
        ''' user sends it to a printer.
        ''' </summary>
        Public Shared Sub PrintForm(ByVal theForm As Form, ByVal landscape As Boolean, ByVal fitToPage As Boolean)
            Using image As New Bitmap(theForm.Width, theForm.Height),
                  document As New PrintDocument(),
                  preview As New PrintPreviewDialog()
                Using screen As Graphics = Graphics.FromImage(image)
                    screen.CopyFromScreen(theForm.Location, Point.Empty, theForm.Size)
                End Using
                document.DocumentName = theForm.Text
                document.DefaultPageSettings.Landscape = landscape
                AddHandler document.PrintPage,
                    Sub(sender As Object, e As PrintPageEventArgs)
                        Dim scale As Single = 1
                        If fitToPage Then scale = Math.Min(1, Math.Min(e.MarginBounds.Width / image.Width, e.MarginBounds.Height / image.Height))
                        e.Graphics.DrawImage(image, e.MarginBounds.Left, e.MarginBounds.Top, image.Width * scale, image.Height * scale)
                    End Sub
                preview.Document = document
                preview.ShowDialog(theForm)
            End Using
        End Sub

    End Class

End Namespace
