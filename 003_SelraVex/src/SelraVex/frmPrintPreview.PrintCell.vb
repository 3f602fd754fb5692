' Works out how tall the report titles print and draws single grid cells and their border lines
' onto a device context for the print preview. LayoutReportTitles measures each title on the
' screen DC and stores the result as the title's print height. It also keeps two running sums: one
' over all titles and one over the titles that print on every page. MeasureTextHeight finds the
' wrapped height of text at a given width on a supplied DC. PrintCell maps a grid cell to a
' rectangle on the target DC, then either draws its contents or hands that rectangle to
' PrintCellBorders for one set of edges, chosen by the draw mode.
Option Strict Off
Option Explicit On

Namespace SelraVex
Partial Public Class frmPrintPreview
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Colour used for every border, gridline and diagonal stroke drawn by PrintCellBorders.
	''' </summary>
	Private _borderColor As Integer
	''' <summary>
	''' Sum of the print heights of all report titles, rebuilt from zero on each LayoutReportTitles
	''' call.
	''' </summary>
	Private _totalTitleHeight As Integer

    ''' <summary>
    ''' Fills in the print height of every report title and rebuilds both title-height totals.
    ''' Callers that read those totals need this to run first.
    ''' </summary>
    Private Sub LayoutReportTitles()
		Dim i As Integer
		Dim titleText As String
		Dim hFont As Integer
		Dim hOldFont As Integer
		Dim hDC As Integer

		' Both totals are reset so that calling this again after titles change does not add onto
		' old sums.
		_totalTitleHeight = 0
        _allPagesTitleHeight = 0

        '---------------------------------------------------------------------------------------------------------
        'calculate the height of every Title
        '---------------------------------------------------------------------------------------------------------
		'get the screen DC to measure the titles with
		hDC = NativeInterop.NativeMethods.GetDC(0)
		
		' The title collection is indexed from 1 to Count.
		For i = 1 To _grid.ReportTitles.Count()
			With _grid.ReportTitles.Item(i)
				' A height of zero means the title has no fixed height and must be measured. Any
				' other value is used as it stands.
				If .Height = 0 Then
					
					If Len(.ImageKey) = 0 Then
						
						'text or formula based title
						Dim titleRect As NativeInterop.NativeMethods.Rect
						
						' The text is measured after ampersand conversion, so it has the same form
						' it will have when drawn.
						titleText = PrnPrvConvertAmpersands(_grid.ReportTitles.Item(i).Text)
						' A zero rectangle lets DrawTextNative grow it to fit the text. Its Bottom
						' then holds the measured height.
						NativeInterop.NativeMethods.SetRect(titleRect, 0, 0, 0, 0)
						
                        'create the font
						hFont = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(_grid.ReportTitles.Item(i).Font.Size, Rendering.GridHelpers.PixelsPerInchY, 72), 0, 0, 0, Rendering.GridHelpers.ChooseInt(_grid.ReportTitles.Item(i).Font.Bold, 700, 400), CInt(_grid.ReportTitles.Item(i).Font.Italic), CInt(_grid.ReportTitles.Item(i).Font.Underline), CInt(_grid.ReportTitles.Item(i).Font.Strikeout), 1, 0, 0, Rendering.GridHelpers.ChooseInt(_firstPass, 0, 3), 48, _grid.ReportTitles.Item(i).Font.Name)

						' The previous font is kept so it can be selected back before the new font
						' is deleted. GDI will not delete a font that is still selected into a DC.
						hOldFont = NativeInterop.NativeMethods.SelectObject(hDC, hFont)
						
						' Text that contains the table string is measured with a different flag
						' set from plain text.
						If InStr(1, titleText, StringTable.GetString(8066), CompareMethod.Binary) > 0 Then
							Rendering.GridHelpers.DrawTextNative(hDC, titleText, -1, titleRect, 11264)
						Else
							Rendering.GridHelpers.DrawTextNative(hDC, titleText, -1, titleRect, 3104)
						End If

                        'unselect the hfont.
						NativeInterop.NativeMethods.SelectObject(hDC, hOldFont)
                        'delete the font
						NativeInterop.NativeMethods.DeleteObject(hFont)
						
						' The measured height gets 10% extra room. For example, a Bottom of 40
						' gives CInt(44.0) = 44.
						.SetPrintHeight(CInt(titleRect.Bottom * 1.1))
					Else
						'image based title
						Dim titleImage As Bitmap
						' Image titles take their height from the picture stored under the title's
						' image key in the grid's image collection.
						titleImage = _grid.Images.Item(_grid.ReportTitles.Item(i).ImageKey).Picture
						
						If titleImage Is Nothing Then
							' If no picture is found, the title prints with zero height and adds
							' nothing to either total.
							.SetPrintHeight(0)
						Else
							.SetPrintHeight(CInt(titleImage.Height * 1.1))
						End If
					End If
					
				Else
					.SetPrintHeight(_grid.ReportTitles.Item(i).Height)
				End If
				
                'keep the total current Title height
				_totalTitleHeight = _totalTitleHeight + _grid.ReportTitles.Item(i).GetPrintHeight()
				
                'keep the total Title height for all pages
				If _grid.ReportTitles.Item(i).PrintOnAllPages Then
					' Only titles marked to print on all pages add to this second total. All
					' titles, including these, add to _totalTitleHeight.
					_allPagesTitleHeight = _allPagesTitleHeight + _grid.ReportTitles.Item(i).GetPrintHeight()
				End If
				
			End With
		Next 
        'release the screen DC
		NativeInterop.NativeMethods.ReleaseDC(0, hDC)
	End Sub

    ''' <summary>
    ''' Returns the height text takes when wrapped to the given width on hDC, as an Object holding
    ''' the integer Bottom of the measured rectangle. The font size is multiplied by _baseZoom and
    ''' scaled with a capability read from hDC itself, not from the screen resolution used for
    ''' titles.
    ''' </summary>
    Private Function MeasureTextHeight(ByVal hDC As Integer, ByVal width As Integer, ByVal text As String, ByVal textFont As Font) As Object
        Dim hFont As Integer
        Dim drawFlags As Integer
        Dim hOldFont As Integer
        Dim textRect As NativeInterop.NativeMethods.Rect

        ' Empty text returns 0 at once, without creating a font or touching the DC.
        If Len(text) = 0 Then
            Return 0

        End If
        Dim displayText As String
        displayText = PrnPrvConvertAmpersands(text)

        'create the font
        hFont = Rendering.GridHelpers.CreateFont(-Rendering.GridHelpers.ScaleValue(textFont.Size * _baseZoom, NativeInterop.NativeMethods.GetDeviceCaps(hDC, 90), 72), 0, 0, 0, Rendering.GridHelpers.ChooseInt(textFont.Bold, 700, 400), CInt(textFont.Italic), CInt(textFont.Underline), CInt(textFont.Strikeout), 1, 0, 0, Rendering.GridHelpers.ChooseInt(_firstPass, 0, 3), 48, textFont.Name)

        hOldFont = NativeInterop.NativeMethods.SelectObject(hDC, hFont)

        ' The flag set depends on whether the text contains the table string.
        If InStr(1, displayText, StringTable.GetString(8072), CompareMethod.Binary) > 0 Then
            drawFlags = 76816
        Else
            drawFlags = 3104
        End If

        'text or formula based cell
        NativeInterop.NativeMethods.SetRect(textRect, 0, 0, width, 0)
        ' The rectangle's width is fixed and its height starts at 0, so the call fills in only the
        ' Bottom, which is the text height at that width.
        Rendering.GridHelpers.DrawTextNative(hDC, displayText, -1, textRect, drawFlags)

        ' The result is read before the font is released. The release steps do not change
        ' textRect.
        MeasureTextHeight = textRect.Bottom

        'unselect the hfont.
        NativeInterop.NativeMethods.SelectObject(hDC, hOldFont)
        'delete the font
        NativeInterop.NativeMethods.DeleteObject(hFont)
    End Function

    ''' <summary>
    ''' Processes one cell at the DC position originX+offsetX, originY+offsetY. drawMode 0 draws the
    ''' contents, 1 draws the top and bottom edges plus the diagonals, and 2 draws the left and
    ''' right edges. Any other mode draws nothing.
    ''' </summary>
    Private Sub PrintCell(ByVal hDC As Integer, ByVal row As Integer, ByVal col As Integer, ByVal offsetX As Single, ByVal offsetY As Single, ByVal originX As Integer, ByVal originY As Integer, Optional ByVal drawMode As Integer = 0)
        Dim cellRect As NativeInterop.NativeMethods.Rect
        Dim screenRect As NativeInterop.NativeMethods.Rect

        ' Cells that are not printable are skipped in every draw mode.
        If _grid.IsCellPrintable(row, col) = False Then
            Exit Sub
        End If

        'given a cell in the client area of the grid,
        'figure out its corresponding rectangle on the DC
        cellRect.Left = originX + offsetX
        ' The column width is scaled by _scaleX. For example, with originX 100, offsetX 50, width
        ' 80 and _scaleX 5, Left is 150 and Right is 150 + 400 = 550.
        cellRect.Right = originX + offsetX + (_grid.GetColumnWidth(col) * _scaleX)
        cellRect.Top = originY + offsetY
        cellRect.Bottom = originY + offsetY + (_grid.GetRowHeight(row) * _scaleY)

        'find out what the rectangle would be in the screen were it rendered on the screen
        '(as compared to on the printer)
        screenRect.Left = cellRect.Left / _scaleX * _baseZoom * 100 / Rendering.GridHelpers.PixelsPerInchX
        ' Each edge is divided by the print scale, then multiplied by _baseZoom*100 and divided by
        ' the screen resolution. For example, a Left of 150 with _scaleX 5, _baseZoom 1 and 96
        ' pixels per inch gives 30*100/96 = 31.25 before it is stored.
        screenRect.Right = cellRect.Right / _scaleX * _baseZoom * 100 / Rendering.GridHelpers.PixelsPerInchX
        screenRect.Top = cellRect.Top / _scaleY * _baseZoom * 100 / Rendering.GridHelpers.PixelsPerInchY
        screenRect.Bottom = cellRect.Bottom / _scaleY * _baseZoom * 100 / Rendering.GridHelpers.PixelsPerInchY

        Select Case drawMode
            Case 0
                ' Contents are drawn only when the cell has positive width and height, so hidden
                ' or zero-size rows and columns are skipped.
                If cellRect.Right > cellRect.Left Then
                    If cellRect.Bottom > cellRect.Top Then

                        ' In simple border mode, the printer rectangle is passed as both the cell
                        ' rectangle and the screen rectangle.
                        If _drawSimpleBorders = True Then
                            DrawCell(hDC, row, col, cellRect, cellRect)
                        Else
                            DrawCell(hDC, row, col, cellRect, screenRect)
                        End If

                    End If
                End If

            Case 1
                PrintCellBorders(hDC, _grid.Cell(row, col), cellRect, True)

            Case 2
                PrintCellBorders(hDC, _grid.Cell(row, col), cellRect, False)
        End Select
    End Sub

    ''' <summary>
    ''' Draws the border lines of one cell. When horizontalEdges is True it draws the top, bottom
    ''' and both diagonals; when False it draws the left and right edges. Style 1 is a thin line,
    ''' style 2 is thick, and style 3 is a one-unit line drawn with a different pen style argument.
    ''' </summary>
    Private Sub PrintCellBorders(ByVal hDC As Integer, ByVal targetCell As Cell, ByVal cellRect As NativeInterop.NativeMethods.Rect, Optional ByVal horizontalEdges As Boolean = True)
        Dim lineStyle As Integer
        Dim thickWidth As Integer
        Dim thinWidth As Integer

        ' Simple border mode uses fixed widths of 1 and 2 and ignores the page setup.
        If _drawSimpleBorders = True Then
            thinWidth = 1
            thickWidth = 2
        Else
            thinWidth = _grid.PageSetup.ThinBorderLineWidth
            thickWidth = _grid.PageSetup.ThickBorderLineWidth
            ' A page-setup width of 0 falls back to the horizontal print scale. For example,
            ' _scaleX 4.3 gives a thin width of CInt(4.3) = 4 and a thick width of CInt(8.6) = 9.
            If thinWidth = 0 Then
                thinWidth = CInt(_scaleX)
            End If
            If thickWidth = 0 Then
                thickWidth = CInt(2 * _scaleX)
            End If
        End If


        'top edge
        If horizontalEdges = True Then
            ' With cell border printing off, the style is forced to 0, so only gridlines can still
            ' draw this edge.
            If _grid.PageSetup.PrintCellBorders = True Then
                lineStyle = targetCell.Border(EdgeEnum.Top)
            Else
                lineStyle = 0
            End If

            ' Gridlines draw a thin line on every top edge whatever the style. A style 2 or 3
            ' border is then drawn over that thin line.
            If lineStyle = 1 OrElse _grid.PageSetup.PrintGridLines = True Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Right, cellRect.Top, _borderColor, thinWidth, 0, True)
            End If

            If lineStyle = 2 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Right, cellRect.Top, _borderColor, thickWidth, 0, True)
            ElseIf lineStyle = 3 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Right, cellRect.Top, _borderColor, 1, 2, True)
            End If

            'bottom edge
            If _grid.PageSetup.PrintCellBorders = True Then
                lineStyle = targetCell.Border(EdgeEnum.Bottom)
            Else
                lineStyle = 0
            End If

            If lineStyle = 1 OrElse _grid.PageSetup.PrintGridLines = True Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Bottom, _borderColor, thinWidth, 0, True)
            End If

            If lineStyle = 2 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Bottom, _borderColor, thickWidth, 0, True)
            ElseIf lineStyle = 3 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Bottom, _borderColor, 1, 2, True)
            End If

            'Diagonal Up
            If _grid.PageSetup.PrintCellBorders = True Then
                ' The diagonals ignore the gridline setting and draw only from the cell's own
                ' border style.
                lineStyle = targetCell.Border(EdgeEnum.DiagonalUp)
            Else
                lineStyle = 0
            End If

            If lineStyle = 1 Then
                ' Diagonal up runs from the bottom-left corner to the top-right corner.
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Top, _borderColor, thinWidth, 0, True)
            End If

            If lineStyle = 2 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Top, _borderColor, thickWidth, 0, True)
            ElseIf lineStyle = 3 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Bottom, cellRect.Right, cellRect.Top, _borderColor, 1, 2, True)
            End If

            'Diagonal Down
            If _grid.PageSetup.PrintCellBorders = True Then
                lineStyle = targetCell.Border(EdgeEnum.DiagonalDown)
            Else
                lineStyle = 0
            End If

            If lineStyle = 1 Then
                ' Diagonal down runs from the top-left corner to the bottom-right corner.
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Right, cellRect.Bottom, _borderColor, thinWidth, 0, True)
            End If

            If lineStyle = 2 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Right, cellRect.Bottom, _borderColor, thickWidth, 0, True)
            ElseIf lineStyle = 3 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Right, cellRect.Bottom, _borderColor, 1, 2, True)
            End If
        Else
            If _grid.PageSetup.PrintCellBorders = True Then
                lineStyle = targetCell.Border(EdgeEnum.Left)
            Else
                lineStyle = 0
            End If

            ' The vertical edges follow the same rule as the horizontal ones: style 1 or gridlines
            ' give a thin line, and styles 2 and 3 are drawn on top.
            If lineStyle = 1 OrElse _grid.PageSetup.PrintGridLines = True Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Left, cellRect.Bottom, _borderColor, thinWidth, 0, True)
            End If

            If lineStyle = 2 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Left, cellRect.Bottom, _borderColor, thickWidth, 0, True)
            ElseIf lineStyle = 3 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Left, cellRect.Top, cellRect.Left, cellRect.Bottom, _borderColor, 1, 2, True)
            End If

            If _grid.PageSetup.PrintCellBorders = True Then
                lineStyle = targetCell.Border(EdgeEnum.Right)
            Else
                lineStyle = 0
            End If

            If lineStyle = 1 OrElse _grid.PageSetup.PrintGridLines = True Then
                ' The right edge runs one unit past cellRect.Bottom, unlike the left edge, which
                ' stops at Bottom.
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Right, cellRect.Top, cellRect.Right, cellRect.Bottom + 1, _borderColor, thinWidth, 0, True)
            End If

            If lineStyle = 2 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Right, cellRect.Top, cellRect.Right, cellRect.Bottom + 1, _borderColor, thickWidth, 0, True)
            ElseIf lineStyle = 3 Then
                Rendering.GridHelpers.DrawLine(hDC, cellRect.Right, cellRect.Top, cellRect.Right, cellRect.Bottom + 1, _borderColor, 1, 2, True)
            End If
        End If
    End Sub
End Class
End Namespace
