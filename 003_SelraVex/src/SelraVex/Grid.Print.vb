Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl

#Region "Printing"

    ''' <summary>Shows the print preview of the grid at 100%, from its first page.</summary>
    Public Sub PrintPreview()
        If Not PrinterFound() Then Exit Sub
        Using preview As New frmPrintPreview(Me)
            preview.PrintPreview(1, True)
            preview.ShowDialog()
        End Using
    End Sub

    ''' <summary>Prints every page to the printer named in PageSetup (the default printer when none is named).</summary>
    Public Sub Print()
        If Not PrinterFound() Then Exit Sub
        Using preview As New frmPrintPreview(Me)
            preview.Print(1, preview.PageCount, False, False)
        End Using
    End Sub

    ''' <summary>Shows the page-setup dialog; on OK its choices are in PageSetup.</summary>
    Public Function ShowPageSetupDialog() As DialogResult
        If Not PrinterFound() Then Return DialogResult.Cancel
        Using dialog As New frmPageSetup(PageSetup)
            Return dialog.ShowDialog()
        End Using
    End Function

    ''' <summary>
    ''' Writes the printed pages into a PDF file, one page image per page, titled with
    ''' PageSetup.DocumentName. An empty path asks for one.
    ''' </summary>
    Public Function ExportToPDF(ByVal path As String) As Boolean
        If Not PrinterFound() Then Return False
        path = AskFileName(path, True, 89, "pdf")
        If Len(path) = 0 Then Return False
        Dim data() As Byte = Nothing
        Dim pdf As New PdfExport.Writer.PdfDocument()
        Using preview As New frmPrintPreview(Me)
            For i As Integer = 0 To preview.PageCount - 1
                If Not preview.TryRenderPageData(i, data) Then
                    If i > 0 Then pdf.DeleteFile()
                    Return False
                End If
                ' The page size is known once the first page is rendered; it is in points (1/72 inch).
                If i = 0 Then
                    pdf.SetFilePath(path)
                    pdf.Title = PageSetup.DocumentName
                    pdf.SetPageCount(preview.PageCount)
                    pdf.SetImageWidth(preview._pageWidth)
                    pdf.SetImageHeight(preview._pageHeight)
                    pdf.SetPageWidth(preview._pageWidth * 72.0F / Rendering.GridHelpers.PixelsPerInchX)
                    pdf.SetPageHeight(preview._pageHeight * 72.0F / Rendering.GridHelpers.PixelsPerInchY)
                    If Not pdf.CreateFile() Then Return False
                End If
                pdf.WriteImage(i, data)
            Next
        End Using
        Return pdf.Save()
    End Function

    ''' <summary>Pages take their default paper from a printer: without one, the grid says so.</summary>
    Private Function PrinterFound() As Boolean
        Return Printing.PrinterSettings.InstalledPrinters.Count > 0 OrElse RefuseExport(6)
    End Function

#End Region

End Class
End Namespace
