''' <summary>
''' A form that fills a grid control with sample barcodes of seven types and one QR code when it
''' loads. Its menu items can show or hide barcode text, stretch the barcodes, open a print preview,
''' show an about message or close the form. Load runs before any menu item can be clicked. The
''' layout it builds is therefore what the toggles and the preview act on.
''' </summary>
Public Class frmDemo12
    Private Sub mnuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuit.Click
        Me.Close()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何使用条形码。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo12_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Redraw is switched off here and switched back on, with a Refresh, at the end of this
        ' method, so the setup changes are shown together.
        Grid1.AutoRedraw = False
        Grid1.AutoScale = True
        Grid1.Row(0).Height = 20
        Grid1.DefaultRowHeight = 50
        Grid1.CommentWindowWidth = 250
        Grid1.BoldFixedCell = False
        Grid1.ExtendLastCol = True

        ' Row 0 is the header and rows 1 to 10 are data rows, though only rows 1 to 7 are filled.
        ' Of the columns, 1 to 3 are used.
        Grid1.Rows = 11
        Grid1.Cols = 4

        Dim g As Graphics = Me.CreateGraphics

        ' Module size scales with screen DPI against 96. At 96 dpi, 3*96/96 = 3. At 144 dpi it is
        ' 4.5, which CInt rounds to even, giving 4.
        Grid1.QRCodeModuleSize = CInt(3 * g.DpiX / 96)

        ' The Graphics object is needed only to read DpiX, so it is released straight away.
        g.Dispose()

        ' Set header alignment and text.
        Grid1.Range(0, 1, 0, 2).Alignment = SelraVex.AlignmentEnum.CenterCenter
        Grid1.Cell(0, 1).Text = "类型"
        Grid1.Cell(0, 2).Text = "条形码"
        Grid1.Cell(0, 3).Text = "二维码"

        ' Set column width.
        Grid1.Column(1).Width = 120
        Grid1.Column(2).Width = 300
        Grid1.Column(3).Width = 120

        ' Set column alignment.
        Grid1.Column(1).Alignment = SelraVex.AlignmentEnum.RightCenter
        Grid1.Column(2).Alignment = SelraVex.AlignmentEnum.CenterCenter

        ' Set font.
        Grid1.Range(1, 2, 10, 2).Font = New Font("Arial", 8, FontStyle.Bold)

        '============================================================================================
        ' Set bar code type and data.
        Grid1.Cell(1, 1).Text = "EAN13"
        Grid1.Cell(1, 1).Comment = "EAN13是商品编码，必须是13位数字，第13位是根据前面12位运算后得到的。"

        ' These are 13 digits. The type's comment says the last digit comes from the first twelve,
        ' so changing those digits means recomputing the final one.
        Grid1.Cell(1, 2).Text = "1234567890128"
        Grid1.Cell(1, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(1, 2).BarcodeType = SelraVex.BarcodeTypeEnum.EAN13


        Grid1.Cell(2, 1).Text = "CODE39"
        Grid1.Cell(2, 1).Comment = "CODE39支持的字符：空格, 数字, 大写字母, $, %, *, +, -, ., /。"

        Grid1.Cell(2, 2).Text = "202201010888"
        Grid1.Cell(2, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(2, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE39


        Grid1.Cell(3, 1).Text = "CODE128A"
        Grid1.Cell(3, 1).Comment = "CODE128A支持的字符：空格, 数字, 大写字母, 标点符号, @, #, $, %, ^, &, +, -, *, /。"

        Grid1.Cell(3, 2).Text = "123-456-7890"
        Grid1.Cell(3, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(3, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE128A


        Grid1.Cell(4, 1).Text = "CODE128B"
        Grid1.Cell(4, 1).Comment = "CODE128B支持的字符：空格, 数字, 小写字母, 大写字母, 标点符号, @, #, $, %, ^, &, +, -, *, /, ~。"

        Grid1.Cell(4, 2).Text = "FLEX-20220101"
        Grid1.Cell(4, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(4, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE128B


        Grid1.Cell(5, 1).Text = "CODE128C"
        Grid1.Cell(5, 1).Comment = "CODE128C只能包含数字。"

        Grid1.Cell(5, 2).Text = "20220101001010020001"
        Grid1.Cell(5, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(5, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE128C


        Grid1.Cell(6, 1).Text = "EAN128"
        Grid1.Cell(6, 1).Comment = "EAN128支持应用标识符，在两段数据之间可以插入FNC1分隔符（\F）。"

        ' The "\F" marks the FNC1 separator between the two data segments, as the type's comment
        ' describes.
        Grid1.Cell(6, 2).Text = "0199310095000358\F3008"
        Grid1.Cell(6, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(6, 2).BarcodeType = SelraVex.BarcodeTypeEnum.EAN128


        Grid1.Cell(7, 1).Text = "INTERLEAVED2OF5"
        Grid1.Cell(7, 1).Comment = "Interleaved2of5只能包含数字，数字的长度必须为偶数。"

        ' This is twenty digits, an even length as the type's comment requires.
        Grid1.Cell(7, 2).Text = "20220101001010020001"
        Grid1.Cell(7, 2).CellType = SelraVex.CellTypeEnum.BarCode
        Grid1.Cell(7, 2).BarcodeType = SelraVex.BarcodeTypeEnum.Interleaved2of5

        '============================================================================================
        ' QR Code
        Grid1.CorrectionLevel = SelraVex.CorrectionLevelEnum.L

        Grid1.Cell(1, 3).Text = "http://www.barcode-demo.example"
        Grid1.Cell(1, 3).BackColor = Color.LightBlue
        Grid1.Cell(1, 3).CellType = SelraVex.CellTypeEnum.QRCode

        ' Merging rows 1 to 7 of column 3 lets the single QR cell at (1,3) span all seven barcode
        ' rows. Its text, color and type become the merged cell's content.
        Grid1.Range(1, 3, 7, 3).Merge()

        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

    Private Sub mnuDisplayBarcodeText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDisplayBarcodeText.Click
        ' The check mark is flipped first and then copied to the grid, so the menu and the grid
        ' setting stay matched. Load does not set this property.
        mnuDisplayBarcodeText.Checked = Not mnuDisplayBarcodeText.Checked
        Grid1.DisplayBarcodeText = mnuDisplayBarcodeText.Checked
    End Sub

    Private Sub mnuStretchBarcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStretchBarcode.Click
        mnuStretchBarcode.Checked = Not mnuStretchBarcode.Checked
        Grid1.StretchBarcode = mnuStretchBarcode.Checked
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintPreview.Click
        ' The preview reflects the current layout, including both toggle settings.
        Grid1.PrintPreview()
    End Sub
End Class
