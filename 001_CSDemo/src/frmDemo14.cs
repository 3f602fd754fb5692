/*
 * Shows a file tree in a SelraVex grid and edits it from a right-click context menu. Load builds
 * the columns, registers the Folder and File images and adds sixteen rows from a NodeData array.
 * Right-clicking a cell in the tree column selects it, enables only the menu items that fit the
 * selected node, and shows the menu. Every menu handler then reads Tree.SelectedNode again and
 * acts on it. Two check boxes toggle tree images and tree lines.
 */
namespace CSDemo;

using SelraVex;
using System;
using System.Drawing;
using System.Windows.Forms;

public partial class frmDemo14 : Form
{

  /// <summary>
  /// One row to add. Level is its depth in the tree, ImageKey names an image registered in
  /// grid1.Images, and Text holds the cell texts separated by tabs.
  /// </summary>
  struct NodeData
  {
    public int Level;
    public string ImageKey;
    public string Text;
  }

  public frmDemo14()
  {
    InitializeComponent();
  }

  private void frmDemo14_Load(object sender, EventArgs e)
  {
    const int cnItems = 16;
    // Entries are listed parent before children, and each Level is at most one deeper than the
    // entry before it. The loop below adds them in this order, so reordering the array or changing
    // a Level changes the tree.
    NodeData[] lNodeData = new NodeData[cnItems];

    lNodeData[0].Level = 0;
    lNodeData[0].ImageKey = "Folder";
    // The date column of every row is the current time, formatted as year/month/day hour:minute.
    lNodeData[0].Text = "TreeDemo\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t文件夹";

    lNodeData[1].Level = 1;
    lNodeData[1].ImageKey = "Folder";
    lNodeData[1].Text = "Bin\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t文件夹";

    lNodeData[2].Level = 2;
    lNodeData[2].ImageKey = "Folder";
    lNodeData[2].Text = "Release\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t文件夹";

    lNodeData[3].Level = 3;
    lNodeData[3].ImageKey = "File";
    lNodeData[3].Text = "SelraVex.dll\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t应用程序扩展\t625 KB";

    lNodeData[4].Level = 3;
    lNodeData[4].ImageKey = "File";
    lNodeData[4].Text = "TreeDemo.exe\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t应用程序\t25 KB";

    lNodeData[5].Level = 1;
    lNodeData[5].ImageKey = "Folder";
    lNodeData[5].Text = "My Project\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t文件夹";

    lNodeData[6].Level = 2;
    lNodeData[6].ImageKey = "File";
    lNodeData[6].Text = "AssemblyInfo.vb\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\tVisual Basic Source File\t2 KB";

    lNodeData[7].Level = 2;
    lNodeData[7].ImageKey = "File";
    lNodeData[7].Text = "Resources.resx\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t.NET Managed Resources File\t6 KB";

    lNodeData[8].Level = 2;
    lNodeData[8].ImageKey = "File";
    lNodeData[8].Text = "Settings.settings\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\tVisual Studio Settings-Designer File\t1 KB";

    lNodeData[9].Level = 1;
    lNodeData[9].ImageKey = "Folder";
    lNodeData[9].Text = "Form\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t文件夹";

    lNodeData[10].Level = 2;
    lNodeData[10].ImageKey = "File";
    lNodeData[10].Text = "Form1.Designer.vb\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\tVisual Basic Source File\t3 KB";

    lNodeData[11].Level = 2;
    lNodeData[11].ImageKey = "File";
    lNodeData[11].Text = "Form1.resx\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t.NET Managed Resources File\t7 KB";

    lNodeData[12].Level = 2;
    lNodeData[12].ImageKey = "File";
    lNodeData[12].Text = "Form1.vb\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\tVisual Basic Source File\t2 KB";

    lNodeData[13].Level = 1;
    lNodeData[13].ImageKey = "Folder";
    lNodeData[13].Text = "Class\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\t文件夹";

    lNodeData[14].Level = 2;
    lNodeData[14].ImageKey = "File";
    lNodeData[14].Text = "Node.vb\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\tVisual Basic Source File\t12 KB";

    lNodeData[15].Level = 2;
    lNodeData[15].ImageKey = "File";
    lNodeData[15].Text = "Nodes.vb\t" + DateTime.Now.ToString("yyyy/MM/dd HH:mm") + "\tVisual Basic Source File\t6 KB";

    // Redraw is off while columns, images and rows are set up. It is restored with one Refresh at
    // the end.
    grid1.AutoRedraw = false;
    grid1.AutoScale = true;

    grid1.ExtendLastCol = true;
    grid1.MultiSelect = false;

    grid1.AllowUserPaste = ClipboardDataEnum.TextAndFormat;
    grid1.HighLightMode = HighLightModeEnum.Cell;
    grid1.SelectionBorderColor = Color.White;
    grid1.DefaultFont = new Font("Tahoma", 8F);
    grid1.DefaultRowHeight = 20;

    grid1.Cols = 5;
    grid1.Rows = 1;

    grid1.Cell(0,1).Text = "名称";
    grid1.Cell(0,2).Text = "修改日期";
    grid1.Cell(0,3).Text = "类型";
    grid1.Cell(0,4).Text = "大小";
    grid1.Range(0,1,0,4).Alignment = AlignmentEnum.CenterBottom;

    grid1.Column(0).Width = 15;
    grid1.Column(1).Width = 200;
    grid1.Column(2).Width = 110;
    grid1.Column(3).Width = 250;
    grid1.Column(4).Width = 80;
    // The row text fills columns 1 to 4. Column 4 holds sizes such as 625 KB and is right-aligned.
    grid1.Column(4).Alignment = AlignmentEnum.RightBottom;

    // These keys must match the ImageKey values used in the NodeData entries, "Folder" and "File".
    grid1.Images.Add(CSDemo.Properties.Resources.Folder, "Folder");
    grid1.Images.Add(CSDemo.Properties.Resources.File, "File");

    // These starting values match the designer state of checkBox1 (checked) and checkBox2
    // (unchecked), whose handlers later set the same two properties.
    grid1.Tree.ShowImages = true;
    grid1.Tree.ShowLines = false;

    for (int i = 0; i <= cnItems - 1; i += 1)
    {
      grid1.AddItem(lNodeData[i].Level, lNodeData[i].Text, lNodeData[i].ImageKey);
    }

    grid1.AutoRedraw = true;
    grid1.Refresh();
  }

  private void grid1_MouseDown(object Sender, MouseEventArgs e)
  {
    // Right-clicks are ignored while a cell editor is open.
    if (grid1.EditorVisible)
      return;

    if (e.Button != MouseButtons.Right)
      return;

    // HitTest returns null for a point outside any cell, and then no menu opens.
    Cell lCell = grid1.HitTest(e.X, e.Y);

    if (lCell == null)
      return;

    // Only cells in the tree column, at or below Tree.Row, open the menu.
    if (lCell.Row >= grid1.Tree.Row && lCell.Col == grid1.Tree.Col)
    {
      // The cell is selected first so that Tree.SelectedNode, read next and again by each menu
      // handler, refers to the clicked row.
      grid1.Range(lCell.Row, lCell.Col, lCell.Row, lCell.Col).SelectCells();

      Node lNode = grid1.Tree.SelectedNode;
      if (lNode == null)
        return;

      // A node with children gets exactly one of Expand or Collapse, chosen by its current state,
      // plus ExpandAll. A leaf gets none of the three.
      if (lNode.Nodes.Count > 0)
      {
        if (lNode.Expanded)
        {
          mnuExpand.Enabled = false;
          mnuCollapse.Enabled = true;
        }
        else
        {
          mnuExpand.Enabled = true;
          mnuCollapse.Enabled = false;
        }
        mnuExpandAll.Enabled = true;
      }
      else
      {
        mnuExpand.Enabled = false;
        mnuExpandAll.Enabled = false;
        mnuCollapse.Enabled = false;
      }

      // Level 0 nodes cannot be removed and cannot get a sibling inserted, since mnuInsert_Click
      // works through lNode.Parent. Add stays enabled for every node.
      if (lNode.Level == 0)
      {
        mnuRemove.Enabled = false;
        mnuInsert.Enabled = false;
      }
      else
      {
        mnuRemove.Enabled = true;
        mnuInsert.Enabled = true;
      }

      // MousePosition is in screen coordinates, which is what this Show overload takes.
      ContextMenuStrip1.Show(MousePosition.X, MousePosition.Y);
    }
  }

  private void mnuExpand_Click(object sender, EventArgs e)
  {
    Node lNode = grid1.Tree.SelectedNode;
    if (lNode != null)
    {
      lNode.Expand();
    }
  }
  private void mnuExpandAll_Click(object sender, EventArgs e)
  {
    Node lNode = grid1.Tree.SelectedNode;
    if (lNode != null)
    {
      lNode.ExpandAll();
    }
  }
  private void mnuCollapse_Click(object sender, EventArgs e)
  {
    Node lNode = grid1.Tree.SelectedNode;
    if (lNode != null)
    {
      lNode.Collapse();
    }
  }

  private void mnuAdd_Click(object sender, EventArgs e)
  {
    Node lNode = grid1.Tree.SelectedNode;
    if (lNode != null)
    {
      // Adds a child under the selected node. The menu leaves this item enabled for leaves as
      // well.
      lNode.Nodes.Add(1, "File");
    }
  }

  private void mnuInsert_Click(object sender, EventArgs e)
  {
    Node lNode = grid1.Tree.SelectedNode;
    if (lNode != null)
    {
      // The new node goes into the parent's Nodes at the selected node's Index and reuses its
      // ImageKey, so it becomes a sibling of the selected node.
      lNode.Parent.Nodes.Insert(lNode.Index, lNode.ImageKey);
    }
  }

  private void mnuRemove_Click(object sender, EventArgs e)
  {
    Node lNode = grid1.Tree.SelectedNode;
    if (lNode != null)
    {
      // The menu reaches this only for nodes below Level 0.
      lNode.Remove();
    }
  }

  private void checkBox1_CheckedChanged(object sender, EventArgs e)
  {
    grid1.Tree.ShowImages = checkBox1.Checked;
    // Refresh repaints the grid so the changed setting shows at once.
    grid1.Refresh();
  }

  private void checkBox2_CheckedChanged(object sender, EventArgs e)
  {
    grid1.Tree.ShowLines = checkBox2.Checked;
    grid1.Refresh();
  }
}
