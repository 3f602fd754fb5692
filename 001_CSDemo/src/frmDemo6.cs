/*
 * Builds and runs a demo form for picture cells. The Load handler sets up the grid and registers
 * three keyed images. It then lays out a title, a merged picture beside wrapped explanatory text,
 * a line-spacing checkbox and a member table, and locks every row except the checkbox row. A
 * change to that checkbox switches the grid's line spacing between 20 and 0 and repaints the
 * explanation cell. The menu handlers show a print preview, close the form or show an about box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CSDemo.Properties;
using SelraVex;

namespace CSDemo
{
    public partial class frmDemo6 : System.Windows.Forms.Form
    {
        public frmDemo6()
        {
            InitializeComponent();
        }

        private void frmDemo6_Load(object sender, EventArgs e)
        {
            // Redraw stays off while the grid is built, so it is not repainted after each setting;
            // the end of this method turns it back on, and without that the grid stops repainting.
            grid1.AutoRedraw = false;
            // Five columns, with column 0 hidden below, leave columns 1 to 4 for content.
            grid1.Cols = 5;
            grid1.AutoScale = true;      // 行、列会根据装入的内容进行伸缩
            grid1.DisplayClientBorder = false; // 客户区不显示凹陷边框
            grid1.MultiSelect = false;   // 设置为只能单选
            grid1.DisplayFocusRect = false;  // 不显示焦点框
            grid1.ReadonlyFocusRect = FocusRectEnum.Solid; //对于只读单元格,使用实线显示一个焦点框
            grid1.BorderStyle = BorderStyleEnum.FixedSingle; // 直线边框样式

            // 格式化单元格
            grid1.DefaultFont = new Font("Tahoma", 8);
            grid1.CheckedImage = Resources.Checked;
            grid1.UncheckedImage = Resources.Unchecked;
            grid1.BorderColor = Color.FromArgb(128, 128, 128);
            grid1.BackColorBkg = Color.White;
            grid1.GridColor = Color.White;
            grid1.DefaultRowHeight = 19;
            grid1.CellPadding = 3;
            // Starts at 20 to match the checkbox at (4,2), whose text "1" starts it checked;
            // grid1_CellChange later switches this between 20 and 0.
            grid1.LineSpacing = 20;
            grid1.AdditionalSettings = (int)AdditionalSettingEnum.FontLineSpacing;

            //  添加图片
            grid1.Images.Add(Resources.sample, "Sample");
            grid1.Images.Add(Resources.property, "Property");
            grid1.Images.Add(Resources.method, "Method");

            // 打印时居中
            grid1.PageSetup.CenterHorizontally = true;
            grid1.PageSetup.LeftMargin = 1f;
            grid1.PageSetup.RightMargin = 1.4f;

            // 设置行
            grid1.Row(0).Visible = false;
            grid1.Row(1).Height = 50;
            grid1.Row(2).Height = 150;

            // 设置列
            grid1.Column(0).Visible = false;
            grid1.Column(1).Width = 20;
            grid1.Column(2).Width = 140;
            grid1.Column(3).Width = 22;
            grid1.Column(4).Width = 450;  // 增大这个列的宽度以显示更多的文本
            Cell oCell;
            oCell = grid1.Cell(1, 2); // 设置标题
            oCell.Text = "图文并茂的表格";
            oCell.Alignment = AlignmentEnum.CenterCenter;
            oCell.FontSize = 16;
            oCell.FontBold = true;
            grid1.Range(1, 2, 1, 4).Merge();

            // 插入图片
            grid1.Cell(2, 2).SetImage("Sample");
            // Merging columns 2 and 3 gives the picture 140 + 22 = 162 units of width and row 2's
            // 150 of height.
            grid1.Range(2, 2, 2, 3).Merge();

            // 说明文字
            oCell = grid1.Cell(2, 4);
            oCell.WrapText = true;
            oCell.Alignment = AlignmentEnum.LeftCenter;

            oCell.Text = "    SelraVex可以生成图文并茂的表格。先使用Grid.Images.Add方法向图片组添加图片，每个图片要使用不同的Key，再使用Cell.SetImage(Key)方法把图片设置到具体的单元格即可。\r\n" +
                "    是否拉伸图片是由单元格的对齐方式决定的，把单元格水平或垂直方向的对齐方式设置为General，就可以在对应的方向上拉伸图片以充满整个单元格。\r\n" +
                "    CenterCenter对齐方式较为特殊，如果图片比单元格小，会按原图大小居中显示，如果图片比单元格更大，则会保持长宽比例缩小并居中显示。";

            // 设置行距
            grid1.Range(4, 1, 4, 4).Locked = true;
            oCell = grid1.Cell(4, 2);
            oCell.CellType = CellTypeEnum.CheckBox;
            oCell.Locked = false;
            // Text "1" starts the checkbox checked, in step with the LineSpacing of 20 set
            // earlier.
            oCell.Text = "1";
            oCell.Tag = "设置行距";

            // 表格
            grid1.Cell(6, 2).Text = "对象";
            grid1.Cell(6, 3).Text = "成员";
            grid1.Range(6, 3, 6, 4).Merge();

            grid1.Cell(7, 2).Text = "Grid";
            grid1.Cell(7, 3).SetImage("Property");
            grid1.Cell(7, 4).Text = "Images";

            grid1.Cell(8, 2).Text = "Images";
            grid1.Cell(8, 3).SetImage("Method");
            grid1.Cell(8, 4).Text = "Add";

            grid1.Cell(9, 2).Text = "Images";
            grid1.Cell(9, 3).SetImage("Property");
            grid1.Cell(9, 4).Text = "Count";

            grid1.Cell(10, 2).Text = "Images";
            grid1.Cell(10, 3).SetImage("Method");
            grid1.Cell(10, 4).Text = "Item";

            grid1.Cell(11, 2).Text = "Images";
            grid1.Cell(11, 3).SetImage("Method");
            grid1.Cell(11, 4).Text = "Remove";

            grid1.Cell(12, 2).Text = "Image";
            grid1.Cell(12, 3).SetImage("Property");
            grid1.Cell(12, 4).Text = "Key";

            grid1.Cell(13, 2).Text = "Image";
            grid1.Cell(13, 3).SetImage("Property");
            grid1.Cell(13, 4).Text = "Picture";

            grid1.Cell(14, 2).Text = "Image";
            grid1.Cell(14, 3).SetImage("Method");
            grid1.Cell(14, 4).Text = "SaveAs";

            grid1.Cell(15, 2).Text = "Cell";
            grid1.Cell(15, 3).SetImage("Method");
            grid1.Cell(15, 4).Text = "SetImage";

            grid1.Cell(16, 2).Text = "Cell";
            grid1.Cell(16, 3).SetImage("Property");
            grid1.Cell(16, 4).Text = "ImageKey";

            grid1.Range(7, 3, 16, 3).Alignment = AlignmentEnum.CenterCenter; // 把图片设置为居中显示，不拉伸图片
            // Draws a thin frame around the table in rows 6 to 16, then a thin line under its
            // header row, then a dotted divider to the right of the object column.
            grid1.Range(6, 2, 16, 4).set_Borders(EdgeEnum.Outside, LineStyleEnum.Thin);
            grid1.Range(6, 2, 6, 4).set_Borders(EdgeEnum.Bottom, LineStyleEnum.Thin);
            grid1.Cell(6, 2).set_Border(EdgeEnum.Right, LineStyleEnum.Thin);
            grid1.Range(7, 2, 16, 2).set_Borders(EdgeEnum.Right, LineStyleEnum.Dot);

            // Locks every row from 1 to Rows - 1 except row 4, so the unlocked checkbox stays
            // usable; hidden row 0 is skipped.
            for (int i = 1; i < grid1.Rows; i++)
            {
                if (i != 4)
                {
                    grid1.Row(i).Locked = true;
                }
            }

            grid1.AutoRedraw = true;
            grid1.Refresh();
        }

        private void frmDemo6_Resize(object sender, EventArgs e)
        {
            // 表格尺寸跟随窗体客户区
            grid1.Size = this.ClientSize;
        }

        private void mnuPrintPreview_Click(object sender, EventArgs e)
        {
            try
            {
                // Any exception from the preview is caught and shown in a stop-icon message box
                // instead of leaving this handler.
                grid1.PrintPreview();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "演示", MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
        }

        private void mnuQuit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void mnuAbout_Click(object sender, EventArgs e)
        {
            MessageBox.Show("本例程演示如何使用在单元格中插入图片。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        private void grid1_CellChange(object Sender, Grid.CellChangeEventArgs e)
        {
            // The event can be raised for any cell, so only a change at row 4, column 2 alters the
            // spacing.
            if (e.Row == 4 && e.Col == 2)
            {
                if (grid1.Cell(4, 2).BooleanValue)
                {
                    grid1.LineSpacing = 20;
                }
                else
                {
                    grid1.LineSpacing = 0;
                }
                // The wrapped multi-line text in (2,4) is what the spacing visibly affects, so
                // that cell is repainted to show the new value.
                grid1.Cell(2, 4).Refresh();  // 重绘单元格
            }
        }
    }
}
