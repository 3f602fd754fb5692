Namespace SelraVex
    ''' <summary>The report titles printed above the grid, indexed from 1 in the order added.</summary>
    Public Class ReportTitles
        Private ReadOnly _items As New List(Of ReportTitle)

        Public Sub Add(ByVal title As ReportTitle)
            _items.Add(title)
        End Sub

        Public Function Item(ByVal index As Integer) As ReportTitle
            Return _items(index - 1)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A title line: text (with the &amp;D, &amp;P, &amp;N tokens) or the image under ImageKey.
    ''' Height 0 means measured from the text or image when the pages are laid out.
    ''' </summary>
    Public Class ReportTitle
        Private _printHeight As Integer

        Public Property Text As String = ""
        Public Property ImageKey As String = ""
        Public Property Height As Integer
        Public Property PrintOnAllPages As Boolean
        Public Property Color As Color = Color.Black
        Public Property Font As Font = Control.DefaultFont
        Public Property Align As HorizontalAlignment
        Public Property AlignTo As AlignToEnum

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String, ByVal font As Font, ByVal align As HorizontalAlignment, ByVal color As Color, ByVal printOnAllPages As Boolean, ByVal height As Integer)
            Me.Text = text
            Me.Font = font
            Me.Align = align
            Me.Color = color
            Me.PrintOnAllPages = printOnAllPages
            Me.Height = height
        End Sub

        ''' <summary>The height the print preview laid the title out with.</summary>
        Friend Sub SetPrintHeight(ByVal value As Integer)
            _printHeight = value
        End Sub

        Friend Function GetPrintHeight() As Integer
            Return _printHeight
        End Function
    End Class

    Public Class PageBreak
        ''' <summary>The row (horizontal break) or column (vertical break) that starts a new page.</summary>
        Public Property Location As Integer
    End Class

    ''' <summary>Manual page breaks, indexed from 1; a location holds at most one break.</summary>
    Public MustInherit Class PageBreaks
        Private ReadOnly _items As New List(Of PageBreak)

        Public Sub Add(ByVal location As Integer)
            If Not HasBreak(location) Then _items.Add(New PageBreak With {.Location = location})
        End Sub

        Public Sub Remove(ByVal index As Integer)
            _items.RemoveAt(index - 1)
        End Sub

        Public Function Item(ByVal index As Integer) As PageBreak
            Return _items(index - 1)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function HasBreak(ByVal location As Integer) As Boolean
            Return _items.Exists(Function(b) b.Location = location)
        End Function
    End Class

    Public Class HPageBreaks
        Inherits PageBreaks
    End Class

    Public Class VPageBreaks
        Inherits PageBreaks
    End Class

    ''' <summary>
    ''' Page setup of the grid's printout. Margins are in centimetres; PrintRows/PrintColumns
    ''' (0 = no limit) cap the rows and columns per page.
    ''' </summary>
    Public Class PageSetup
        Public Property DocumentName As String = ""
        Public Property PrinterName As String = ""
        Public Property PaperSize As Printing.PaperSize
        Public Property Landscape As Boolean
        Public Property LeftHeader As String = ""
        Public Property CenterHeader As String = ""
        Public Property RightHeader As String = ""
        Public Property LeftFooter As String = ""
        Public Property CenterFooter As String = ""
        Public Property RightFooter As String = ""
        Public Property LeftHeaderFont As Font = Control.DefaultFont
        Public Property CenterHeaderFont As Font = Control.DefaultFont
        Public Property RightHeaderFont As Font = Control.DefaultFont
        Public Property LeftFooterFont As Font = Control.DefaultFont
        Public Property CenterFooterFont As Font = Control.DefaultFont
        Public Property RightFooterFont As Font = Control.DefaultFont
        Public Property HeaderLineStyle As LineStyleEnum
        Public Property FooterLineStyle As LineStyleEnum
        Public Property TopMargin As Single = 1.91
        Public Property BottomMargin As Single = 1.91
        Public Property LeftMargin As Single = 1.78
        Public Property RightMargin As Single = 1.78
        Public Property HeaderMargin As Single = 0.76
        Public Property FooterMargin As Single = 0.76
        Public Property BlackAndWhite As Boolean
        Public Property PrintFixedRow As Boolean
        Public Property PrintFixedColumn As Boolean
        Public Property PrintGridLines As Boolean
        Public Property PrintCellBorders As Boolean = True
        Public Property CenterHorizontally As Boolean
        Public Property CenterVertically As Boolean
        Public Property MirrorMargins As Boolean
        Public Property FirstPageNumber As Integer = 1
        Public Property PrintTitleRows As Integer
        Public Property PrintTitleColumns As Integer
        Public Property PrintBottomTitleRows As Integer
        Public Property PrintRows As Integer
        Public Property PrintColumns As Integer
        Public Property ThinBorderLineWidth As Integer
        Public Property ThickBorderLineWidth As Integer
        Public Property Zoom As Integer = 100

        ''' <summary>The single report title and its font of the old file formats.</summary>
        Friend Property ReportTitle As String = ""
        Private _reportTitleFont As Font

        Friend Sub SetFont(ByVal value As Font)
            _reportTitleFont = value
        End Sub
    End Class

    ''' <summary>Which colour a print colour stands for; in black-and-white printing ForeColor is black and BackColor white.</summary>
    Friend Enum ColorMode
        ForeColor = 0
        BackColor = 1
        Printer = 2
    End Enum
End Namespace
