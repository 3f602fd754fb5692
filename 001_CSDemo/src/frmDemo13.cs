/*
 * Moves rows by drag and drop between a SelraVex grid and a ListView, each filled with five sample
 * rows on load. A drag starts from the grid's left-button MouseDown or from the ListView's
 * ItemDrag, and carries a DraggedItem that records which control it came from. Each control's
 * DragEnter offers a move only for DraggedItem data. Each DragDrop accepts only items from the
 * other control: it appends the row and then calls Remove on the dragged item.
 */
namespace CSDemo;

using SelraVex;
using System;
using System.Drawing;
using System.Windows.Forms;

public partial class frmDemo13 : Form
{

  public frmDemo13()
  {
    InitializeComponent();
  }

  private void mnuQuit_Click(System.Object sender, System.EventArgs e)
  {
    this.Close();
  }

  private void mnuAbout_Click(System.Object sender, System.EventArgs e)
  {
    MessageBox.Show("本例程演示如何在SelraVex和ListView之间拖放项目。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
  }

  private void frmDemo13_Load(object sender, EventArgs e)
  {
    // Redraw stays off while the grid is built. It is turned back on just before the single
    // Refresh.
    grid1.AutoRedraw = false;

    grid1.AllowDrop = true;
    grid1.AllowUserSort = true;
    grid1.ExtendLastCol = true;
    grid1.BoldFixedCell = false;
    grid1.MultiSelect = false;
    grid1.SelectionMode = SelectionModeEnum.ByRow;
    grid1.BackColorActiveCellSel = grid1.BackColorSel;
    grid1.SelectionBorderColor = System.Drawing.Color.White;

    grid1.Rows = 1;
    grid1.Cols = 3;

    int lPixelsX;

    grid1.AutoScale = true;

    // Column 0 is hidden, so the Type and Value columns are 1 and 2.
    grid1.Column(0).Visible = false;
    grid1.Column(1).Width = 200;
    grid1.Column(2).Width = 300;

    grid1.Cell(0,1).Text = "Type";
    grid1.Cell(0,2).Text = "Value";
    grid1.Range(0,1,0,2).Alignment = AlignmentEnum.CenterCenter;


    // Each call adds one row whose Type and Value text are separated by a tab. After the loop Rows
    // is 6, so the styled range below covers rows 1 to 5 and columns 1 to 2.
    for (int i = 1; i <= 5; i += 1)
    {
      grid1.AddItem("SelraVex\t" + i, false);
    }

    grid1.HideGridLines = true;
    grid1.CellBorderColor = grid1.GridColor;
    grid1.Range(1,1,grid1.Rows - 1, grid1.Cols - 1).BackColor = Color.White;
    grid1.Range(1,1,grid1.Rows - 1,grid1.Cols - 1).set_Borders(EdgeEnum.Inside, LineStyleEnum.Thin);
    grid1.Range(1,1,grid1.Rows - 1,grid1.Cols - 1).set_Borders(EdgeEnum.Outside, LineStyleEnum.Thin);
    grid1.AutoRedraw = true;
    grid1.Refresh();

    // The DPI read here scales the ListView columns, which, unlike the grid, have no AutoScale.
    using (var g = this.CreateGraphics())
      lPixelsX = (int)g.DpiX;

    listView1.AllowDrop = true;
    listView1.FullRowSelect = true;
    listView1.MultiSelect = false;
    listView1.View = View.Details;

    listView1.Font = new Font("Tahoma", 8.0F);

    // Multiplying before dividing keeps the integer result exact. At 144 DPI the Type column is
    // 200 * 144 / 96 = 300 pixels; at 96 DPI it stays 200.
    listView1.Columns.Add("Type", 200 * lPixelsX / 96);
    listView1.Columns.Add("Value", 300 * lPixelsX / 96);

    for (int i = 1; i <= 5; i += 1)
    {
      ListViewItem lItem = new ListViewItem(new String[] {"ListView", i.ToString()});
      listView1.Items.Add(lItem);
    }
  }

  // Grid拖放
  private void grid1_MouseDown(object Sender, MouseEventArgs e)
  {
    int lRow;

    if (e.Button == MouseButtons.Left)
    {
      lRow = grid1.MouseRow;

      // Row 0 is the header, so only data rows start a drag.
      if (lRow > 0)
      {
        // The pressed row is selected first, so the highlighted row is the one being dragged.
        if (grid1.ActiveCell.Row != lRow)
        {
          grid1.Range(lRow, 0, lRow, 0).SelectCells();
        }
        grid1.DoDragDrop(new DraggedItem(grid1, lRow), DragDropEffects.Move);
      }
    }
  }

  private void grid1_DragDrop(object sender, DragEventArgs e)
  {
    if (e.Data.GetDataPresent(typeof(DraggedItem)))
    {
      DraggedItem lItem;

      lItem = (DraggedItem)e.Data.GetData(typeof(DraggedItem));

      // Only a ListView source passes this check, so rows dragged from the grid onto itself are
      // ignored.
      if (lItem.ControlType == DraggedItem.ControlTypeEnum.ListView)
      {
        // The new row is the last one, Rows - 1. It gets the same white background and thin
        // borders that Load gave the first rows, and is then scrolled into view.
        grid1.AddItem(lItem.Text, true);
        grid1.Range(grid1.Rows - 1, 1, grid1.Rows - 1, grid1.Cols - 1).BackColor = System.Drawing.Color.White;
        grid1.Range(grid1.Rows - 1, 1, grid1.Rows - 1, grid1.Cols - 1).set_Borders(EdgeEnum.Inside, LineStyleEnum.Thin);
        grid1.Range(grid1.Rows - 1, 1, grid1.Rows - 1, grid1.Cols - 1).set_Borders(EdgeEnum.Outside, LineStyleEnum.Thin);
        grid1.Cell(grid1.Rows - 1, 1).EnsureVisible();

        // 删除源节点
        lItem.Remove();
      }
    }
  }

  private void grid1_DragEnter(object sender, DragEventArgs e)
  {
    // Any other data leaves Effect unchanged, so only DraggedItem data is offered as a move.
    if (e.Data.GetDataPresent(typeof(DraggedItem)))
    {
      e.Effect = DragDropEffects.Move;
    }
  }

  // ListView拖放
  private void listView1_ItemDrag(object sender, ItemDragEventArgs e)
  {
    // ItemDrag supplies the dragged item as an object, so it is cast to ListViewItem before being
    // wrapped in a DraggedItem.
    listView1.DoDragDrop(new DraggedItem(((ListViewItem)e.Item)), DragDropEffects.Move);
  }

  private void listView1_DragDrop(object sender, DragEventArgs e)
  {
    if (e.Data.GetDataPresent(typeof(DraggedItem)))
    {
      DraggedItem lItem = (DraggedItem)e.Data.GetData(typeof(DraggedItem));

      // Only rows dragged from the grid are taken. The ListItem carried by the DraggedItem is
      // appended before the source is removed.
      if (lItem.ControlType == DraggedItem.ControlTypeEnum.Grid)
      {
        listView1.Items.Add(lItem.ListItem);

        // 删除源节点
        lItem.Remove();
      }
    }
  }

  private void listView1_DragEnter(System.Object sender, DragEventArgs e)
  {
    if (e.Data.GetDataPresent(typeof(DraggedItem)))
    {
      e.Effect = DragDropEffects.Move;
    }
  }
}
