/*
 * Builds a table-design form: a grid whose rows describe table columns (name, data type, length,
 * allow-null flag, description), with a narrow column 0 that holds icons. The Load handler
 * configures the grid and fills it with nine sample rows, and from then on the grid's events drive
 * the behaviour. Picking a type fills in its default length through GetDefaultLength, leaving a
 * name cell checks for duplicates and supplies defaults, and leaving a type cell checks it against
 * the drop-down list. The owner-draw handler paints the two icons, which are loaded in Load and
 * released in Dispose.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace CSDemo
{
	/// <summary>
	/// Demo4 模仿SQL Server企业管理器中设计表的页面，学习Grid事件的用法
	/// </summary>
	public class frmDemo4 : Form
	{
		/// <summary>
		/// Drawn in column 0 of row 1 whenever row 1 is not the row holding the active cell.
		/// </summary>
		private Icon m_IconKey;
		/// <summary>
		/// Drawn in column 0 of the row that holds the active cell.
		/// </summary>
		private Icon m_IconEdit;

		private SelraVex.Grid grid1;
		/// <summary>
		/// Win32 DrawIconEx, used to paint the icons straight onto the device context that the
		/// owner-draw event passes in.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("user32", EntryPoint = "DrawIconEx", SetLastError = true, CharSet = System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling = true)]
		static extern int DrawIconEx(IntPtr hDC, int xLeft, int yTop, IntPtr hIcon, int cxWidth, int cyWidth, int istepIfAniCur, int hbrFlickerFreeDraw, int diFlags);

		/// <summary>
		/// Win32 flag for drawing an icon normally, passed as diFlags.
		/// </summary>
		private const int DI_NORMAL = 0x0003;
		private System.ComponentModel.IContainer components = null;
		internal System.Windows.Forms.MenuStrip MenuStrip1;
		internal System.Windows.Forms.ToolStripMenuItem mnuFile;
		internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
		internal System.Windows.Forms.ToolStripMenuItem mnuAbout;

		public frmDemo4()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The icons belong to this form, so they are released here, ahead of the designer
			// components.
			m_IconKey.Dispose ();
			m_IconEdit.Dispose ();

			if( disposing && components != null)
				components.Dispose();

			base.Dispose( disposing );
		}

		private void frmDemo4_Load(System.Object sender, System.EventArgs e)
		{
			//加载图标资源
			m_IconKey = Properties.Resources.ICON3;
			m_IconEdit = Properties.Resources.ICON4;

			//表格参数设置
			grid1.AutoRedraw = false;	//设置取消自动刷新，节约初始化时间
			// Column 0 holds the icons and columns 1 to 5 hold the fields, which gives six
			// columns.
			grid1.Cols = 6;
			grid1.AutoScale = true;
			grid1.DisplayFocusRect = false;
			grid1.ExtendLastCol = true;
			grid1.BoldFixedCell = false;
			grid1.AllowUserPaste = SelraVex.ClipboardDataEnum.TextAndFormat;	//设置允许用户粘贴
			grid1.DrawMode = SelraVex.DrawModeEnum.OwnerDraw;

			grid1.AdditionalSettings = 32;	//设置当输入信息不符合列属性时，单元格自动以默认信息填充
			grid1.DefaultFont = new Font("Tahoma", 8);

			//设置标题内容
			grid1.Cell(0, 1).Text = "列名";
			grid1.Cell(0, 2).Text = "数据类型";
			grid1.Cell(0, 3).Text = "长度";
			grid1.Cell(0, 4).Text = "允许空";
			grid1.Cell(0, 5).Text = "描述";

			//设置列类型
			grid1.Column(1).CellType = SelraVex.CellTypeEnum.TextBox;
			grid1.Column(2).CellType = SelraVex.CellTypeEnum.ComboBox;
			grid1.Column(3).CellType = SelraVex.CellTypeEnum.TextBox;
			// The check box column holds its value as text, "0" or "1", as the sample rows and the
			// handlers below use it.
			grid1.Column(4).CellType = SelraVex.CellTypeEnum.CheckBox;
			grid1.Column(5).CellType = SelraVex.CellTypeEnum.TextBox;

			//设置列属性
			grid1.Column(1).Mask = SelraVex.MaskEnum.Letter;
			grid1.Column(2).Mask = SelraVex.MaskEnum.Letter;
			// Input that breaks the mask on column 1 or column 3 is reported in grid1_MaskError.
			grid1.Column(3).Mask = SelraVex.MaskEnum.Digital;
			grid1.Column(3).DecimalLength = 0;	//设置列只能输入整数
			grid1.Column(1).MaxLength = 16;	//设置列最大字符长度
			grid1.Column(2).MaxLength = 16;	//设置列最大字符长度
			grid1.Column(3).MaxLength = 3;	//设置列最大字符长度

			//设置列宽
			grid1.Column(0).Width = 20;
			grid1.Column(1).Width = 140;
			grid1.Column(2).Width = 120;
			grid1.Column(3).Width = 80;
			grid1.Column(4).Width = 80;
			grid1.Column(5).Width = 150;

			grid1.AutoRedraw = true;	//刷新表格

			//设置下拉表格属性
			grid1.ComboBox(2).AutoComplete = true;	//自动搜索与第一个字符相匹配的输入项
			grid1.ComboBox(2).DropDownFont = new Font("Tahoma",8);

			//设置下拉表格内容
			IList dc = grid1.ComboBox(2).Items;
			dc.Clear ();
			dc.Add ("bigint");
			dc.Add ("binary");
			dc.Add ("bit");
			dc.Add ("char");
			dc.Add ("datetime");
			dc.Add ("decimal");
			dc.Add ("float");
			dc.Add ("image");
			dc.Add ("int");
			dc.Add ("money");
			dc.Add ("nchar");
			dc.Add ("ntext");
			dc.Add ("numeric");
			dc.Add ("nvarchar");
			dc.Add ("real");
			dc.Add ("smalldatetime");
			dc.Add ("smallint");
			dc.Add ("smallmoney");
			dc.Add ("sql_variant");
			dc.Add ("text");
			dc.Add ("timestamp");
			dc.Add ("tinyint");
			dc.Add ("uniqueidentifier");
			dc.Add ("varbinary");
			dc.Add ("varchar");

			//初始化单行
			grid1.Rows = 1;
			grid1.AddItem ("SupplierCode\tchar\t5\t0\t供应商代码", false);
			grid1.AddItem ("SupplierName\tvarchar\t50\t0\t供应商名称", false);
			grid1.AddItem ("Address\tvarchar\t50\t1\t地址", false);
			grid1.AddItem ("Tel\tvarchar\t20\t1\t电话", false);
			grid1.AddItem ("Fax\tvarchar\t20\t1\t传真", false);
			grid1.AddItem ("Email\tvarchar\t30\t1\t电子邮箱", false);
			grid1.AddItem ("LogUser\tvarchar\t16\t0\t操作员代码", false);
			grid1.AddItem ("LogType\tchar\t1\t0\t修改标志", false);
			grid1.AddItem ("LogDateTime\tdatetime\t8\t0\t修改日期", false);
			// The grid is then padded to 30 rows, header included, so that blank rows are ready
			// for new entries.
			grid1.Rows = 30;
		}

		private void frmDemo4_Resize(object sender, System.EventArgs e)
		{
			//调整grid大小
			grid1.Size = ClientSize;
		}

		/// <summary>
		/// Choosing a type resets the length to that type's default; for example "INT" is
		/// lower-cased to "int" and writes "4". An empty allow-null cell becomes "1", but a value
		/// already set is kept.
		/// </summary>
		private void grid1_CellChanging(object Sender, SelraVex.Grid.CellChangingEventArgs e)
		{
			if (e.Col == 2)
			{
				grid1.Cell(e.Row, 3).Text = GetDefaultLength(grid1.Cell (e.Row, 2).Text.ToLower ());
				if (grid1.Cell (e.Row, 4).Text == "")
				{
					grid1.Cell(e.Row, 4).Text = "1";
				}
			}
		}

		private void grid1_EditRow(object Sender, SelraVex.Grid.EditRowEventArgs e)
		{
			// When the last row is edited, one more empty row is appended, so a spare row stays at
			// the bottom; the selection start is saved and put back around AddItem.
			if (e.Row == grid1.Rows - 1)
			{
				//增加行
				short lSelectionStart = grid1.SelectionStart;
				grid1.AddItem ("", true);
				grid1.SelectionStart = lSelectionStart;
			}
		}

		/// <summary>
		/// Takes a lower-case type name and returns its default length as text; "sql_variant" and
		/// any unknown name return "", which clears the length cell.
		/// </summary>
		private string GetDefaultLength(string strType)
		{
			switch (strType) 
			{
				case "bigint" :
					return "8";
				case "binary" :
					return "50";
				case "bit" :
					return "1";
				case "char" :
					return "10";
				case "datetime" :
					return "8";
				case "decimal" :
					return "9";
				case "float" :
					return "8";
				case "image" :
					return "16";
				case "int" :
					return "4";
				case "money" :
					return "8";
				case "nchar" :
					return "10";
				case "ntext" :
					return "16";
				case "numeric" :
					return "9";
				case "nvarchar" :
					return "50";
				case "real" :
					return "4";
				case "smalldatetime" :
					return "4";
				case "smallint" :
					return "2";
				case "smallmoney" :
					return "4";
				case "sql_variant" :
					return "";
				case "text" :
					return "16";
				case "timestamp" :
					return "8";
				case "tinyint" :
					return "1";
				case "uniqueidentifier" :
					return "50";
				case "varbinary" :
					return "50";
				case "varchar" :
					return "50";
				default :
					return "";
			}
		}

		/// <summary>
		/// Setting e.Cancel keeps the user in the cell until the problem is corrected; the header
		/// row is skipped.
		/// </summary>
		private void grid1_LeaveCell(object Sender, SelraVex.Grid.LeaveCellEventArgs e)
		{
			if (e.Row == 0) 
				return;

			if (e.Col == 1)
			{
				//查找是否要重复输入的列
				string strCol = grid1.Cell (e.Row, 1).Text.Trim ().ToUpper();
				// Blank names are not checked, so any number of empty rows can coexist.
				if (strCol != "")
				{
					int i;
					for (i = 1; i < e.Row ; i++ )
					{
						if (grid1.Cell (i, 1).Text.ToUpper () == strCol)
						{
							MessageBox.Show ("列 '" + grid1.Cell (e.Row, 1).Text + "' 已经存在。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Stop);
							e.Cancel = true;
							return;
						}
					}
					for (i = e.Row + 1; i < grid1.Rows; i++ )
					{
						if (grid1.Cell (i, 1).Text.ToUpper () == strCol)
						{
							MessageBox.Show ("列 '" + grid1.Cell (e.Row, 1).Text + "' 已经存在。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Stop);
							e.Cancel = true;
							return;
						}
					}
				}


				//设置默认列类型和长度
				if (grid1.Cell (e.Row, 1).Text.Trim () != "")
				{
					if (grid1.Cell (e.Row, 2).Text.ToUpper () == "")
					{
						grid1.Cell (e.Row, 2).Text = "char";
						grid1.Cell (e.Row, 3).Text = "10";
						grid1.Cell(e.Row, 4).Text = "1";
					}
				}
			}
			else if (e.Col == 2)
			{
				// A row with neither a name nor a type may be left as it is; otherwise the type
				// must be in the list, because FindItem returns -1 when it is not found.
				if (grid1.Cell (e.Row, 1).Text != "" || grid1.Cell (e.Row, 2).Text != "")
				{
					if (grid1.ComboBox (2).FindItem (grid1.Cell (e.Row, 2).Text.Trim(), 0, false) == -1)
					{
						MessageBox.Show ("输入项必须与列表中的一项相匹配。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Stop);
						e.Cancel = true;
						return;
					}
				}
			}
		}

		private void grid1_MaskError(object Sender, SelraVex.Grid.MaskErrorEventArgs e)
		{
			// Only columns 1 and 3 have a message here.
			switch (e.Col)  
			{
				case 1:
					MessageBox.Show ("列名只能输入字母和数字。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Stop);
					break;

				case 3:
					MessageBox.Show ("长度只能输入数字。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Stop);
					break;
			}
		}

		private void grid1_OwnerDrawCell(object Sender, SelraVex.Grid.OwnerDrawCellEventArgs e)
		{
			//绘制图标
			if (e.Col == 0 && e.Row > 0) 
			{
				if (e.Row == grid1.ActiveCell.Row)
				{
					//编辑图标
					DrawIconEx (e.hDC, e.Bounds.Left + (e.Bounds.Width - 16)/ 2, e.Bounds.Top + (e.Bounds.Height - 16) / 2, 
						m_IconEdit.Handle, 16, 16, 0, 0, DI_NORMAL);
				}
				else
				{
					//如果是第一行，绘制钥匙图标
					if (e.Row == 1) 
					{
						//钥匙图标
						DrawIconEx (e.hDC, e.Bounds.Left + (e.Bounds.Width - 16) / 2, e.Bounds.Top + (e.Bounds.Height - 16) /2 , 
							m_IconKey.Handle, 16, 16, 0, 0, DI_NORMAL);
					}
				}
			}
		}

		#region 组件设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.grid1 = new SelraVex.Grid();
			this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
			this.mnuFile = new System.Windows.Forms.ToolStripMenuItem ();
			this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem ();
			this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem ();
			this.MenuStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// grid1
			// 
			this.grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
			this.grid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grid1.Location = new System.Drawing.Point(0, 25);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(639, 421);
			this.grid1.TabIndex = 0;
			this.grid1.CellChanging += new SelraVex.Grid.CellChangingEventHandler (this.grid1_CellChanging);
			this.grid1.EditRow += new SelraVex.Grid.EditRowEventHandler (this.grid1_EditRow);
			this.grid1.LeaveCell += new SelraVex.Grid.LeaveCellEventHandler (this.grid1_LeaveCell);
			this.grid1.MaskError += new SelraVex.Grid.MaskErrorEventHandler (this.grid1_MaskError);
			this.grid1.OwnerDrawCell += new SelraVex.Grid.OwnerDrawCellEventHandler (this.grid1_OwnerDrawCell);
			// 
			// MenuStrip1
			// 
		    this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.mnuFile, this.mnuAbout });
			this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
			this.MenuStrip1.Name = "MenuStrip1";
			this.MenuStrip1.Size = new System.Drawing.Size(639, 25);
			this.MenuStrip1.TabIndex = 3;
		    this.MenuStrip1.Text = "MenuStrip1";
			// 
			// mnuFile
			// 
		    this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.mnuQuit });
			this.mnuFile.Name = "mnuFile";
			this.mnuFile.Size = new System.Drawing.Size(58, 21);
			this.mnuFile.Text = "文件(&F)";
			// 
			// mnuQuit
			// 
			this.mnuQuit.Name = "mnuQuit";
			this.mnuQuit.Size = new System.Drawing.Size(118, 22);
			this.mnuQuit.Text = "退出(&Q)";
			this.mnuQuit.Click += new System.EventHandler (this.mnuQuit_Click);
			// 
			// mnuAbout
			// 
			this.mnuAbout.Name = "mnuAbout";
			this.mnuAbout.Size = new System.Drawing.Size(60, 21);
			this.mnuAbout.Text = "关于(&A)";
			this.mnuAbout.Click += new System.EventHandler (this.mnuAbout_Click);
			// 
			// frmDemo4
			// 
			this.AutoScaleDimensions = new SizeF (96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(639, 446);
			this.Controls.Add (this.grid1);
			this.Controls.Add (this.MenuStrip1);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDemo4";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "Demo4 - SQL Server企业管理器";
			this.Load += new System.EventHandler (this.frmDemo4_Load);
			this.MenuStrip1.ResumeLayout(false);
			this.MenuStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		private void mnuQuit_Click(object sender, System.EventArgs e)
		{
			// Closing the form goes through Dispose, which also frees both icons.
			Close ();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			MessageBox.Show ("本例程模仿SQL Server企业管理器中设计表的窗口，通过本例程您可以学习到SelraVex控件各种事件的用法。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}

	}
}
