/*
 * Fills a grid with 30 tasks that have random progress and rating values, and draws progress bars
 * and star ratings itself in the grid's owner-draw callback. Load fills and styles the grid with
 * redrawing turned off, then turns redrawing back on. After that, each cell paint calls
 * grid1_OwnerDrawCell, which reads the cell's text values back from the grid to decide what to
 * draw. The star image is set in Load, used by the draw handler and released in Dispose. The menu
 * items close the form, show an about box or open a print preview.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CSDemo.Properties;
using SelraVex;

namespace CSDemo {
    public class frmDemo11 : Form {
        // 星星图像资源，用于绘制评分。
        private Image mStarImage;

        private System.ComponentModel.IContainer components;
        private Grid grid1;
        internal MenuStrip MenuStrip1;
        internal ToolStripMenuItem mnuFile;
        internal ToolStripMenuItem mnuPrintPreview;
        internal ToolStripMenuItem mnuQuit;
        internal ToolStripMenuItem mnuAbout;

        public frmDemo11() {
            InitializeComponent();
        }

        private void frmDemo11_Load(object sender, EventArgs e) {
            mStarImage = Resources.star;

            // 防止不必要的重绘。
            grid1.AutoRedraw = false;

            // One header row plus the 30 task rows filled by the loop below.
            grid1.Rows = 31;
            grid1.Cols = 4;
            grid1.AutoScale = true;

            // 显示行号。
            grid1.DisplayRowNumber = true;

            // 固定区单元格不使用粗边框。
            grid1.BoldFixedCell = false;

            // 将ReadonlyFocusRect设成None，不显示光标。
            grid1.ReadonlyFocusRect = FocusRectEnum.None;

            // 使用OwnerDraw模式。
            grid1.DrawMode = DrawModeEnum.OwnerDraw;

            // 自动将固定区最后一列拉伸到客户区右端。
            grid1.ExtendLastCol = true;

            grid1.DefaultRowHeight = 26;

            // 设置打印参数，使得打印时网格线和固定区显示。
            grid1.PageSetup.PrintFixedRow = true;
            grid1.PageSetup.PrintGridLines = true;

            grid1.Column(0).Visible = false;
            grid1.Column(1).Width = 90;
            grid1.Column(2).Width = 420;
            grid1.Column(3).Width = 90;
            grid1.Column(1).Alignment = AlignmentEnum.CenterCenter;
            grid1.Range(0, 1, 0, 3).Alignment = AlignmentEnum.CenterCenter;
            grid1.Cell(0, 1).Text = "任务";
            grid1.Cell(0, 2).Text = "进度";
            grid1.Cell(0, 3).Text = "评分";

            Random rnd = new Random();
            for (int i = 1; i <= 30; i++) {
                grid1.Cell(i, 1).Text = "Task " + i.ToString("00");
                // NextDouble is in [0,1), so the product is in [0,80) and Convert.ToInt32 rounds
                // it to 0..80, giving progress 20..100.
                grid1.Cell(i, 2).Text = Convert.ToString(20 + Convert.ToInt32(rnd.NextDouble() * 80));
                // Gives ratings 1..5, since 1 plus a rounded value from [0,4) falls in that range.
                grid1.Cell(i, 3).Text = Convert.ToString(1 + Convert.ToInt32(rnd.NextDouble() * 4));
            }

            grid1.HideGridLines = true;
            grid1.CellBorderColor = Color.FromArgb(210, 210, 210);
            // Covers every data cell: rows 1..30 and columns 1..3.
            grid1.Range(1, 1, grid1.Rows - 1, grid1.Cols - 1).BackColor = Color.White;
            grid1.Range(1, 1, grid1.Rows - 1, grid1.Cols - 1).set_Borders(EdgeEnum.InsideHorizontal, LineStyleEnum.Thin);

            grid1.Locked = true;

            grid1.AutoRedraw = true;
            grid1.Refresh();
        }

        private void frmDemo11_Resize(object sender, EventArgs e) {
            grid1.Size = this.ClientSize;
        }

        private void grid1_OwnerDrawCell(object Sender, Grid.OwnerDrawCellEventArgs e) {
            // Row 0 holds the titles and gets no custom drawing here.
            if (e.Row == 0) {
                return;
            }

            switch (e.Col) {
                case 1: {
                        // A task with progress of at least 70 and a rating of at least 4 gets a
                        // 3-pixel red stripe on its left edge. Unlike columns 2 and 3, this case
                        // does not set e.Handled.
                        if ((grid1.Cell(e.Row, 2).IntegerValue >= 70) &&
                           (grid1.Cell(e.Row, 3).IntegerValue >= 4)) {
                            e.Graphics.FillRectangle(Brushes.Red, new RectangleF(e.Bounds.Left, e.Bounds.Top, 3, e.Bounds.Height));
                        }
                        break;
                    }
                case 2: {
                        // 绘制进度。

                        // 先缩小矩形区域，使得进度条两侧及上下显示空白。
                        Rectangle rc = e.Bounds;
                        // Shrinks the width by 4 and the height by 14, so a 26-pixel row gives a
                        // 12-pixel bar.
                        rc.Inflate(-2, -7);

                        // 宽度乘进度百分比。
                        rc.Width = Convert.ToInt32((rc.Width - 2) * grid1.Cell(e.Row, e.Col).SingleValue / 100);

                        // 绘制进度条。
                        e.Graphics.FillRectangle(Brushes.DodgerBlue, rc);

                        // 标记为已处理。
                        e.Handled = true;
                        break;
                    }
                case 3: {
                        // 绘制星星。
                        int top = e.Bounds.Top + (e.Bounds.Height - 13) / 2;
                        int left = e.Bounds.Left + 2;
                        // Draws at most 5 stars, 12 pixels apart. A rating of 3 puts stars at
                        // Left+2, Left+14 and Left+26.
                        for (int i = 0; i <= Math.Min(grid1.Cell(e.Row, e.Col).IntegerValue, 5) - 1; i++) {
                            e.Graphics.DrawImage(mStarImage, left, top);
                            left += 12;
                        }

                        // 标记为已处理。
                        e.Handled = true;
                        break;
                    }
            }
        }

        private void mnuQuit_Click(object sender, EventArgs e) {
            this.Close();
        }

        private void mnuAbout_Click(object sender, EventArgs e) {
            MessageBox.Show("本例程演示如何使用OwnerDraw模式", "演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        private void mnuPrintPreview_Click(object sender, EventArgs e) {
            grid1.PrintPreview();
        }

        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            // Releases the star image set in Load as well as the designer components.
            mStarImage.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Besides the layout, this wires up the Load handler and the grid's OwnerDrawCell handler.
        /// Without them, no setup or custom drawing happens.
        /// </summary>
        private void InitializeComponent() {
            this.grid1 = new Grid();
            this.MenuStrip1 = new MenuStrip();
            this.mnuFile = new ToolStripMenuItem();
            this.mnuPrintPreview = new ToolStripMenuItem();
            this.mnuQuit = new ToolStripMenuItem();
            this.mnuAbout = new ToolStripMenuItem();
            this.MenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // grid1
            // 
            this.grid1.DefaultFont = new Font("Tahoma", 8F);
            this.grid1.Dock = DockStyle.Fill;
            this.grid1.Location = new Point(0, 25);
            this.grid1.Name = "grid1";
            this.grid1.Size = new Size(639, 421);
            this.grid1.TabIndex = 0;
            this.grid1.OwnerDrawCell += new Grid.OwnerDrawCellEventHandler(this.grid1_OwnerDrawCell);
            // 
            // MenuStrip1
            // 
            this.MenuStrip1.Items.AddRange(new ToolStripItem[] {
                this.mnuFile,
                this.mnuAbout});
            this.MenuStrip1.Location = new Point(0, 0);
            this.MenuStrip1.Name = "MenuStrip1";
            this.MenuStrip1.Size = new Size(639, 25);
            this.MenuStrip1.TabIndex = 5;
            this.MenuStrip1.Text = "MenuStrip1";
            // 
            // mnuFile
            // 
            this.mnuFile.DropDownItems.AddRange(new ToolStripItem[] {
                this.mnuPrintPreview,
                this.mnuQuit});
            this.mnuFile.Name = "mnuFile";
            this.mnuFile.Size = new Size(58, 21);
            this.mnuFile.Text = "文件(&F)";
            // 
            // mnuPrintPreview
            // 
            this.mnuPrintPreview.Name = "mnuPrintPreview";
            this.mnuPrintPreview.Size = new Size(124, 22);
            this.mnuPrintPreview.Text = "打印预览";
            this.mnuPrintPreview.Click += new EventHandler(this.mnuPrintPreview_Click);
            // 
            // mnuQuit
            // 
            this.mnuQuit.Name = "mnuQuit";
            this.mnuQuit.Size = new Size(124, 22);
            this.mnuQuit.Text = "退出(&Q)";
            this.mnuQuit.Click += new EventHandler(this.mnuQuit_Click);
            // 
            // mnuAbout
            // 
            this.mnuAbout.Name = "mnuAbout";
            this.mnuAbout.Size = new Size(60, 21);
            this.mnuAbout.Text = "关于(&A)";
            this.mnuAbout.Click += new EventHandler(this.mnuAbout_Click);
            // 
            // frmDemo11
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(639, 446);
            this.Controls.Add(this.grid1);
            this.Controls.Add(this.MenuStrip1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmDemo11";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Demo11 - OwnerDraw";
            this.Load += new EventHandler(this.frmDemo11_Load);
            this.MenuStrip1.ResumeLayout(false);
            this.MenuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
