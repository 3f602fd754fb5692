Option Strict Off
Option Explicit On

Namespace BarcodeModel
    ''' <summary>
    ''' A QR symbol as a square of modules, True for dark, without the quiet zone.
    ''' </summary>
    Friend Class EncodedBarcode
        Friend Modules As Boolean(,)

        Public Function GetModuleCount() As Integer
            Return Modules.GetLength(0)
        End Function
    End Class
End Namespace

Namespace BarcodeEncoding
    Friend Module BarcodeEncoder
        ' The QRCoder package encodes; its matrix carries a 4-module quiet zone on each side,
        ' which is dropped here because the callers place and inset the code themselves.
        Public Function Encode(ByVal text As String, ByVal level As SelraVex.CorrectionLevelEnum) As BarcodeModel.EncodedBarcode
            Dim matrix = New QRCoder.QRCodeGenerator().CreateQrCode(text, CType(CInt(level), QRCoder.QRCodeGenerator.ECCLevel)).ModuleMatrix
            Dim size As Integer = matrix.Count - 8
            Dim barcode As New BarcodeModel.EncodedBarcode()
            ReDim barcode.Modules(size - 1, size - 1)
            For row As Integer = 0 To size - 1
                For col As Integer = 0 To size - 1
                    barcode.Modules(row, col) = matrix(row + 4)(col + 4)
                Next col
            Next row
            Return barcode
        End Function

        ' x, y - top left corner; moduleSize - side of one module in pixels.
        Public Sub Draw(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal barcode As BarcodeModel.EncodedBarcode, ByVal moduleSize As Integer, ByVal color As Integer)
            For row As Integer = 0 To barcode.GetModuleCount() - 1
                For col As Integer = 0 To barcode.GetModuleCount() - 1
                    If barcode.Modules(row, col) Then
                        Rendering.GridHelpers.FillRectangleByRect(hdc, x + col * moduleSize, y + row * moduleSize, moduleSize, moduleSize, color)
                    End If
                Next col
            Next row
        End Sub
    End Module
End Namespace
