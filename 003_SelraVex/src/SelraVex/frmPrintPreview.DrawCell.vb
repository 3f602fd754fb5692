' Paints a single grid cell onto a printing device context for the print preview, working from the
' grid's per-cell and per-column settings. DrawCell first fills the cell background, unless
' black-and-white printing is set. It then gives an owner-draw handler the chance to take over the
' cell. After that it sends the cell down exactly one rendering path: a chart, a stored image, a
' check box picture, a QR code, a linear barcode, or formatted text. Coordinates come in device
' units, and the form's _scaleX, _scaleY and _baseZoom factors convert grid sizes to those units.
' Every GDI font it creates is selected only for the drawing call and is then deselected and
' deleted.
Imports NativeInterop
Imports Rendering
Imports BarcodeEncoding
Imports BarcodeRendering
Imports BarcodeModel

Namespace SelraVex

Partial Public Class frmPrintPreview
    Inherits Form

    ''' <summary>
    ''' tCellRect is the area that is filled and drawn into, and it is also the rectangle that gets
    ''' inset before text is drawn. tOuterRect is passed unchanged to owner-draw handlers and to
    ''' rotated text. Cells at or beyond FixedRows and FixedCols take the content paths. All other
    ''' cells, including fixed columns of body rows, take the simpler text-only path at the end.
    ''' </summary>
    Private Sub DrawCell(ByVal lDC As Integer, ByVal tRow As Integer, ByVal tCol As Integer, ByVal tCellRect As NativeMethods.Rect, ByVal tOuterRect As NativeMethods.Rect)

        ' Set only when a CenterCenter image is too large for the cell and has been fitted with
        ' its aspect ratio kept; in that case the alignment-based placement below is skipped.
        Dim bHasImage As Boolean
        Dim bCheckRet As Boolean
        ' The lImageBackground values form the destination rectangle in device coordinates inside
        ' the cell; the lImageForeground values below form the source rectangle in the bitmap's
        ' own pixels, so cropping is done by shrinking or offsetting the source.
        Dim lImageBackgroundHeight As Integer
        Dim lImageBackgroundX As Integer
        Dim lImageBackgroundY As Integer
        Dim lImageBackgroundWidth As Integer
        Dim lBarcodeAlign As Integer
        Dim lImageForegroundHeight As Integer
        Dim lImageForegroundX As Integer
        Dim lImageForegroundY As Integer
        Dim lImageForegroundWidth As Integer
        Dim lLeftPos As Integer
        Dim lTopPos As Integer

#If Not NetCF Then
        ' From here on, a runtime error moves execution on to the next statement instead of
        ' aborting the cell, and the error is cleared at the end of the method; GDI handles
        ' created before a failing step may therefore still be released by the lines that follow.
        On Error Resume Next
#End If

        Dim bWrap As Boolean
        Dim iMaskType As Byte
        Dim eCellType As Byte
        Dim fImageRatio As Double
        Dim lFontHandle As Integer
        Dim lOldFont As Integer
        Dim lImageHeight As Integer
        Dim lImageWidth As Integer
        Dim tImage As Bitmap
        ' Built from a base value chosen by word wrap, then ORed with a horizontal part (0, 1 or
        ' 2) and a vertical part (0, 4 or 8) taken from the alignment.
        Dim lTextFormat As Integer
        Dim lBackColor As Integer
        Dim lHInner As Integer
        Dim lWInner As Integer

        ' Inner width and height of the drawing area, in device units; the image placement below
        ' measures everything against these.
        lWInner = tCellRect.Right - tCellRect.Left
        lHInner = tCellRect.Bottom - tCellRect.Top

        ' In black-and-white mode the background is left unpainted, so colored cell fills never
        ' reach the page.
        If _grid.PageSetup.BlackAndWhite = False Then
            lBackColor = ToPrintColor(_grid.ReadBackColor(tRow, tCol), ColorMode.BackColor)
            GridHelpers.FillRectangleByRect(lDC, tCellRect.Left, tCellRect.Top, lWInner, lHInner, lBackColor)
        End If

        Dim lOldTextColor As Integer
        Dim strTempValue As String
        Dim strFmt As String
        Dim bHandled As Boolean
        Dim oOwnerDrawCellEventArgs As Grid.OwnerDrawCellEventArgs
        Dim lQRCodeWidth As Integer
        Dim lModuleSize As Integer
        Dim tBarcode As EncodedBarcode
        Dim iCellBarcodeType As Byte
        Dim lForeColor As Integer

        ' The background has already been filled at this point, so an owner-draw handler draws on
        ' top of it; the event receives the outer rectangle rather than the cell rectangle.
        If _grid.DrawMode = DrawModeEnum.OwnerDraw Then
            oOwnerDrawCellEventArgs = New Grid.OwnerDrawCellEventArgs(tRow, tCol, _printGraphics, New IntPtr(lDC), New System.Drawing.Rectangle(tOuterRect.Left, tOuterRect.Top, tOuterRect.Right - tOuterRect.Left, tOuterRect.Bottom - tOuterRect.Top), False)
            _grid.RaiseOwnerDrawCell(oOwnerDrawCellEventArgs)
            bHandled = oOwnerDrawCellEventArgs.Handled
            oOwnerDrawCellEventArgs = Nothing
            ' A handler that sets Handled suppresses all built-in drawing for this cell, including
            ' charts, images and text.
            If bHandled Then
                Exit Sub
            End If
        End If


        ' Only cells outside the fixed rows and fixed columns can hold charts, images, check boxes
        ' or barcodes; fixed cells fall to the Else branch, which draws plain text only.
        If tRow >= _grid.FixedRows AndAlso tCol >= _grid.FixedCols Then
            If _grid.IsChartCell(tRow, tCol) Then

                ' A fresh Chart is configured from the cell's stored chart settings and drawn
                ' straight onto the device context; none of the cell's chart object is passed
                ' through, only copied values.
                Dim tChart As Chart = New Chart

                With tChart
                    .BlackAndWhite = _grid.PageSetup.BlackAndWhite
                    .Font = _grid.ReadFont(tRow, tCol)
                    ' The cell font is replaced with a copy sized by _baseZoom, so a 10 pt font at
                    ' zoom 1.5 draws at 15 pt; this copy is disposed after DrawChart.
                    Dim tScaledFont As System.Drawing.Font = New System.Drawing.Font(.Font.FontFamily, .Font.Size * _baseZoom, .Font.Style)
                    .Font = tScaledFont


                    ' Each property is read through a new _grid.Chart(tRow, tCol) lookup, so these
                    ' copies depend on that lookup returning the same settings for every call.
                    .ChartType = _grid.Chart(tRow, tCol).ChartType
                    .PlotBy = _grid.Chart(tRow, tCol).PlotBy
                    .DisplayAxes = _grid.Chart(tRow, tCol).DisplayAxes
                    .DisplayAxesLabels = _grid.Chart(tRow, tCol).DisplayAxesLabels
                    .DisplayGridLines = _grid.Chart(tRow, tCol).DisplayGridLines
                    .DisplayLegend = _grid.Chart(tRow, tCol).DisplayLegend
                    .DisplayDataLabels = _grid.Chart(tRow, tCol).DisplayDataLabels
                    .DisplayCategoryName = _grid.Chart(tRow, tCol).DisplayCategoryName
                    .HideDecimalAxisLabel = _grid.Chart(tRow, tCol).HideDecimalAxisLabel
                    .HideSmallPercentage = _grid.Chart(tRow, tCol).HideSmallPercentage
                    .ScaleFont = _grid.Chart(tRow, tCol).ScaleFont


                    ' The chart's data range is given as grid coordinates; LoadChartData further
                    ' down reads the actual values for that range from the grid.
                    .SetDataSource(_grid.Chart(tRow, tCol).FirstRow, _grid.Chart(tRow, tCol).FirstCol, _grid.Chart(tRow, tCol).LastRow, _grid.Chart(tRow, tCol).LastCol)
                    ' The chart occupies the whole cell rectangle, with width and height derived
                    ' from its edges.
                    .SetChartRect(tCellRect.Left, tCellRect.Top, tCellRect.Right - tCellRect.Left, tCellRect.Bottom - tCellRect.Top)

                    .LineWidth = _grid.Chart(tRow, tCol).LineWidth
                    .XAxisLabelAngle = _grid.Chart(tRow, tCol).XAxisLabelAngle

                    .YMin = _grid.Chart(tRow, tCol).YMin

                    ' Print mode and the form's X and Y scale factors are set before the colors
                    ' and data, so the chart is prepared completely before DrawChart runs.
                    .SetPrintMode(True)
                    .SetScaleX(Me._scaleX)
                    .SetScaleY(Me._scaleY)


                    ' In black-and-white mode the axes, grid lines, wall and every series color
                    ' pass through ToGrayscale; otherwise they are copied unchanged.
                    If _grid.PageSetup.BlackAndWhite Then
                        .AxesColor = ToGrayscale(_grid.Chart(tRow, tCol).AxesColor)
                        .GridLinesColor = ToGrayscale(_grid.Chart(tRow, tCol).GridLinesColor)
                        .WallColor = ToGrayscale(_grid.Chart(tRow, tCol).WallColor)

                        ' Series colors are matched by key, so each series on the printed chart
                        ' keeps the color assigned to that key on the cell's chart.
                        For i As Integer = 0 To _grid.Chart(tRow, tCol).GetSeriesCount() - 1

                            .SetSeriesColor(_grid.Chart(tRow, tCol).GetSeriesKeyAt(i), ToGrayscale(_grid.Chart(tRow, tCol).GetSeriesColorAt(i)))

                        Next

                    Else

                        .AxesColor = _grid.Chart(tRow, tCol).AxesColor
                        .GridLinesColor = _grid.Chart(tRow, tCol).GridLinesColor
                        .WallColor = _grid.Chart(tRow, tCol).WallColor

                        For i As Integer = 0 To _grid.Chart(tRow, tCol).GetSeriesCount() - 1

                            .SetSeriesColor(_grid.Chart(tRow, tCol).GetSeriesKeyAt(i), _grid.Chart(tRow, tCol).GetSeriesColorAt(i))

                        Next

                    End If

                    ' Data must be loaded after the data source range has been set and before
                    ' drawing, because DrawChart renders from the loaded data.
                    _grid.LoadChartData(tChart)
                    .DrawChart(lDC)
                    ' The scaled font is disposed only after DrawChart has used it; disposing it
                    ' earlier would leave the chart without a valid font.
                    tScaledFont.Dispose()


                End With

                tChart = Nothing

            ElseIf _grid.HasCellImage(tRow, tCol) Then

                ' An image cell looks up its picture by the cell's ImageKey; if the picture is
                ' Nothing, nothing is drawn and the cell shows only its background.
                tImage = _grid.Images.Item(_grid.Cell(tRow, tCol).ImageKey).Picture
                If tImage IsNot Nothing Then
                    lImageWidth = tImage.Width
                    lImageHeight = tImage.Height

                    ' Only CenterCenter images get aspect-preserving shrink-to-fit; every other
                    ' alignment crops an oversized image instead.
                    If _grid.Cell(tRow, tCol).Alignment = AlignmentEnum.CenterCenter Then
                        ' The image's pixel size is compared with the cell size divided by the
                        ' scale, which amounts to testing whether the image at print scale would
                        ' overflow the cell in either direction.
                        If lImageWidth > lWInner / Me._scaleX OrElse lImageHeight > lHInner / Me._scaleY Then

                            bHasImage = True

                            ' The fit is limited by whichever axis overflows more. Example: a
                            ' 200x100 cell with scale 1 and a 400x100 image gives 400/200 = 2
                            ' against 100/100 = 1. The width limits the fit, fImageRatio = 0.5,
                            ' the drawn height is 50, and Y = Top + (100 - 50)/2 = Top + 25.
                            If lImageWidth / lWInner > lImageHeight / lHInner Then

                                lImageBackgroundX = tCellRect.Left
                                lImageBackgroundWidth = lWInner
                                lImageForegroundX = 0
                                lImageForegroundWidth = lImageWidth

                                ' The whole source image is used, and the ratio maps its width
                                ' exactly onto the cell width; the height is scaled by the same
                                ' ratio so the picture is not distorted.
                                fImageRatio = lWInner / lImageWidth

                                ' Vertical centering: half of the unused height is placed above
                                ' the image.
                                lImageBackgroundY = CInt(tCellRect.Top + (lHInner - lImageHeight * fImageRatio) / 2)
                                lImageBackgroundHeight = CInt(lImageHeight * fImageRatio)
                                lImageForegroundY = 0
                                lImageForegroundHeight = lImageHeight
                            Else

                                ' Height-limited case: the image fills the cell height, and its
                                ' scaled width is centered horizontally with the same ratio.
                                lImageBackgroundY = tCellRect.Top
                                lImageBackgroundHeight = tCellRect.Bottom - tCellRect.Top
                                lImageForegroundY = 0
                                lImageForegroundHeight = lImageHeight

                                fImageRatio = lHInner / lImageHeight

                                ' Example: a 100x200 cell and a 100x400 image give a ratio of 0.5
                                ' and a drawn width of 50, so X = Left + (100 - 50)/2 = Left + 25.
                                lImageBackgroundX = CInt(tCellRect.Left + (lWInner - lImageWidth * fImageRatio) / 2)
                                lImageBackgroundWidth = CInt(lImageWidth * fImageRatio)
                                lImageForegroundX = 0
                                lImageForegroundWidth = lImageWidth
                            End If
                        End If
                    End If

                    ' Horizontal and vertical placement are decided separately, first from the
                    ' left/center/right part of the alignment and then from its top/center/bottom
                    ' part.
                    If bHasImage = False Then
                        Select Case _grid.Cell(tRow, tCol).Alignment

                            Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom
                                ' General horizontal alignment stretches the whole source width
                                ' across the whole cell width, without regard to aspect ratio or
                                ' scale.
                                lImageBackgroundX = tCellRect.Left
                                lImageBackgroundWidth = lWInner
                                lImageForegroundX = 0
                                lImageForegroundWidth = lImageWidth

                            Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                                lImageBackgroundX = tCellRect.Left
                                lImageForegroundX = 0
                                ' Left alignment: when the scaled image is wider than the cell,
                                ' only its leftmost lWInner / _scaleX pixels are drawn; otherwise
                                ' it is drawn at its scaled width from the left edge.
                                If lImageWidth * Me._scaleX > lWInner Then
                                    lImageBackgroundWidth = lWInner
                                    lImageForegroundWidth = CInt(lWInner / Me._scaleX)

                                Else
                                    lImageBackgroundWidth = CInt(lImageWidth * Me._scaleX)
                                    lImageForegroundWidth = lImageWidth
                                End If

                            Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                                ' Center alignment with overflow crops equally from both sides.
                                ' Example: a 300 px image in a cell 200 wide at scale 1 gives
                                ' source X = (300 - 200)/2 = 50 and source width 200.
                                If lImageWidth * Me._scaleX > lWInner Then
                                    lImageBackgroundX = tCellRect.Left
                                    lImageBackgroundWidth = lWInner
                                    lImageForegroundX = CInt((lImageWidth - lWInner / Me._scaleX) / 2)
                                    lImageForegroundWidth = CInt(lWInner / Me._scaleX)

                                Else
                                    ' When the scaled image fits, it keeps its scaled width and
                                    ' half of the spare width goes to the left of it.
                                    lImageBackgroundX = CInt(tCellRect.Left + (lWInner - lImageWidth * Me._scaleX) / 2)
                                    lImageBackgroundWidth = CInt(lImageWidth * Me._scaleX)
                                    lImageForegroundX = 0
                                    lImageForegroundWidth = lImageWidth
                                End If

                            Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                                ' Right alignment crops from the left so the image's right edge
                                ' stays visible; with the numbers above, source X = 300 - 200 =
                                ' 100.
                                If lImageWidth * Me._scaleX > lWInner Then

                                    lImageBackgroundX = tCellRect.Left
                                    lImageBackgroundWidth = lWInner
                                    lImageForegroundX = CInt(lImageWidth - lWInner / Me._scaleX)
                                    lImageForegroundWidth = CInt(lWInner / Me._scaleX)

                                Else

                                    ' When it fits, the image ends at the cell's right edge.
                                    lImageBackgroundX = CInt(tCellRect.Right - lImageWidth * Me._scaleX)
                                    lImageBackgroundWidth = CInt(lImageWidth * Me._scaleX)
                                    lImageForegroundX = 0
                                    lImageForegroundWidth = lImageWidth
                                End If
                        End Select

                        ' The vertical rules mirror the horizontal ones, using lHInner and
                        ' _scaleY.
                        Select Case _grid.Cell(tRow, tCol).Alignment

                            ' General vertical alignment stretches the full source height across
                            ' the full cell height.
                            Case AlignmentEnum.GeneralGeneral, AlignmentEnum.LeftGeneral, AlignmentEnum.CenterGeneral, AlignmentEnum.RightGeneral
                                lImageBackgroundY = tCellRect.Top
                                lImageBackgroundHeight = lHInner
                                lImageForegroundY = 0
                                lImageForegroundHeight = lImageHeight

                            Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop
                                lImageBackgroundY = tCellRect.Top
                                lImageForegroundY = 0
                                ' Top alignment keeps the topmost lHInner / _scaleY pixel rows
                                ' when the image is too tall.
                                If lImageHeight * Me._scaleY > lHInner Then
                                    lImageBackgroundHeight = lHInner
                                    lImageForegroundHeight = CInt(lHInner / Me._scaleY)

                                Else
                                    lImageBackgroundHeight = CInt(lImageHeight * Me._scaleY)
                                    lImageForegroundHeight = lImageHeight
                                End If

                            Case AlignmentEnum.GeneralCenter, AlignmentEnum.LeftCenter, AlignmentEnum.CenterCenter, AlignmentEnum.RightCenter
                                ' Center alignment crops equally from top and bottom when too
                                ' tall, and otherwise centers the image at its scaled height.
                                If lImageHeight * Me._scaleY > lHInner Then
                                    lImageBackgroundY = tCellRect.Top
                                    lImageBackgroundHeight = lHInner
                                    lImageForegroundY = CInt((lImageHeight - lHInner / Me._scaleY) / 2)
                                    lImageForegroundHeight = CInt(lHInner / Me._scaleY)

                                Else
                                    lImageBackgroundY = CInt(tCellRect.Top + (lHInner - lImageHeight * Me._scaleY) / 2)
                                    lImageBackgroundHeight = CInt(lImageHeight * Me._scaleY)
                                    lImageForegroundY = 0
                                    lImageForegroundHeight = lImageHeight
                                End If

                            Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom
                                ' Bottom alignment keeps the lowest rows when too tall, and
                                ' otherwise ends the image at the cell's bottom edge.
                                If lImageHeight * Me._scaleY > lHInner Then
                                    lImageBackgroundY = tCellRect.Top
                                    lImageBackgroundHeight = lHInner
                                    lImageForegroundY = CInt(lImageHeight - lHInner / Me._scaleY)
                                    lImageForegroundHeight = CInt(lHInner / Me._scaleY)

                                Else
                                    lImageBackgroundY = CInt(tCellRect.Bottom - lImageHeight * Me._scaleY)
                                    lImageBackgroundHeight = CInt(lImageHeight * Me._scaleY)
                                    lImageForegroundY = 0
                                    lImageForegroundHeight = lImageHeight
                                End If

                        End Select
                    End If

                    ' Both helpers take the destination rectangle, then the bitmap, then the
                    ' source rectangle, then a raster operation code; only the grayscale
                    ' conversion differs between the two calls.
                    If _grid.PageSetup.BlackAndWhite Then
                        GridHelpers.ConvertBitmapToGrayscale(lDC, lImageBackgroundX, lImageBackgroundY, lImageBackgroundWidth, lImageBackgroundHeight, tImage, lImageForegroundX, lImageForegroundY, lImageForegroundWidth, lImageForegroundHeight, &HCC0020L)

                    Else
                        GridHelpers.DrawBitmapStretched(lDC, lImageBackgroundX, lImageBackgroundY, lImageBackgroundWidth, lImageBackgroundHeight, tImage, lImageForegroundX, lImageForegroundY, lImageForegroundWidth, lImageForegroundHeight, &HCC0020L)
                    End If
                End If

            Else
                ' A cell type of DefaultType defers to the column's cell type; the resolved type
                ' chooses the check box, QR code, barcode or text path.
                eCellType = CByte(_grid.Cell(tRow, tCol).CellType)
                If eCellType = CellTypeEnum.DefaultType Then
                    eCellType = CByte(_grid.Column(tCol).CellType)

                End If

                ' Formatting below starts from DisplayText, and on some paths Format reapplies the
                ' column format string to it.
                strTempValue = _grid.Cell(tRow, tCol).DisplayText

                ' Check box cells always end the method here, so no text is ever printed for them.
                If eCellType = CellTypeEnum.CheckBox Then
                    ' The first table string must match exactly, while the second is compared
                    ' against the lowercased value; any other value, including empty, is drawn as
                    ' unchecked.
                    If strTempValue = StringTable.GetString(8078) OrElse LCase(strTempValue) = StringTable.GetString(8084) Then
                        ' Without a configured CheckedImage, the picture of a grid-owned picture
                        ' box is used as the default.
                        If _grid.CheckedImage Is Nothing Then
                            tImage = DirectCast(_grid.GetLeftPictureBox().Image, Bitmap)
                        Else
                            tImage = _grid.CheckedImage
                        End If

                        If _grid.PageSetup.BlackAndWhite Then
                            ' The image is drawn at its size times the scale factors and centered
                            ' in the cell; Int rounds the centered position down before it is
                            ' converted to Long.
                            GridHelpers.ConvertBitmapToGrayscale(lDC, CLng(Int(tCellRect.Left + (tCellRect.Right - tCellRect.Left - tImage.Width * Me._scaleX) / 2)), CLng(Int(tCellRect.Top + (tCellRect.Bottom - tCellRect.Top - tImage.Height * Me._scaleY) / 2)), CLng(tImage.Width * Me._scaleX), CLng(tImage.Height * Me._scaleY), tImage, 0L, 0L, tImage.Width, tImage.Height, &H8800C6L)
                        Else
                            GridHelpers.DrawBitmapStretched(lDC, CLng(Int(tCellRect.Left + (tCellRect.Right - tCellRect.Left - tImage.Width * Me._scaleX) / 2)), CLng(Int(tCellRect.Top + (tCellRect.Bottom - tCellRect.Top - tImage.Height * Me._scaleY) / 2)), CLng(tImage.Width * Me._scaleX), CLng(tImage.Height * Me._scaleY), tImage, 0L, 0L, tImage.Width, tImage.Height, &H8800C6L)
                        End If
                        Exit Sub
                    Else
                        ' Unchecked values use UncheckedImage, or the picture of another
                        ' grid-owned picture box when that is not set.
                        If _grid.UncheckedImage Is Nothing Then
                            tImage = CType(_grid.GetFooterPictureBox().Image, Bitmap)
                        Else
                            tImage = _grid.UncheckedImage
                        End If

                        If _grid.PageSetup.BlackAndWhite Then
                            GridHelpers.ConvertBitmapToGrayscale(lDC, CLng(Int(tCellRect.Left + (tCellRect.Right - tCellRect.Left - tImage.Width * Me._scaleX) / 2)), CLng(Int(tCellRect.Top + (tCellRect.Bottom - tCellRect.Top - tImage.Height * Me._scaleY) / 2)), CLng(tImage.Width * Me._scaleX), CLng(tImage.Height * Me._scaleY), tImage, 0L, 0L, tImage.Width, tImage.Height, &H8800C6L)
                        Else
                            GridHelpers.DrawBitmapStretched(lDC, CLng(Int(tCellRect.Left + (tCellRect.Right - tCellRect.Left - tImage.Width * Me._scaleX) / 2)), CLng(Int(tCellRect.Top + (tCellRect.Bottom - tCellRect.Top - tImage.Height * Me._scaleY) / 2)), CLng(tImage.Width * Me._scaleX), CLng(tImage.Height * Me._scaleY), tImage, 0L, 0L, tImage.Width, tImage.Height, &H8800C6L)
                        End If
                        Exit Sub
                    End If
                ElseIf eCellType = CellTypeEnum.QRCode Then
                    ' Empty QR code cells draw nothing; either way the method exits at the End If
                    ' below, so no text is printed.
                    If Len(strTempValue) > 0 Then
                        ' The cell text is encoded using the grid-wide correction level, and the
                        ' returned object supplies both the module count and the drawing data.
                        tBarcode = BarcodeEncoder.Encode(strTempValue, _grid.CorrectionLevel)
                        ' Module size is converted to device units with _scaleX only, and the same
                        ' value is used for height, which keeps the code square.
                        lModuleSize = CInt(_grid.QRCodeModuleSize * Me._scaleX)
                        ' Example: a module size of 3 and _scaleX of 2 give a 6-unit module; with
                        ' 25 modules per side, the code is 150 units wide and tall.
                        lQRCodeWidth = tBarcode.GetModuleCount() * lModuleSize
                        ' General cell alignment defers to the column alignment; left and right
                        ' placement leave a one-module margin from the cell edge.
                        Select Case _grid.Cell(tRow, tCol).Alignment
                            Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom
                                ' For QR codes a General column alignment centers the code
                                ' horizontally.
                                Select Case _grid.Column(tCol).Alignment
                                    Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom :
                                        lLeftPos = tCellRect.Left + lModuleSize
                                    Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom, AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom :
                                        ' Example: Left 100 and Right 400 with a 150-wide code
                                        ' gives 100 + (300 - 150)/2 = 175.
                                        lLeftPos = CInt(tCellRect.Left + (tCellRect.Right - tCellRect.Left - lQRCodeWidth) / 2)
                                    Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom :
                                        lLeftPos = tCellRect.Right - lQRCodeWidth - lModuleSize
                                End Select
                            Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom :
                                lLeftPos = tCellRect.Left + lModuleSize
                            Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom :
                                lLeftPos = CInt(tCellRect.Left + (tCellRect.Right - tCellRect.Left - lQRCodeWidth) / 2)
                            Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom :
                                lLeftPos = tCellRect.Right - lQRCodeWidth - lModuleSize
                        End Select
                        ' Vertical placement uses lQRCodeWidth as the height as well, because the
                        ' code is square; a General column alignment centers it vertically.
                        Select Case _grid.Cell(tRow, tCol).Alignment
                            Case AlignmentEnum.GeneralGeneral, AlignmentEnum.LeftGeneral, AlignmentEnum.CenterGeneral, AlignmentEnum.RightGeneral :
                                Select Case _grid.Column(tCol).Alignment
                                    Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop :
                                        lTopPos = tCellRect.Top + lModuleSize
                                    Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralCenter, AlignmentEnum.LeftGeneral, AlignmentEnum.LeftCenter, AlignmentEnum.CenterGeneral, AlignmentEnum.CenterCenter, AlignmentEnum.RightGeneral, AlignmentEnum.RightCenter :
                                        lTopPos = CInt(tCellRect.Top + (tCellRect.Bottom - tCellRect.Top - lQRCodeWidth) / 2)
                                    Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom :
                                        lTopPos = tCellRect.Bottom - lQRCodeWidth - lModuleSize
                                End Select
                            Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop :
                                lTopPos = tCellRect.Top + lModuleSize
                            Case AlignmentEnum.GeneralCenter, AlignmentEnum.LeftCenter, AlignmentEnum.CenterCenter, AlignmentEnum.RightCenter :
                                lTopPos = CInt(tCellRect.Top + (tCellRect.Bottom - tCellRect.Top - lQRCodeWidth) / 2)
                            Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom :
                                lTopPos = tCellRect.Bottom - lQRCodeWidth - lModuleSize
                        End Select
                        ' The foreground color passes through ToPrintColor, the same conversion
                        ' used for text, so black-and-white printing affects QR codes as it does
                        ' text.
                        BarcodeEncoder.Draw(lDC, lLeftPos, lTopPos, tBarcode, lModuleSize, ToPrintColor(_grid.Cell(tRow, tCol).ForeColor, ColorMode.ForeColor))
                        tBarcode = Nothing
                    End If
                    Exit Sub
                ElseIf eCellType = CellTypeEnum.BarCode Then

                    ' Barcode alignment is reduced to 1 (left), 2 (center) or 3 (right) for the
                    ' renderer; General defers to the column, and a General column counts as left.
                    Select Case _grid.Cell(tRow, tCol).Alignment
                        Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom
                            Select Case _grid.Column(tCol).Alignment
                                Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom, AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                                    lBarcodeAlign = 1
                                Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                                    lBarcodeAlign = 2
                                Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                                    lBarcodeAlign = 3
                            End Select
                        Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                            lBarcodeAlign = 1
                        Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                            lBarcodeAlign = 2
                        Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                            lBarcodeAlign = 3
                    End Select

                    ' DefaultType at cell level defers to the column; if the column is also
                    ' DefaultType, the Select below draws Code 39.
                    iCellBarcodeType = CByte(_grid.Cell(tRow, tCol).BarcodeType)
                    If iCellBarcodeType = BarcodeTypeEnum.DefaultType Then
                        iCellBarcodeType = CByte(_grid.Column(tCol).BarcodeType)
                    End If
                    ' The cell font is created as a GDI font and selected into the device context
                    ' before the renderer runs, so any human-readable text drawn under the bars
                    ' uses it.
                    Dim tfontFB As Font = _grid.Cell(tRow, tCol).Font
                    ' The height is negative and is derived from the zoomed point size, scaled by
                    ' a device capability read from lDC over 72. Bold selects between two weight
                    ' values. _firstPass selects one of two values for another font parameter.
                    lFontHandle = GridHelpers.CreateFont(-GridHelpers.ScaleValue(tfontFB.Size * Me._baseZoom, NativeMethods.GetDeviceCaps(lDC, 90), 72.0!), 0, 0, 0, GridHelpers.ChooseInt(tfontFB.Bold, 700, 400), CInt(tfontFB.Italic), CInt(GridHelpers.ChooseBool(eCellType = CellTypeEnum.HyperLink, True, tfontFB.Underline)), CInt(tfontFB.Strikeout), 1, 0, 0, GridHelpers.ChooseInt(_firstPass, 0, 3), 48, tfontFB.Name)
                    tfontFB = Nothing
                    ' The previously selected font is kept so that it can be restored before the
                    ' new handle is deleted.
                    lOldFont = NativeMethods.SelectObject(lDC, lFontHandle)

                    lForeColor = ToPrintColor(_grid.Cell(tRow, tCol).ForeColor, ColorMode.ForeColor)

                    ' Each renderer receives the cell rectangle inset by 2 units scaled on every
                    ' side, so a 100-unit-wide cell at scale 1 leaves 96 units for the bars.
                    Select Case iCellBarcodeType
                        Case BarcodeTypeEnum.DefaultType, BarcodeTypeEnum.CODE39
                            bCheckRet = BarcodeRenderer.DrawCode39(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                        Case BarcodeTypeEnum.CODE128A
                            ' The Code 128 variants share one renderer and differ only in the
                            ' integer passed after the rectangle: 1, 2, 3 or 4.
                            bCheckRet = BarcodeRenderer.DrawCode128(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), 1, strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                        Case BarcodeTypeEnum.CODE128B
                            bCheckRet = BarcodeRenderer.DrawCode128(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), 2, strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                        Case BarcodeTypeEnum.CODE128C
                            bCheckRet = BarcodeRenderer.DrawCode128(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), 3, strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                        Case BarcodeTypeEnum.EAN128
                            bCheckRet = BarcodeRenderer.DrawCode128(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), 4, strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                        Case BarcodeTypeEnum.EAN13
                            bCheckRet = BarcodeRenderer.DrawEan13(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                        Case BarcodeTypeEnum.Interleaved2of5
                            bCheckRet = BarcodeRenderer.DrawInterleaved2of5(lDC, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + 2.0F * Me._scaleY), CInt(tCellRect.Right - tCellRect.Left - 4.0F * Me._scaleX), CInt(tCellRect.Bottom - tCellRect.Top - 4.0F * Me._scaleY), strTempValue, _grid.DisplayBarcodeText, _grid.StretchBarcode, lForeColor, lBarcodeAlign, Me._scaleX, Me._scaleY)

                    End Select

                    ' The font is deselected before it is deleted, because a handle must not stay
                    ' selected in the device context while it is destroyed.
                    If lFontHandle <> 0 Then
                        NativeMethods.SelectObject(lDC, lOldFont)
                        NativeMethods.DeleteObject(lFontHandle)
                    End If

                    ' The renderers return True when they have drawn the barcode. When they return
                    ' False, execution continues and the cell value is printed as ordinary text
                    ' instead.
                    If bCheckRet Then
                        Exit Sub
                    End If

                End If

                ' Text is drawn inside a rectangle inset by 2 scaled units left and right and by 1
                ' scaled unit top and bottom.
                NativeMethods.SetRect(tCellRect, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + Me._scaleY), CInt(tCellRect.Right - 2.0F * Me._scaleX), CInt(tCellRect.Bottom - Me._scaleY))

                ' A cell narrower or shorter than the inset leaves an inverted rectangle, and
                ' nothing is drawn.
                If tCellRect.Left > tCellRect.Right OrElse tCellRect.Top > tCellRect.Bottom Then
                    Exit Sub
                End If

                ' NullText is substituted only when the cell is both empty and flagged as null; a
                ' non-null empty cell stays blank.
                If Len(strTempValue) = 0 Then
                    If _grid.Cell(tRow, tCol).IsNull Then
                        strTempValue = _grid.NullText
                    End If
                End If
                ' Formatting and drawing apply only to non-empty text.
                If Len(strTempValue) <> 0 Then
                    bWrap = _grid.Cell(tRow, tCol).WrapText

                    strFmt = _grid.Column(tCol).FormatString
                    ' The mask follows the same fallback as the cell type: DefaultMask at cell
                    ' level uses the column's mask.
                    iMaskType = CByte(_grid.Cell(tRow, tCol).Mask)
                    If iMaskType = MaskEnum.DefaultMask Then
                        iMaskType = CByte(_grid.Column(tCol).Mask)
                    End If
                    ' A Numeric mask without a column format string builds its own format; in
                    ' every numeric case, the invariant currency symbol is stripped before CDbl so
                    ' that values carrying that symbol still convert.
                    If iMaskType = MaskEnum.Numeric Then
                        If Len(strFmt) = 0 Then

                            ' When DecimalLength is greater than zero, that many zeros are
                            ' appended to a table-supplied format prefix; for example,
                            ' DecimalLength 2 appends "00".
                            If _grid.Column(tCol).DecimalLength > 0 Then
                                If IsNumeric(strTempValue) Then strTempValue = Format(CDbl(Replace(strTempValue, Messages.MessageTable.INVARIANT_CURRENCY_SYMBOL, "")), StringTable.GetString(8096) & New String("0"c, _grid.Column(tCol).DecimalLength))
                            Else
                                If IsNumeric(strTempValue) Then
                                    ' Without decimals, numeric values use a table format, except
                                    ' one table-defined value, which is replaced by another table
                                    ' string.
                                    If strTempValue <> StringTable.GetString(8114) Then
                                        strTempValue = Format(CDbl(Replace(strTempValue, Messages.MessageTable.INVARIANT_CURRENCY_SYMBOL, "")), StringTable.GetString(8120))
                                    Else
                                        strTempValue = StringTable.GetString(8136)
                                    End If
                                End If
                            End If
                        Else
                            ' An explicit column format string takes precedence over the
                            ' mask-derived formats.
                            If IsNumeric(strTempValue) Then strTempValue = Format(CDbl(Replace(strTempValue, Messages.MessageTable.INVARIANT_CURRENCY_SYMBOL, "")), strFmt)
                        End If
                    ElseIf eCellType = CellTypeEnum.DateTime OrElse eCellType = CellTypeEnum.Time Then
                        ' Date and time cells are reformatted only when the text parses as a date
                        ' and a format string exists; otherwise the display text is printed as it
                        ' is.
                        If IsDate(strTempValue) Then
                            If Len(strFmt) > 0 Then
                                strTempValue = Format(CDate(strTempValue), strFmt)
                            End If
                        End If
                    Else
                        ' For any other cell type, a format string is applied to text that reads
                        ' as a number, or failing that as a date.
                        If Len(strFmt) > 0 Then
                            If IsNumeric(strTempValue) Then
                                strTempValue = Format(CDbl(Replace(strTempValue, Messages.MessageTable.INVARIANT_CURRENCY_SYMBOL, "")), strFmt)
                            ElseIf IsDate(strTempValue) Then
                                strTempValue = Format(CDate(strTempValue), strFmt)
                            End If
                        End If
                    End If
                    ' Rows in the fixed-row band at the top of the page, and rows at or beyond
                    ' _bodyRowLimit - _trailingRows + 1, are passed through
                    ' PrnPrvConvertAmpersands. For example, with _bodyRowLimit 50 and
                    ' _trailingRows 2, rows 49 and later are converted.
                    If tRow < _grid.FixedRows + _fixedRowsOnPage Then
                        strTempValue = PrnPrvConvertAmpersands(strTempValue)
                    ElseIf tRow >= _bodyRowLimit - _trailingRows + 1 Then
                        strTempValue = PrnPrvConvertAmpersands(strTempValue)
                    End If
                    ' The base flags depend only on the cell's WrapText setting; the alignment
                    ' bits are ORed onto them.
                    If bWrap Then
                        lTextFormat = &H12810
                    Else
                        lTextFormat = &H820
                    End If

                    ' Horizontal part of the flags: 0 for left, 1 for center, 2 for right. A
                    ' General cell defers to the column, and a General column counts as left for
                    ' body cells.
                    Select Case _grid.Cell(tRow, tCol).Alignment
                        Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom
                            Select Case _grid.Column(tCol).Alignment
                                Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom, AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                                    lTextFormat = lTextFormat Or &H0
                                Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                                    lTextFormat = lTextFormat Or &H1
                                Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                                    lTextFormat = lTextFormat Or &H2
                            End Select
                        Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                            lTextFormat = lTextFormat Or &H0
                        Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                            lTextFormat = lTextFormat Or &H1
                        Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                            lTextFormat = lTextFormat Or &H2
                    End Select

                    ' Vertical part of the flags: 0 for top, 4 for center, 8 for bottom. A General
                    ' column counts as vertically centered.
                    Select Case _grid.Cell(tRow, tCol).Alignment
                        Case AlignmentEnum.GeneralGeneral, AlignmentEnum.LeftGeneral, AlignmentEnum.CenterGeneral, AlignmentEnum.RightGeneral
                            Select Case _grid.Column(tCol).Alignment
                                Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop
                                    lTextFormat = lTextFormat Or &H0
                                Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralCenter, AlignmentEnum.LeftGeneral, AlignmentEnum.LeftCenter, AlignmentEnum.CenterGeneral, AlignmentEnum.CenterCenter, AlignmentEnum.RightGeneral, AlignmentEnum.RightCenter
                                    lTextFormat = lTextFormat Or &H4
                                Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom
                                    lTextFormat = lTextFormat Or &H8
                            End Select
                        Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop
                            lTextFormat = lTextFormat Or &H0
                        Case AlignmentEnum.GeneralCenter, AlignmentEnum.LeftCenter, AlignmentEnum.CenterCenter, AlignmentEnum.RightCenter
                            lTextFormat = lTextFormat Or &H4
                        Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom
                            lTextFormat = lTextFormat Or &H8
                    End Select

                    ' Vertical text is drawn through the Graphics object into the uninset outer
                    ' rectangle, with the raw ForeColor rather than the ToPrintColor value.
                    If _grid.Cell(tRow, tCol).Orientation = TextOrientationEnum.Vertical Then
                        GridHelpers.DrawRotatedText(_printGraphics, _grid.Cell(tRow, tCol).Font, _grid.Cell(tRow, tCol).ForeColor, strTempValue, tOuterRect, lTextFormat)
                    Else
                        Dim tfontFB As Font = _grid.Cell(tRow, tCol).Font
                        ' The font is built the same way as for barcodes, and hyperlink cells are
                        ' always underlined whatever the font's own Underline setting.
                        lFontHandle = GridHelpers.CreateFont(-GridHelpers.ScaleValue(tfontFB.Size * Me._baseZoom, NativeMethods.GetDeviceCaps(lDC, 90), 72.0!), 0, 0, 0, GridHelpers.ChooseInt(tfontFB.Bold, 700, 400), CInt(tfontFB.Italic), CInt(GridHelpers.ChooseBool(eCellType = CellTypeEnum.HyperLink, True, tfontFB.Underline)), CInt(tfontFB.Strikeout), 1, 0, 0, GridHelpers.ChooseInt(_firstPass, 0, 3), 48, tfontFB.Name)
                        tfontFB = Nothing
                        lOldFont = NativeMethods.SelectObject(lDC, lFontHandle)

                        ' The previous text color is saved so that it can be restored after
                        ' drawing and later cells are not left with this cell's color.
                        lOldTextColor = NativeMethods.SetTextColor(lDC, ToPrintColor(_grid.Cell(tRow, tCol).ForeColor, ColorMode.ForeColor))
                        ' The text is drawn into the inset rectangle using the combined wrap and
                        ' alignment flags.
                        GridHelpers.DrawAlignedText(lDC, strTempValue, tCellRect, lTextFormat)

                        NativeMethods.SetTextColor(lDC, lOldTextColor)

                        ' The restore order mirrors the setup order: color first, then the
                        ' original font is reselected, then the created font is deleted.
                        NativeMethods.SelectObject(lDC, lOldFont)
                        NativeMethods.DeleteObject(lFontHandle)
                    End If

                End If
            End If

        Else   'of fixed cell

            ' Fixed cells use the same wrap-based base flags as body text, but they skip
            ' formatting, masks, images and barcodes.
            If _grid.Cell(tRow, tCol).WrapText Then
                lTextFormat = &H12810
            Else
                lTextFormat = &H820
            End If

            Select Case _grid.Cell(tRow, tCol).Alignment

                Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom
                    ' Unlike body cells, a General column alignment centers fixed-cell text
                    ' horizontally.
                    Select Case _grid.Column(tCol).Alignment

                        Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                            lTextFormat = lTextFormat Or &H0
                        Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralTop, AlignmentEnum.GeneralCenter, AlignmentEnum.GeneralBottom, AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                            lTextFormat = lTextFormat Or &H1
                        Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                            lTextFormat = lTextFormat Or &H2

                    End Select
                Case AlignmentEnum.LeftGeneral, AlignmentEnum.LeftTop, AlignmentEnum.LeftCenter, AlignmentEnum.LeftBottom
                    lTextFormat = lTextFormat Or &H0
                Case AlignmentEnum.CenterGeneral, AlignmentEnum.CenterTop, AlignmentEnum.CenterCenter, AlignmentEnum.CenterBottom
                    lTextFormat = lTextFormat Or &H1
                Case AlignmentEnum.RightGeneral, AlignmentEnum.RightTop, AlignmentEnum.RightCenter, AlignmentEnum.RightBottom
                    lTextFormat = lTextFormat Or &H2

            End Select

            ' Vertical alignment follows the same rules as for body cells, with a General column
            ' giving vertical centering.
            Select Case _grid.Cell(tRow, tCol).Alignment
                Case AlignmentEnum.GeneralGeneral, AlignmentEnum.LeftGeneral, AlignmentEnum.CenterGeneral, AlignmentEnum.RightGeneral
                    Select Case _grid.Column(tCol).Alignment

                        Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop
                            lTextFormat = lTextFormat Or &H0
                        Case AlignmentEnum.GeneralGeneral, AlignmentEnum.GeneralCenter, AlignmentEnum.LeftGeneral, AlignmentEnum.LeftCenter, AlignmentEnum.CenterGeneral, AlignmentEnum.CenterCenter, AlignmentEnum.RightGeneral, AlignmentEnum.RightCenter
                            lTextFormat = lTextFormat Or &H4
                        Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom
                            lTextFormat = lTextFormat Or &H8

                    End Select
                Case AlignmentEnum.GeneralTop, AlignmentEnum.LeftTop, AlignmentEnum.CenterTop, AlignmentEnum.RightTop
                    lTextFormat = lTextFormat Or &H0
                Case AlignmentEnum.GeneralCenter, AlignmentEnum.LeftCenter, AlignmentEnum.CenterCenter, AlignmentEnum.RightCenter
                    lTextFormat = lTextFormat Or &H4
                Case AlignmentEnum.GeneralBottom, AlignmentEnum.LeftBottom, AlignmentEnum.CenterBottom, AlignmentEnum.RightBottom
                    lTextFormat = lTextFormat Or &H8
            End Select

            ' The same inset as for body text, and the same early exit when the cell is too small
            ' to hold it.
            NativeMethods.SetRect(tCellRect, CInt(tCellRect.Left + 2.0F * Me._scaleX), CInt(tCellRect.Top + Me._scaleY), CInt(tCellRect.Right - 2.0F * Me._scaleX), CInt(tCellRect.Bottom - Me._scaleY))

            If tCellRect.Left > tCellRect.Right OrElse tCellRect.Top > tCellRect.Bottom Then
                Exit Sub
            End If

            ' Header rows have their Text passed through PrnPrvConvertAmpersands; other fixed
            ' cells print Text unchanged.
            If tRow < _grid.FixedRows Then
                strTempValue = PrnPrvConvertAmpersands(_grid.Cell(tRow, tCol).Text)
            ElseIf _grid.DisplayRowNumber AndAlso tCol = 0 Then
                ' With row numbers shown, column 0 prints a number counted from the first body
                ' row. For example, with FixedRows 1 and StartRowNumber 1, row 1 prints "1" and
                ' row 5 prints "5".
                strTempValue = CStr(tRow - _grid.FixedRows + _grid.StartRowNumber)
            Else
                strTempValue = _grid.Cell(tRow, tCol).Text
            End If

            ' Rotated text again receives the outer rectangle and the raw ForeColor.
            If _grid.Cell(tRow, tCol).Orientation = TextOrientationEnum.Vertical Then
                GridHelpers.DrawRotatedText(_printGraphics, _grid.Cell(tRow, tCol).Font, _grid.Cell(tRow, tCol).ForeColor, strTempValue, tOuterRect, lTextFormat)
            Else
                Dim tfontF As Font = _grid.Cell(tRow, tCol).Font
                ' Fixed cells use the font's own Underline setting, with no hyperlink override.
                lFontHandle = GridHelpers.CreateFont(-GridHelpers.ScaleValue(tfontF.Size * Me._baseZoom, NativeMethods.GetDeviceCaps(lDC, 90), 72.0!), 0, 0, 0, GridHelpers.ChooseInt(tfontF.Bold, 700, 400), CInt(tfontF.Italic), CInt(tfontF.Underline), CInt(tfontF.Strikeout), 1, 0, 0, GridHelpers.ChooseInt(_firstPass, 0, 3), 48, tfontF.Name)
                tfontF = Nothing
                lOldFont = NativeMethods.SelectObject(lDC, lFontHandle)

                ' As with body text, the text color and font are swapped in only for this draw and
                ' then put back.
                lOldTextColor = NativeMethods.SetTextColor(lDC, ToPrintColor(_grid.Cell(tRow, tCol).ForeColor, ColorMode.ForeColor))
                GridHelpers.DrawAlignedText(lDC, strTempValue, tCellRect, lTextFormat)

                NativeMethods.SetTextColor(lDC, lOldTextColor)

                ' The original font must be reselected before the created font handle is deleted.
                NativeMethods.SelectObject(lDC, lOldFont)
                NativeMethods.DeleteObject(lFontHandle)
            End If
        End If

#If Not NetCF Then
        ' Any error raised while the cell was drawn is cleared here, so it does not carry over to
        ' the caller.
        If Err.Number <> 0 Then
            Err.Clear()
        End If
#End If

    End Sub

End Class

End Namespace
