namespace CSDemo;

using System;
using System.Windows.Forms;

public partial class frmDemo15 : Form
{

  public frmDemo15()
  {
    InitializeComponent();
  }

  private void mnuPrintPreview_Click(System.Object sender, System.EventArgs e)
  {
    grid1.PrintPreview();
  }

  private void mnuQuit_Click(System.Object sender, System.EventArgs e)
  {
    this.Close();
  }

  private void mnuAbout_Click(System.Object sender, System.EventArgs e)
  {
    MessageBox.Show("本例程演示如何用分页符分页显示表格，请点击 [打印预览] 菜单观看效果。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
  }

  private void frmDemo15_Load(object sender, EventArgs e)
  {
    grid1.AutoRedraw = false;
    grid1.AutoScale = true;
    grid1.BoldFixedCell = false;
    grid1.PageSetup.PrintFixedRow = true;
    grid1.PageSetup.PrintGridLines = true;
    // Row 0 is the header, so 101 rows give data rows 1 to 100.
    grid1.Rows = 101;
    grid1.Cols = 7;
    for (int i = 1; i <= 6; i++)
    {
      grid1.Cell(0, i).Text = Convert.ToChar(64 + i).ToString();
    }
    for (int i = 1; i < 101; i++)
    {
      grid1.Cell(i, 1).Text = "Row " + i.ToString();
    }
    // A manual page break starts a new page at rows 21, 41, 61 and 81: five pages of 20 rows.
    for (int i = 21; i < 101; i += 20)
    {
      grid1.HPageBreaks.Add(i);
    }
    grid1.AutoRedraw = true;
    grid1.Refresh();
  }
}
