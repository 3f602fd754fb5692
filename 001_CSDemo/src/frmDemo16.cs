/*
 * Builds a six-column ledger grid with two header rows and three sample entries, then paints the
 * two amount columns itself as twelve digit boxes each. The Load handler fills and formats the
 * grid with redraw off. The grid then raises OwnerDrawCell for each cell. The handler draws the
 * digit labels in row 1 and the amounts in the data rows with the Win32 DrawText call on the
 * cell's device context. It marks the event handled only for cells it paints.
 */
namespace CSDemo;

using SelraVex;
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

public partial class frmDemo16 : Form
{
  /// <summary>
  /// Passed by reference to DrawText, so it must keep the Win32 RECT layout: four ints in left,
  /// top, right, bottom order.
  /// </summary>
  struct RECT
  {
    public int Left;
    public int Top;
    public int Right;
    public int Bottom;
  }

  /// <summary>
  /// Combined in the handler to centre each character in its box on a single line; DT_VCENTER takes
  /// effect only together with DT_SINGLELINE.
  /// </summary>
  const int DT_CENTER = 1; //&H1
  const int DT_VCENTER = 4; //&H4
  const int DT_SINGLELINE = 32; //&H20

  /// <summary>
  /// An nCount of -1 makes DrawText measure the string up to its terminating null, which is why the
  /// handler passes -1.
  /// </summary>
  [DllImport("user32", EntryPoint = "DrawTextA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
  private static extern int DrawText(System.IntPtr hDC, string lpStr, int nCount, ref RECT lpRect, int wFormat);

  public frmDemo16()
  {
    InitializeComponent();
  }

  private void mnuQuit_Click(System.Object sender, System.EventArgs e)
  {
    this.Close();
  }

  private void mnuAbout_Click(System.Object sender, System.EventArgs e)
  {
    MessageBox.Show("本例程演示如何使用OwnerDraw模式绘制财务金额栏。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
  }

  private void frmDemo16_Load(object sender, EventArgs e)
  {
    // With redraw off, the setup below paints nothing until AutoRedraw is restored and Refresh
    // runs at the end.
    grid1.AutoRedraw = false;

    grid1.Cols = 6;
    // Two header rows: columns 0 to 3 merge them, columns 4 and 5 keep row 1 for the digit labels.
    grid1.FixedRows = 2;

    grid1.AutoScale = true;
    // Makes the grid raise OwnerDrawCell, which grid1_OwnerDrawCell handles.
    grid1.DrawMode = DrawModeEnum.OwnerDraw;

    grid1.FixedRowColStyle = FixedRowColStyleEnum.VisualStyles;
    grid1.BoldFixedCell = false;

    grid1.DisplayRowArrow = true;
    grid1.DefaultRowHeight = 30;

    grid1.SelectionBorderColor = Color.FromArgb(120, 168, 198);
    grid1.BackColorSel = Color.FromArgb(192, 192, 192);

    grid1.Cell(0, 1).Text = "记账日期";
    grid1.Cell(0, 2).Text = "科目编号";
    grid1.Cell(0, 3).Text = "科目名称";
    grid1.Cell(0, 4).Text = "借方金额";
    grid1.Cell(0, 5).Text = "贷方金额";

    grid1.Cell(0, 4).Alignment = AlignmentEnum.CenterCenter;
    grid1.Cell(0, 5).Alignment = AlignmentEnum.CenterCenter;

    for (int i = 0; i <= 3; i++)
    {
      grid1.Range(0, i, 1, i).Merge();
    }

    grid1.Column(0).Width = 20;
    grid1.Column(1).Width = 80;
    grid1.Column(2).Width = 80;
    grid1.Column(3).Width = 125;
    // The handler divides these widths by 12 with integer division. At 180 each box is 15 pixels
    // wide; at 185 the boxes are still 15 and 5 pixels stay empty at the right.
    grid1.Column(4).Width = 180;
    grid1.Column(5).Width = 180;

    for (int i = 4; i <= 5; i++)
    {
      // The handler reads DoubleValue and multiplies it by 100, so two decimals are exactly the 角
      // and 分 boxes.
      grid1.Column(i).Mask = MaskEnum.Numeric;
      grid1.Column(i).DecimalLength = 2;
      grid1.Column(i).Alignment = AlignmentEnum.RightCenter;
    }

    string[,] rows = {
      { "2024-02-06", "1001", "现金", "2000", "0" },
      { "2024-02-06", "1002", "银行存款", "100800", "0" },
      { "2024-02-06", "113101", "应收账款-第一商厦", "6200", "0" } };
    // Values go to grid rows 2 to 4, below the two fixed rows, and columns 1 to 5, leaving column
    // 0 for the row arrow.
    for (int r = 0; r < 3; r++)
    {
      for (int c = 0; c < 5; c++)
      {
        grid1.Cell(r + 2, c + 1).Text = rows[r, c];
      }
    }

    grid1.AutoRedraw = true;
    grid1.Refresh();
  }

  private void grid1_OwnerDrawCell(object Sender, Grid.OwnerDrawCellEventArgs e)
  {
    // Cells this handler skips return without setting Handled, so the grid draws them normally.
    // This includes the header text in row 0 of the amount columns.
    if ((e.Col != 4 && e.Col != 5) || e.Row < 1)
    {
      return;
    }
    // Twelve equal boxes, one per digit; a width of 180 gives 15 pixels each.
    int colWidth = grid1.Column(e.Col).Width / 12;
    RECT rc = new RECT();
    rc.Top = e.Bounds.Top;
    rc.Bottom = e.Bounds.Bottom;
    // Row 1 shows the digit labels; data rows show the amount in cents, right-aligned so the last
    // digit lands in box 11 (分). "000" keeps at least 元角分, so 2000 becomes "200000".
    string s = e.Row == 1 ? "十亿千百十万千百十元角分" : grid1.Cell(e.Row, e.Col).Text.Length == 0 ? "" : (grid1.Cell(e.Row, e.Col).DoubleValue * 100).ToString("000");
    // An empty cell gives an empty s, so only the dividers are drawn. "12.34" becomes 1234 and
    // fills boxes 8 to 11.
    for (int i = 0; i < s.Length; i++)
    {
      // Offset example: for "200000", s.Length is 6, so i = 0 lands in box 6 and the last
      // character lands in box 11.
      rc.Left = e.Bounds.Left + (12 - s.Length + i) * colWidth;
      rc.Right = rc.Left + colWidth;
      DrawText(e.hDC, s.Substring(i, 1), -1, ref rc, DT_CENTER | DT_VCENTER | DT_SINGLELINE);
    }

    // Each divider sits on the last pixel of the box to its left.
    for (int i = 1; i <= 11; i++)
    {
      int x = e.Bounds.Left + i * colWidth - 1;
      if (e.Row == 1)
      {
        e.Graphics.DrawLine(Pens.DarkGray, x, e.Bounds.Top, x, e.Bounds.Bottom - 2);
      }
      else
      {
        // Divider i closes box i - 1. Pink at i = 10 separates the 元 and 角 boxes, marking the
        // decimal point. Light blue at 1, 4 and 7 groups the integer digits in threes counting
        // left from the 元 box.
        e.Graphics.DrawLine(i == 1 || i == 4 || i == 7 ? Pens.LightBlue : i == 10 ? Pens.Pink : Pens.LightGray, x, e.Bounds.Top, x, e.Bounds.Bottom - 1);
      }
    }

    // Tells the grid not to draw these cells itself; the tests read this flag to see which columns
    // were drawn here.
    e.Handled = true;
  }
}
