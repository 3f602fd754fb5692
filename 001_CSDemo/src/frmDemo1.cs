/*
 * Demonstrates per-column cell types on grid1, with a second grid hosted in a custom drop-down
 * serving as the list for the ComboBox column. The constructor builds demoTable first, because
 * dropdownGrid binds to it, and builds dropDown before Load attaches it to grid1's ComboBox(2).
 * Picking a row in dropdownGrid writes that row's ID into the combo, and grid1_ComboDropDown
 * preselects a row when the drop-down opens. Header cells 1 and 6 are owner-drawn with an icon and
 * text through user32 calls, and a menu command fills 5000 rows at once.
 */
using System;using System.Collections.Generic;using System.ComponentModel;using System.Data;using System.Drawing;using System.Runtime.InteropServices;using System.Windows.Forms;
namespace CSDemo
{
	public class frmDemo1:Form
	{
		//定义数据结构
		struct RECT
		{
			public int Left;
			public int Top;
			public int Right;
			public int Bottom;
		}

		//声明系统API
		const int DI_NORMAL = 0x0003; //3
		private System.Drawing.Icon m_IconNote;
		private System.Drawing.Icon m_IconEarth;
		const int DT_CALCRECT = 1024; //&H400
		const int DT_SINGLELINE = 32; //&H20
		const int DT_VCENTER = 4; //&H4
		private SelraVex.Grid dropdownGrid;
		private ToolStripDropDown dropDown;
		private System.Data.DataTable demoTable;
		/// <summary>
		/// With DT_CALCRECT, DrawText measures instead of drawing and sets the rectangle to fit the
		/// text; since Left starts at 0, Right is the text width in pixels.
		/// </summary>
		private static int GetTextWidth(IntPtr hDC, string Text)
		{
			RECT Rect = new RECT();
			DrawText(hDC, Text, -1, ref Rect, DT_CALCRECT | DT_SINGLELINE);
			return Rect.Right;
		}
		[DllImport("user32", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		private static extern int DrawIconEx(System.IntPtr hDC, int xLeft, int yTop, System.IntPtr hIcon, int cxWidth, int cyWidth, int istepIfAniCur, int hbrFlickerFreeDraw, int diFlags);
		/// <summary>
		/// Binds the ANSI entry point, so the string is marshalled as ANSI text.
		/// </summary>
		[DllImport("user32", EntryPoint = "DrawTextA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
		private static extern int DrawText(System.IntPtr hDC, string lpStr, int nCount, ref RECT lpRect, int wFormat);

		public frmDemo1()
		{
			InitializeComponent();
			CreateDemoTable();
			InitializeDropDownGrid();
			InitializeDropDown();
		}

		/// <summary>
		/// ID is an int that later serves as the combo's ValueMember, and the second column serves
		/// as its DisplayMember.
		/// </summary>
		private void CreateDemoTable()
		{
			//创建演示数据表
			demoTable = new System.Data.DataTable();
			demoTable.Columns.Add("ID", typeof(int));
			demoTable.Columns.Add("演示程序", typeof(string));
			demoTable.Columns.Add("描述", typeof(string));
			
			demoTable.Rows.Add(new object[] { 1, "Demo1", "单元格类型" });
			demoTable.Rows.Add(new object[] { 2, "Demo2", "设计器" });
			demoTable.Rows.Add(new object[] { 3, "Demo3", "属性框" });
			demoTable.Rows.Add(new object[] { 4, "Demo4", "SQL Server企业管理器" });
			demoTable.Rows.Add(new object[] { 5, "Demo5", "图表" });
			demoTable.Rows.Add(new object[] { 6, "Demo6", "图片单元格" });
			demoTable.Rows.Add(new object[] { 7, "Demo7", "排序" });
			demoTable.Rows.Add(new object[] { 8, "Demo8", "虚表" });
			demoTable.Rows.Add(new object[] { 9, "Demo9", "报表标题" });
			demoTable.Rows.Add(new object[] { 10, "Demo10", "绑定数据源" });
			demoTable.Rows.Add(new object[] { 11, "Demo11", "OwnerDraw模式" });
			demoTable.Rows.Add(new object[] { 12, "Demo12", "条形码" });
			demoTable.Rows.Add(new object[] { 13, "Demo13", "拖放" });
			demoTable.Rows.Add(new object[] { 14, "Demo14", "树状表格" });
			demoTable.Rows.Add(new object[] { 15, "Demo15", "分页显示" });
		}

		/// <summary>
		/// Redraw stays off while the grid is configured and is turned back on, with a Refresh, at
		/// the end. Click and Enter are the two ways a row is picked.
		/// </summary>
		private void InitializeDropDownGrid()
		{
			//初始化ComboBox下拉表格
			dropdownGrid = new SelraVex.Grid();
			dropdownGrid.Click += dropdownGrid_Click;
			dropdownGrid.KeyDown += dropdownGrid_KeyDown;

			dropdownGrid.AutoRedraw = false;
			dropdownGrid.BorderStyle = SelraVex.BorderStyleEnum.FixedSingle;
			dropdownGrid.SelectionMode = SelraVex.SelectionModeEnum.ByRow;

			dropdownGrid.BorderColor = Color.Gray;
			dropdownGrid.GridColor = Color.White;
			dropdownGrid.CellBorderColor = Color.Gray;
			dropdownGrid.SelectionBorderColor = Color.White;

			// Both selection colours use alpha 60, so the selected row stays readable under a
			// translucent blue.
			dropdownGrid.BackColorSel = Color.FromArgb(60, 0, 120, 215);
			dropdownGrid.BackColorActiveCellSel = Color.FromArgb(60, 0, 120, 215);

			dropdownGrid.BackColorFixedSel = Color.FromArgb(240, 240, 240);
			dropdownGrid.BackColorFixed = Color.FromArgb(240, 240, 240);

			dropdownGrid.AutoScale = true;
			dropdownGrid.MultiSelect = false;
			dropdownGrid.ExtendLastCol = true;
			dropdownGrid.BoldFixedCell = false;
			dropdownGrid.DisplayClientBorder = false;
			dropdownGrid.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
			dropdownGrid.CellPadding = 3;
			dropdownGrid.Locked = true;

			dropdownGrid.DataSource = demoTable;

			dropdownGrid.Column(0).Visible = false;  //隐藏绑定数据源时SelraVex自动添加的行号列
			// Columns are looked up by name here, so they must match the names given in
			// CreateDemoTable.
			dropdownGrid.Column("ID").Visible = false;  //隐藏ID列
			dropdownGrid.Column("演示程序").Width = 100;  //设置"演示程序"列的宽度

			dropdownGrid.Column(0).Visible = false;   //隐藏
			dropdownGrid.Column(1).Width = 100;  //设置列的宽度

			// Covers rows 1 to the last row of column 2, leaving the header row out.
			dropdownGrid.Range(1, 2, dropdownGrid.Rows - 1, 2).set_Borders(SelraVex.EdgeEnum.Left, SelraVex.LineStyleEnum.Dot);  //设置下拉表格的"演示程序"列为输入样式

			dropdownGrid.AutoRedraw = true;
			dropdownGrid.Refresh();
		}

		/// <summary>
		/// The grid is wrapped in a ToolStripControlHost that fills the drop-down with no margin or
		/// padding. Width is 300 at 96 DPI, scaled by the screen DPI, so at 144 DPI it is 300 * 144
		/// / 96 = 450; height is nine default rows plus 2 pixels.
		/// </summary>
		private void InitializeDropDown()
		{
			//创建ToolStrip控件主机，用于在ToolStrip容器中显示其他控件
			System.Windows.Forms.ToolStripControlHost ToolStripHost = new System.Windows.Forms.ToolStripControlHost(dropdownGrid);
			ToolStripHost.Dock = System.Windows.Forms.DockStyle.Fill;
			ToolStripHost.AutoSize = false;
			ToolStripHost.Margin = new System.Windows.Forms.Padding(0);
			//计算出dropdownGrid的GDI+手动缩放倍率，创建DropDown并设置长宽
			System.Drawing.Graphics g = this.CreateGraphics();
			dropDown = new ToolStripDropDown();
			dropDown.AutoSize = false;
			dropDown.Size = new Size((int)(300 * g.DpiY / 96), dropdownGrid.DefaultRowHeight * 9 + 2);
			dropDown.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table;
			dropDown.Padding = new Padding(0);
			//将控件主机加入ToolStrip容器中
			dropDown.Items.Add(ToolStripHost);
			//释放Graphics对象
			g.Dispose();
		}

		/// <summary>
		/// Acts only when the mouse is over a row above 0, so clicks on the header row do nothing.
		/// The drop-down is closed first; then the ID of the active row is written as the Value of
		/// grid1's ComboBox in the active column.
		/// </summary>
		private void dropdownGrid_Click(object Sender, System.EventArgs e)
		{
			if(dropdownGrid.MouseRow > 0)
			{
				dropDown.Close();
				grid1.ComboBox(grid1.ActiveCell.Col).Value = dropdownGrid.Cell(dropdownGrid.ActiveCell.Row, "ID").IntegerValue;
			}
		}

		/// <summary>
		/// Enter takes the same path as a click, but tests the active row instead of the mouse row.
		/// </summary>
		private void dropdownGrid_KeyDown(object Sender, System.Windows.Forms.KeyEventArgs e)
		{
			if(e.KeyCode == System.Windows.Forms.Keys.Enter)
			{
				if(dropdownGrid.ActiveCell.Row > 0)
				{
					dropDown.Close();
					grid1.ComboBox(grid1.ActiveCell.Col).Value = dropdownGrid.Cell(dropdownGrid.ActiveCell.Row, "ID").IntegerValue;
				}
			}
		}

		/// <summary>
		/// The icons are loaded here because grid1_OwnerDrawCell draws them; Dispose releases them.
		/// </summary>
		private void frmDemo1_Load(object sender, System.EventArgs e)
		{
			//准备SelraVex所需图标
			m_IconNote = global::CSDemo.Properties.Resources.ICON1;
			m_IconEarth = global::CSDemo.Properties.Resources.ICON2;
			//初始化表格
			grid1.AutoRedraw = false;
			// Seven columns: column 0, hidden below, plus columns 1 to 6, one for each cell type.
			grid1.Cols = 7;
			grid1.AutoScale = true;
			grid1.DisplayFocusRect = false;
			grid1.ExtendLastCol = true;
			grid1.EnableVisualStyles = false;
			grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
			// OwnerDraw mode is what makes grid1_OwnerDrawCell run.
			grid1.DrawMode = SelraVex.DrawModeEnum.OwnerDraw;
			grid1.BorderStyle = SelraVex.BorderStyleEnum.FixedSingle;
			grid1.FixedRowColStyle = SelraVex.FixedRowColStyleEnum.Flat;
			grid1.ScrollBarStyle = SelraVex.ScrollBarStyleEnum.Flat;
			grid1.AllowUserPaste = SelraVex.ClipboardDataEnum.Text;
			
			//设置表格的主题色
			grid1.BackColorFixed = Color.FromArgb(90, 158, 214);
			grid1.BackColorFixedSel = Color.FromArgb(110, 180, 230);
			grid1.BackColorBkg = Color.FromArgb(90, 158, 214);
			grid1.BackColor1 = Color.FromArgb(231, 235, 247);
			grid1.BackColor2 = Color.FromArgb(239, 243, 255);
			grid1.BackColorScrollBar = Color.FromArgb(239, 243, 255);
			grid1.CellBorderColorFixed = Color.Black;
			grid1.GridColor = Color.FromArgb(148, 190, 231);

			//添加列标题
			grid1.Cell(0, 1).Text = "TextBox";
			grid1.Cell(0, 2).Text = "ComboBox";
			grid1.Cell(0, 3).Text = "CheckBox";
			grid1.Cell(0, 4).Text = "Calendar";
			grid1.Cell(0, 5).Text = "Button";
			grid1.Cell(0, 6).Text = "HyperLink";
			//按列设置单元格类型
			grid1.Column(1).CellType = SelraVex.CellTypeEnum.TextBox;
			grid1.Column(2).CellType = SelraVex.CellTypeEnum.ComboBox;
			grid1.Column(3).CellType = SelraVex.CellTypeEnum.CheckBox;
			grid1.Column(4).CellType = SelraVex.CellTypeEnum.Calendar;
			grid1.Column(5).CellType = SelraVex.CellTypeEnum.Button;
			grid1.Column(6).CellType = SelraVex.CellTypeEnum.HyperLink;

			//隐藏行号列
			grid1.Column(0).Visible = false;
			//设置列宽
			grid1.Column(1).Width = 100;
			grid1.Column(2).Width = 100;
			grid1.Column(3).Width = 70;
			grid1.Column(4).Width = 90;
			grid1.Column(5).Width = 100;
			grid1.Column(6).Width = 150;

			grid1.AutoRedraw = true;
			grid1.Refresh();

			//为ComboBox设置属性
			SelraVex.ComboBox ComboBox = grid1.ComboBox(2);
			ComboBox.Locked = true;
			ComboBox.DataSource = demoTable;
			ComboBox.ValueMember = "ID";
			ComboBox.DisplayMember = "演示程序";
			ComboBox.ToolStripDropDown = dropDown;
		}

		private void frmDemo1_Resize(object sender, System.EventArgs e)
		{
			//同步表格大小
			grid1.Size = ClientSize;
		}

		/// <summary>
		/// Setting Rows to 1 first drops every data row and keeps the header; 5001 then gives rows
		/// 1 to 5000. Redraw is off during the loop so the grid does not repaint after each cell.
		/// </summary>
		private void mnuAddData_Click(object sender, System.EventArgs e)
		{
			//快速加入5000行
			grid1.AutoRedraw = false;
			grid1.Rows = 1;
			grid1.Rows = 5001;
			for(int i = 1; i <= 5000; i++)
			{
				grid1.Cell(i, 1).Text = "Row " + i.ToString();
				// "1" matches ID 1 in demoTable, the ComboBox column's value member.
				grid1.Cell(i, 2).Text = "1";
				grid1.Cell(i, 3).Text = "1";
				grid1.Cell(i, 4).Text = System.DateTime.Now.ToShortDateString();
				grid1.Cell(i, 5).Text = @"C:\Readme.txt";
				grid1.Cell(i, 6).Text = "http://www.demo-site.example/cn";
			}
			grid1.AutoRedraw = true;
			grid1.Refresh();
			System.Windows.Forms.MessageBox.Show("添加完成。", "演示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

		private void mnuQuit_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.MessageBox.Show("本例程演示如何为不同的列设置不同的单元格类型，以及如何快速添加数据。", "演示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

		/// <summary>
		/// Opens a file dialog for any button cell; the chosen path goes into the active cell only
		/// when the user confirms, and the dialog is disposed either way.
		/// </summary>
		private void grid1_ButtonClick(object Sender, SelraVex.Grid.ButtonClickEventArgs e)
		{
			//文件按钮：选择文件
			System.Windows.Forms.OpenFileDialog Dlg = new System.Windows.Forms.OpenFileDialog();
			Dlg.Title = "打开文件";
			Dlg.Filter = "所有文件(*.*)|*.*";
			if(Dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				grid1.ActiveCell.Text = Dlg.FileName;
			}

			Dlg.Dispose();
		}

		/// <summary>
		/// Only header cells in columns 1 and 6 are drawn here; every other cell leaves e.Handled
		/// false. Icon and text are centred together as one block: with a cell 100 wide and text 40
		/// wide, X = Left + (100 - 40 - 18) / 2 = Left + 21, the icon sits at X, and the text
		/// starts 18 pixels later at Left + 39. The 18 is a 16-pixel icon plus a 2-pixel gap.
		/// </summary>
		private void grid1_OwnerDrawCell(object Sender, SelraVex.Grid.OwnerDrawCellEventArgs e)
		{
			//绘制单元格
			if(e.Row == 0)
			{
				//对于0行的1列和6列，绘制图标和文本
				if(e.Col == 1 || e.Col == 6)
				{
					//初始化矩形坐标
					RECT Rect = new RECT();
					//文字左边边缘位置 = 单元格左边边缘位置 + (单元格宽度 - 文本宽度 - 图标宽 - 空白宽) \ 2
					int X = e.Bounds.Left + (e.Bounds.Width - GetTextWidth(e.hDC, grid1.Cell(e.Row, e.Col).Text.Clone().ToString()) - (16 * 1 + 2)) / 2;
					//文本绘制矩形区
					Rect.Left = X + (16 * 1 + 2); //文字左边边缘位置 + (图标宽度 + 空白宽度)
					// The text rectangle runs to the cell's right edge over its full height, so
					// DT_VCENTER with DT_SINGLELINE centres the text vertically.
					Rect.Top = e.Bounds.Top;
					Rect.Right = e.Bounds.Right;
					Rect.Bottom = e.Bounds.Bottom;
					//绘制图标
					if(e.Col == 1)
					{
						// Vertical centring: in a cell 20 high the icon top is Top + (20 - 16) / 2
						// = Top + 2.
						DrawIconEx(e.hDC, X, e.Bounds.Top + ((e.Bounds.Height - 16 * 1) / 2), m_IconNote.Handle, 16 * 1, 16 * 1, 0, 0, DI_NORMAL);
					}
					else
					{
						DrawIconEx(e.hDC, X, e.Bounds.Top + ((e.Bounds.Height - 16 * 1) / 2), m_IconEarth.Handle, 16 * 1, 16 * 1, 0, 0, DI_NORMAL);
					}
					//绘制文本
					DrawText(e.hDC, grid1.Cell(e.Row, e.Col).Text.Clone().ToString(), -1, ref Rect, DT_VCENTER | DT_SINGLELINE);
					e.Handled = true;
				}
			}
		}

		/// <summary>
		/// Before the list opens, a row matching the active cell's text is selected. Empty text
		/// scrolls to the top and selects row 1.
		/// </summary>
		private void grid1_ComboDropDown(object Sender, SelraVex.Grid.ComboDropDownEventArgs e)
		{
			//定位到下拉控件当前的文本
			string Value = grid1.ActiveCell.Text;
			if(Value.Length == 0)
			{
				dropdownGrid.TopRow = 1;
				dropdownGrid.Row(1).SelectCells();
				return;
			}

			// Linear search over column 1; the first match is selected, and with no match the
			// current selection stays as it was.
			for(int i = 1; i <= dropdownGrid.Rows - 1; i++)
			{
				if(dropdownGrid.Cell(i, 1).Text == Value)
				{
					dropdownGrid.Row(i).SelectCells();
					break;
				}
			}
		}

		/// <summary>
		/// The two icons are disposed on every call, while components are disposed only when
		/// disposing is true.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			m_IconNote.Dispose();
			m_IconEarth.Dispose();
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private System.ComponentModel.IContainer components;
		private SelraVex.Grid grid1;
		internal System.Windows.Forms.MenuStrip MenuStrip1;
		internal System.Windows.Forms.ToolStripMenuItem mnuFile;
		internal System.Windows.Forms.ToolStripMenuItem mnuAddData;
		internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
		internal System.Windows.Forms.ToolStripMenuItem mnuAbout;
		/// <summary>
		/// Designer setup: grid1 fills the form below the menu, and the grid events, menu commands
		/// and Load are wired to the handlers above. The form is a fixed dialog of 639 by 444 with
		/// DPI scaling.
		/// </summary>
		private void InitializeComponent()
		{
			this.grid1 = new SelraVex.Grid();
			this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
			this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuAddData = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.MenuStrip1.SuspendLayout();
			this.SuspendLayout();
			this.grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
			this.grid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grid1.Location = new System.Drawing.Point(0, 25);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(639, 419);
			this.grid1.TabIndex = 0;
			this.grid1.ButtonClick += new SelraVex.Grid.ButtonClickEventHandler(this.grid1_ButtonClick);
			this.grid1.ComboDropDown += new SelraVex.Grid.ComboDropDownEventHandler(this.grid1_ComboDropDown);
			this.grid1.OwnerDrawCell += new SelraVex.Grid.OwnerDrawCellEventHandler(this.grid1_OwnerDrawCell);
			this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {this.mnuFile, this.mnuAbout});
			this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
			this.MenuStrip1.Name = "MenuStrip1";
			this.MenuStrip1.Size = new System.Drawing.Size(639, 25);
			this.MenuStrip1.TabIndex = 2;
			this.MenuStrip1.Text = "MenuStrip1";
			this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {this.mnuAddData, this.mnuQuit});
			this.mnuFile.Name = "mnuFile";
			this.mnuFile.Size = new System.Drawing.Size(58, 21);
			this.mnuFile.Text = "文件(&F)";
			this.mnuAddData.Name = "mnuAddData";
			this.mnuAddData.Size = new System.Drawing.Size(164, 22);
			this.mnuAddData.Text = "添加5000行数据";
			this.mnuAddData.Click += new System.EventHandler(this.mnuAddData_Click);
			this.mnuQuit.Name = "mnuQuit";
			this.mnuQuit.Size = new System.Drawing.Size(164, 22);
			this.mnuQuit.Text = "退出(&Q)";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			this.mnuAbout.Name = "mnuAbout";
			this.mnuAbout.Size = new System.Drawing.Size(60, 21);
			this.mnuAbout.Text = "关于(&A)";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(639, 444);
			this.Controls.Add(this.grid1);
			this.Controls.Add(this.MenuStrip1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDemo1";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo1 - 单元格类型";
			this.Load += new System.EventHandler(this.frmDemo1_Load);
			this.MenuStrip1.ResumeLayout(false);
			this.MenuStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
