/*
 * Builds a demo window around one grid: it sets the grid up as a small order table, fills it with
 * eight data rows and keeps a price times quantity amount column and a frozen totals row up to
 * date as the user edits. The constructor creates the controls through InitializeComponent, which
 * also wires the Load, CellChange and menu handlers. Load then sets layout, masks, captions and
 * data while redraw is off, sorts by the amount column and redraws once. Afterwards, editing price
 * or quantity in a data row triggers CellChange, which recomputes that row's amount and the
 * totals.
 */
using System;

using SelraVex;

namespace CSDemo
{
    /// <summary>
    /// Window that shows a sortable order grid with a computed amount column and a totals row.
    /// </summary>
    public class frmDemo7 : System.Windows.Forms.Form
    {
        

        private System.ComponentModel.IContainer components;
        private SelraVex.Grid grid1;

        internal System.Windows.Forms.MenuStrip MenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem mnuFile;
        internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
        internal System.Windows.Forms.ToolStripMenuItem mnuAbout;

        /// <summary>
        /// InitializeComponent must run here so grid1 exists before the Load handler configures it.
        /// </summary>
        public frmDemo7()
        {

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();


        }

        void frmDemo7_Load(object sender, System.EventArgs e)
        {
            //Load demonstration data into the grid control.

            //Prevent continuous screen update as we manipulate the grid control.
            grid1.AutoRedraw = false;

            //Set the flexsetting of the grid control so users can interact with the grid to
            //select cells, change columns width, print etc.
            grid1.AllowUserPaste = SelraVex.ClipboardDataEnum.None;
            grid1.AllowUserResizing = SelraVex.ResizeEnum.Rows;
            // 允许用户排序
            grid1.AllowUserSort = true;
            // Row-only resizing, row selection, user sorting and no paste make this a
            // browse-and-sort table rather than a free-form sheet.
            grid1.AutoScale = true;
            grid1.DisplayFocusRect = false;
            grid1.ExtendLastCol = true;
            grid1.SelectionMode = SelraVex.SelectionModeEnum.ByRow;
            grid1.FixedRowColStyle = SelraVex.FixedRowColStyleEnum.Light3D;
            grid1.SortIndicatorColor = System.Drawing.Color.White;
            grid1.BoldFixedCell = false;
            grid1.CommentWindowWidth = 250; 
            //Let's make it a small grid.
            grid1.Rows = 11;
            grid1.Cols = 6;
            // Rows 0 and 1 are the two header rows, rows 2 to 9 hold data, and the last row, 10,
            // is frozen so sorting leaves it at the bottom.
            grid1.FixedRows = 2;
            // 一行固定行
            grid1.FrozenBottomRows = 1;

            //Let's create some headings.
            grid1.Range(0,0,1,0).Merge();
            // Columns 0 to 2 each merge their two header rows into one tall caption, while row 0
            // across columns 3 to 5 becomes a single group caption over the three figure columns
            // of row 1.
            grid1.Range(0,1,1,1).Merge();
            grid1.Range(0,2,1,2).Merge();
            grid1.Range(0,3,0,5).Merge();

            //Set the alignment of some cells.
            grid1.Range(0,1,1,5).Alignment=SelraVex.AlignmentEnum.CenterCenter;
            // Rows-1 is the frozen totals row; the label sits in column 3 so the totals land under
            // quantity and amount.
            grid1.Cell(grid1.Rows-1,3).Text="合计：";
            grid1.Cell(grid1.Rows-1,3).Comment="这是一个冻结行，不参与排序，会一直显示在表格的底部。";
            grid1.Cell(grid1.Rows-1,3).Alignment=SelraVex.AlignmentEnum.RightCenter;

            // The totals row takes the fixed-cell back color and is locked, so its values come
            // only from the CellChange sums.
            grid1.Range(grid1.Rows-1,1,grid1.Rows-1,5).BackColor=grid1.BackColorFixed;
            grid1.Range(grid1.Rows-1,1,grid1.Rows-1,5).Locked=true;
            grid1.Range(grid1.Rows-1,1,grid1.Rows-1,5).FontBold=true;
            //Set the columns width of the grid.
            grid1.Column(0).Width = 18; 
            grid1.Column(1).Width = 190; 
            grid1.Column(2).Width = 180; 
            grid1.Column(3).Width = 80; 
            grid1.Column(4).Width = 80; 
            grid1.Column(5).Width = 80; 
            grid1.Column(3).Alignment = SelraVex.AlignmentEnum.RightCenter;
            grid1.Column(4).Alignment = SelraVex.AlignmentEnum.RightCenter;
            grid1.Column(5).Alignment = SelraVex.AlignmentEnum.RightCenter;

            // Price, quantity and amount accept numbers only; price and amount show two decimals,
            // quantity none.
            grid1.Column(3).Mask = MaskEnum.Numeric;
            grid1.Column(4).Mask = MaskEnum.Numeric;
            grid1.Column(5).Mask = MaskEnum.Numeric;

            grid1.Column(3).DecimalLength = 2;
            grid1.Column(5).DecimalLength = 2;
            // Amount is locked because CellChange writes it from price times quantity.
            grid1.Column(5).Locked = true;


            //Add some captions.
            grid1.Cell(0,1).Text="组件名称";
            grid1.Cell(0,2).Text="公司";
            grid1.Cell(0,3).Text="定单";
            grid1.Cell(1,3).Text="单价";
            grid1.Cell(1,4).Text="数量";
            grid1.Cell(1,5).Text="金额";


            //Add some rows of data.
            grid1.Cell(2,1).Text="Spread V6.0";
            grid1.Cell(2,2).Text="FarPoint Technologies";
            grid1.Cell(2,3).Text="592";
            grid1.Cell(2,4).Text="6";

            grid1.Cell(3,1).Text="VSFlexGrid Pro V8.0 Q4 2003";
            grid1.Cell(3,2).Text="ComponentOne";
            grid1.Cell(3,3).Text="389";
            grid1.Cell(3,4).Text="4";

            grid1.Cell(4,1).Text="True DBGrid Pro";
            grid1.Cell(4,2).Text="ComponentOne";
            grid1.Cell(4,3).Text="389";
            grid1.Cell(4,4).Text="2";

            grid1.Cell(5,1).Text="itGrid";
            grid1.Cell(5,2).Text="it-partners.com";
            grid1.Cell(5,3).Text="579";
            grid1.Cell(5,4).Text="3";

            grid1.Cell(6,1).Text="Janus GridEX";
            grid1.Cell(6,2).Text="Janus Systems";
            grid1.Cell(6,3).Text="320";
            grid1.Cell(6,4).Text="5";

            grid1.Cell(7,1).Text="#Grid V2.0";
            grid1.Cell(7,2).Text="Data Dynamics";
            grid1.Cell(7,3).Text="291";
            grid1.Cell(7,4).Text="1";

            grid1.Cell(8,1).Text="ExpressQuantumGrid Suite V4.5.1";
            grid1.Cell(8,2).Text="Developer Express";
            grid1.Cell(8,3).Text="341";
            grid1.Cell(8,4).Text="3";

            grid1.Cell(9,1).Text="SelraVex Grid Control";
            grid1.Cell(9,2).Text="SelraVex Technologies";
            grid1.Cell(9,3).Text="159";
            grid1.Cell(9,4).Text="1";

            // Sorts the data rows by amount and shows an ascending sort indicator on that column
            // header.
            grid1.Column(5).Sort(SortEnum.Ascending);
            grid1.Column(5).UserSortIndicator=SortIndicatorEnum.Ascending;

            


            // Redraw was turned off at the start of Load, so switching it back on and refreshing
            // paints every change at once.
            grid1.AutoRedraw = true;
            grid1.Refresh();


        }

        void frmDemo7_Resize(object sender, System.EventArgs e)
        {
            grid1.Size=ClientSize;
        }

        private void grid1_CellChange(object Sender, SelraVex.Grid.CellChangeEventArgs e)
        {
            // Only data rows react; header rows and the totals row at Rows-1 are excluded.
            if (e.Row>=grid1.FixedRows && e.Row<=grid1.Rows-2)
            {

                if (e.Col==3)
                {
                    // An empty price or quantity blanks the amount rather than writing zero; for
                    // example price 592 and quantity 6 give 3552.
                    if (grid1.Cell(e.Row,3).Text!="" && grid1.Cell(e.Row,4).Text!="")
                    {
                        float TempResult=grid1.Cell(e.Row,3).SingleValue*grid1.Cell(e.Row,4).SingleValue;
                        grid1.Cell(e.Row,5).Text=TempResult.ToString();
                    }
                    else
                    {
                        grid1.Cell(e.Row,5).Text="";
                    }
                    // Only the amount total needs redoing after a price edit, since quantities did
                    // not change.
                    float SubTotal=0;
                    for (int i=grid1.FixedRows;i<=grid1.Rows-2;i++)
                    {
                        SubTotal+=grid1.Cell(i,5).SingleValue;
                    }
                    grid1.Cell(grid1.Rows-1,5).Text=SubTotal.ToString();

                }
                if (e.Col==4)
                {
                    if (grid1.Cell(e.Row,3).Text!="" && grid1.Cell(e.Row,4).Text!="")
                    {
                        float TempResult=grid1.Cell(e.Row,3).SingleValue*grid1.Cell(e.Row,4).SingleValue;
                        grid1.Cell(e.Row,5).Text=TempResult.ToString();
                    }
                    else
                    {
                        grid1.Cell(e.Row,5).Text="";
                    }
                    // Quantity total is summed as whole numbers, then the amount total is rebuilt
                    // because this row's amount just changed.
                    long SubTotal=0;
                    for (int i=grid1.FixedRows;i<=grid1.Rows-2;i++)
                    {
                        SubTotal+=grid1.Cell(i,4).LongValue;
                    }
                    grid1.Cell(grid1.Rows-1,4).Text=SubTotal.ToString();
                    float TempResult2=0;
                    for (int i=grid1.FixedRows;i<=grid1.Rows-2;i++)
                    {
                        TempResult2+=grid1.Cell(i,5).SingleValue;
                    }
                    grid1.Cell(grid1.Rows-1,5).Text=TempResult2.ToString();

                }
            }
        }




        private void mnuQuit_Click(object sender, System.EventArgs e)
        {
            // Closing the form also runs Dispose below.
            Close();
        }

        private void mnuAbout_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.MessageBox.Show("本例程演示如何对表格内容进行排序。","演示",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Warning);        
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Managed components are released only when called through Dispose, not from the
            // finalizer.
            if( disposing )
            {
                // components is declared but not assigned in InitializeComponent, so it can be
                // null here.
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        
 
        /// <summary>
        /// Creates the grid and menu, docks the grid to fill the client area, wires the event
        /// handlers and fixes the window as a non-resizable centered dialog.
        /// </summary>
        private void InitializeComponent()
        {
            grid1 = new SelraVex.Grid();
            MenuStrip1 = new System.Windows.Forms.MenuStrip();
            mnuFile = new System.Windows.Forms.ToolStripMenuItem();
            mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
            mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
            MenuStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // grid1
            // 
            grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
            grid1.Dock = System.Windows.Forms.DockStyle.Fill;
            grid1.Location = new System.Drawing.Point(0, 25);
            grid1.Name = "grid1";
            grid1.Size = new System.Drawing.Size(639, 421);
            grid1.TabIndex = 0;
            grid1.CellChange += new SelraVex.Grid.CellChangeEventHandler(grid1_CellChange);
            // 
            // MenuStrip1
            // 
            MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuFile, mnuAbout });
            MenuStrip1.Location = new System.Drawing.Point(0, 0);
            MenuStrip1.Name = "MenuStrip1";
            MenuStrip1.Size = new System.Drawing.Size(639, 25);
            MenuStrip1.TabIndex = 3;
            MenuStrip1.Text = "MenuStrip1";
            // 
            // mnuFile
            // 
            mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { mnuQuit });
            mnuFile.Name = "mnuFile";
            mnuFile.Size = new System.Drawing.Size(58, 21);
            mnuFile.Text = "文件(&F)";
            // 
            // mnuQuit
            // 
            mnuQuit.Name = "mnuQuit";
            mnuQuit.Size = new System.Drawing.Size(118, 22);
            mnuQuit.Text = "退出(&Q)";
            mnuQuit.Click += new System.EventHandler(mnuQuit_Click);
            // 
            // mnuAbout
            // 
            mnuAbout.Name = "mnuAbout";
            mnuAbout.Size = new System.Drawing.Size(60, 21);
            mnuAbout.Text = "关于(&A)";
            mnuAbout.Click += new System.EventHandler(mnuAbout_Click);
            // 
            // frmDemo7
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(639, 446);
            Controls.Add(grid1);
            Controls.Add(MenuStrip1);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmDemo7";
            ShowInTaskbar = false;
            SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Demo7 - 排序";
            Load += new System.EventHandler(frmDemo7_Load);
            MenuStrip1.ResumeLayout(false);
            MenuStrip1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
