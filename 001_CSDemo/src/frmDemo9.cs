/*
 * Sets up a demo window whose grid is styled, filled with labels and given print titles, then
 * shown through the print preview menu item. The Load handler configures the grid once, with
 * redraw turned off. After that, the menu handlers swap the colour theme, toggle the corner cell
 * text, open the preview, show a message or close the form. The three colour handlers share the
 * check marks of their items and keep exactly one of them checked.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CSDemo {
	/// <summary>
	/// Summary description for frmDemo9.
	/// </summary>
	public class frmDemo9 : Form {
		private System.ComponentModel.IContainer components = null;

		private SelraVex.Grid grid1;
		internal System.Windows.Forms.MenuStrip MenuStrip1;
		internal System.Windows.Forms.ToolStripMenuItem mnuFile;
		internal System.Windows.Forms.ToolStripMenuItem mnuPrintPreview;
		internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
		internal System.Windows.Forms.ToolStripMenuItem mnuAbout;
		private ToolStripMenuItem mnuColor;
		private ToolStripMenuItem mnuColor1;
		private ToolStripMenuItem mnuColor2;
		private ToolStripMenuItem mnuColor3;
		private ToolStripMenuItem mnuDisplayArrow;
		private ToolStripSeparator toolStripMenuItem1;
		public frmDemo9() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Runs when the form loads, after InitializeComponent has created the grid, so the font
		/// set here replaces the one from the designer code. Redraw stays off until every property
		/// and cell is set, and then one Refresh paints the result.
		/// </summary>
		private void frmDemo9_Load(System.Object sender, System.EventArgs e) {
			grid1.AutoRedraw = false;
			grid1.AutoScale = true;
			grid1.BoldFixedCell = false;
			grid1.DisplayClientBorder = false;
			grid1.FixedRowColStyle = SelraVex.FixedRowColStyleEnum.VisualStyles;
			grid1.ScrollBarStyle = SelraVex.ScrollBarStyleEnum.XPStyle;
			grid1.BorderStyle = SelraVex.BorderStyleEnum.FixedSingle;
			grid1.BorderColor = Color.FromArgb(101, 147, 207);
			grid1.BackColorFixed = Color.FromArgb(229, 236, 244);
			grid1.BackColorFixedSel = Color.FromArgb(229, 236, 244);
			grid1.BackColorSel = Color.FromArgb(192, 192, 192);
			grid1.SelectionBorderColor = Color.White;
			grid1.GridColor = Color.FromArgb(208, 215, 229);
			grid1.BackColorBkg = Color.White;
			grid1.BackColorScrollBar = Color.FromArgb(235, 242, 250);
			grid1.DefaultFont = new Font("Times New Roman", 10.5f, FontStyle.Regular);
			grid1.PageSetup.TopMargin = 1.5f;
			grid1.PageSetup.BottomMargin = 2.4f;
			grid1.PageSetup.FooterMargin = 2;
			grid1.PageSetup.CenterHorizontally = true;
			grid1.PageSetup.PrintGridLines = true;
			grid1.PageSetup.PrintFixedRow = true;
			// 101 rows give header row 0 plus data rows 1 to 100, and 7 columns give the narrow
			// column 0 plus columns 1 to 6.
			grid1.Rows = 101;
			grid1.Cols = 7;
			grid1.DefaultRowHeight = 22;
			grid1.Column(0).Width = 22;
			for (int i = 1; i <= 6; i++) {
				grid1.Column(i).Width = 96;
				// Header letters come from character codes: i = 1 gives 65, which is 'A', and i =
				// 6 gives 70, which is 'F'.
				grid1.Cell(0, i).Text = Convert.ToChar(64 + i).ToString();
			}
			for (int i = 1; i < 101; i++) {
				grid1.Cell(i, 1).Text = "Row " + i.ToString();
			}
			grid1.AutoRedraw = true;
			grid1.Refresh();

			grid1.Images.Add(Properties.Resources.logo, "logo");

			//Image title
			grid1.ReportTitles.Add(new SelraVex.ReportTitle());
			// Titles are addressed in the order they were added, counting from 1, so Item(1) is
			// the image title; its key ties it to the image registered just above.
			grid1.ReportTitles.Item(1).ImageKey = "logo";

			//Main title
			grid1.ReportTitles.Add(new SelraVex.ReportTitle("Main Report Title", new Font("Times New Roman", 20, FontStyle.Regular), HorizontalAlignment.Center, Color.Black, true, 0));

			// Foot line
			grid1.ReportTitles.Add(new SelraVex.ReportTitle("Date: &D|Test|Page &P of &N", new Font("Times New Roman", 10.5f, FontStyle.Regular), HorizontalAlignment.Left, Color.Black, true, 0));
			// Item(3) is the third title added, the foot line.
			grid1.ReportTitles.Item(3).AlignTo = SelraVex.AlignToEnum.Grid;

		}

		#region Windows Form Designer generated code
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			this.grid1 = new SelraVex.Grid();
			this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
			this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuPrintPreview = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripMenuItem1 = new ToolStripSeparator();
			this.mnuColor = new ToolStripMenuItem();
			this.mnuDisplayArrow = new ToolStripMenuItem();
			this.mnuColor1 = new ToolStripMenuItem();
			this.mnuColor2 = new ToolStripMenuItem();
			this.mnuColor3 = new ToolStripMenuItem();
			this.MenuStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// grid1
			// 
			this.grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
			this.grid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grid1.Location = new System.Drawing.Point(0, 25);
			this.grid1.MouseWheelSpeed = 3;
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(639, 421);
			this.grid1.TabIndex = 0;
			// 
			// MenuStrip1
			// 
			this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.mnuAbout});
			this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
			this.MenuStrip1.Name = "MenuStrip1";
			this.MenuStrip1.Size = new System.Drawing.Size(639, 25);
			this.MenuStrip1.TabIndex = 5;
			this.MenuStrip1.Text = "MenuStrip1";
			// 
			// mnuFile
			// 
			this.mnuFile.DropDownItems.AddRange(new ToolStripItem[] {
				this.mnuColor,
				this.mnuDisplayArrow,
				this.toolStripMenuItem1,
				this.mnuPrintPreview,
				this.mnuQuit});
			this.mnuFile.Name = "mnuFile";
			this.mnuFile.Size = new System.Drawing.Size(58, 21);
			this.mnuFile.Text = "文件(&F)";
			// 
			// mnuPrintPreview
			// 
			this.mnuPrintPreview.Name = "mnuPrintPreview";
			this.mnuPrintPreview.Size = new System.Drawing.Size(152, 22);
			this.mnuPrintPreview.Text = "打印预览";
			this.mnuPrintPreview.Click += new System.EventHandler(this.mnuPrintPreview_Click);
			// 
			// mnuQuit
			// 
			this.mnuQuit.Name = "mnuQuit";
			this.mnuQuit.Size = new System.Drawing.Size(152, 22);
			this.mnuQuit.Text = "退出(&Q)";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			// 
			// mnuAbout
			// 
			this.mnuAbout.Name = "mnuAbout";
			this.mnuAbout.Size = new System.Drawing.Size(60, 21);
			this.mnuAbout.Text = "关于(&A)";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			// 
			// toolStripMenuItem1
			// 
			this.toolStripMenuItem1.Name = "toolStripMenuItem1";
			this.toolStripMenuItem1.Size = new System.Drawing.Size(149, 6);
			// 
			// mnuColor
			// 
			this.mnuColor.DropDownItems.AddRange(new ToolStripItem[] {
				this.mnuColor1,
				this.mnuColor2,
				this.mnuColor3});
			this.mnuColor.Name = "mnuColor";
			this.mnuColor.Size = new System.Drawing.Size(152, 22);
			this.mnuColor.Text = "颜色";
			// 
			// mnuDisplayArrow
			// 
			this.mnuDisplayArrow.Checked = true;
			this.mnuDisplayArrow.CheckState = CheckState.Checked;
			this.mnuDisplayArrow.Name = "mnuDisplayArrow";
			this.mnuDisplayArrow.Size = new System.Drawing.Size(152, 22);
			this.mnuDisplayArrow.Text = "显示箭头";
			this.mnuDisplayArrow.Click += new System.EventHandler(this.mnuDisplayArrow_Click);
			// 
			// mnuColor1
			// 
			this.mnuColor1.Checked = true;
			this.mnuColor1.CheckState = CheckState.Checked;
			this.mnuColor1.Name = "mnuColor1";
			this.mnuColor1.Size = new System.Drawing.Size(152, 22);
			this.mnuColor1.Text = "浅蓝";
			this.mnuColor1.Click += new System.EventHandler(this.mnuColor1_Click);
			// 
			// mnuColor2
			// 
			this.mnuColor2.Name = "mnuColor2";
			this.mnuColor2.Size = new System.Drawing.Size(152, 22);
			this.mnuColor2.Text = "浅绿";
			this.mnuColor2.Click += new System.EventHandler(this.mnuColor2_Click);
			// 
			// mnuColor3
			// 
			this.mnuColor3.Name = "mnuColor3";
			this.mnuColor3.Size = new System.Drawing.Size(152, 22);
			this.mnuColor3.Text = "浅紫";
			this.mnuColor3.Click += new System.EventHandler(this.mnuColor3_Click);
			// 
			// frmDemo9
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(639, 446);
			this.Controls.Add(this.grid1);
			this.Controls.Add(this.MenuStrip1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDemo9";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo9 - 报表标题";
			this.Load += new System.EventHandler(this.frmDemo9_Load);
			this.MenuStrip1.ResumeLayout(false);
			this.MenuStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		private void frmDemo9_Resize(object sender, System.EventArgs e) {
			grid1.Size = ClientSize;
		}

		private void mnuPrintPreview_Click(object sender, System.EventArgs e) {
			grid1.PrintPreview();
		}

		private void mnuQuit_Click(object sender, System.EventArgs e) {
			Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e) {
			MessageBox.Show("本例程演示如何设置报表标题，请点击 [打印预览] 菜单观看效果。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}

		/// <summary>
		/// Each colour handler clears the other two check marks and sets its own, so the three
		/// items work as a single choice. This palette repeats the values from Load, so picking it
		/// restores the starting look. The colours change with redraw off and are painted by one
		/// Refresh.
		/// </summary>
		private void mnuColor1_Click(object sender, System.EventArgs e) {
			mnuColor1.Checked = true;
			mnuColor2.Checked = false;
			mnuColor3.Checked = false;
			grid1.AutoRedraw = false;
			grid1.BorderColor = Color.FromArgb(101, 147, 207);
			grid1.BackColorFixed = Color.FromArgb(229, 236, 244);
			grid1.BackColorFixedSel = Color.FromArgb(229, 236, 244);
			grid1.BackColorScrollBar = Color.FromArgb(235, 242, 250);
			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		/// <summary>
		/// Same steps as mnuColor1_Click, with a different set of colour values.
		/// </summary>
		private void mnuColor2_Click(object sender, System.EventArgs e) {
			mnuColor1.Checked = false;
			mnuColor2.Checked = true;
			mnuColor3.Checked = false;
			grid1.AutoRedraw = false;
			grid1.BorderColor = Color.FromArgb(86, 153, 165);
			grid1.BackColorFixed = Color.FromArgb(230, 240, 242);
			grid1.BackColorFixedSel = Color.FromArgb(230, 240, 242);
			grid1.BackColorScrollBar = Color.FromArgb(238, 245, 247);
			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		private void mnuColor3_Click(object sender, System.EventArgs e) {
			mnuColor1.Checked = false;
			mnuColor2.Checked = false;
			mnuColor3.Checked = true;
			grid1.AutoRedraw = false;
			grid1.BorderColor = Color.FromArgb(128, 128, 192);
			grid1.BackColorFixed = Color.FromArgb(240, 240, 247);
			grid1.BackColorFixedSel = Color.FromArgb(240, 240, 247);
			grid1.BackColorScrollBar = Color.FromArgb(240, 240, 247);
			grid1.AutoRedraw = true;
			grid1.Refresh();
		}

		/// <summary>
		/// The item does not check itself on click, so this handler flips Checked by hand and
		/// writes a different text into corner cell (0, 0) for each state.
		/// </summary>
		private void mnuDisplayArrow_Click(object sender, System.EventArgs e) {
			if (mnuDisplayArrow.Checked) {
				mnuDisplayArrow.Checked = false;
				grid1.Cell(0, 0).Text = " ";
			} else {
				mnuDisplayArrow.Checked = true;
				grid1.Cell(0, 0).Text = "";
			}
		}
	}
}
