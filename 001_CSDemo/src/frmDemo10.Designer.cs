using System.Diagnostics;

namespace CSDemo;

public partial class frmDemo10 : global::System.Windows.Forms.Form {
	// Form overrides dispose to clean up the component list.
	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing) {
		if (disposing && components != null) {
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	private global::System.ComponentModel.IContainer components;

	// 注意: 以下过程是 Windows 窗体设计器所必需的
	//       可以使用 Windows 窗体设计器修改它
	//       不要使用代码编辑器修改它
	//       窗体编辑器的设计界面: 点击左下角 设计/代码 中的 "设计" 选项
	[DebuggerStepThrough]
	private void InitializeComponent() {
		this.grid1 = new global::SelraVex.Grid();
		this.MenuStrip1 = new global::System.Windows.Forms.MenuStrip();
		this.mnuFile = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuAllowUserSort = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuRemoveSort = new global::System.Windows.Forms.ToolStripMenuItem();
		this.toolStripMenuItem1 = new global::System.Windows.Forms.ToolStripSeparator();
		this.mnuAllowNew = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuNullText = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuVerifyData = new global::System.Windows.Forms.ToolStripMenuItem();
		this.toolStripMenuItem2 = new global::System.Windows.Forms.ToolStripSeparator();
		this.mnuAddNew = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuDeleteRows = new global::System.Windows.Forms.ToolStripMenuItem();
		this.toolStripMenuItem3 = new global::System.Windows.Forms.ToolStripSeparator();
		this.mnuQuit = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuAbout = new global::System.Windows.Forms.ToolStripMenuItem();
		this.mnuAllowFilter = new global::System.Windows.Forms.ToolStripMenuItem();
		this.toolStripMenuItem4 = new global::System.Windows.Forms.ToolStripSeparator();
		this.MenuStrip1.SuspendLayout();
		base.SuspendLayout();
		this.grid1.DefaultFont = new global::System.Drawing.Font("Tahoma", 8f);
		this.grid1.Dock = global::System.Windows.Forms.DockStyle.Fill;
		this.grid1.Location = new global::System.Drawing.Point(0, 25);
		this.grid1.Name = "grid1";
		this.grid1.Size = new global::System.Drawing.Size(639, 421);
		this.grid1.TabIndex = 0;
		this.grid1.BeforeUserDeleteRow +=
			this.grid1_BeforeUserDeleteRow;
		this.grid1.LeaveRow +=
			this.grid1_LeaveRow;
		this.grid1.MaskError +=
			this.grid1_MaskError;
		this.MenuStrip1.Items.AddRange(
			new global::System.Windows.Forms.ToolStripItem[] {
				this.mnuFile,
				this.mnuAbout});
		this.MenuStrip1.Location = new global::System.Drawing.Point(0, 0);
		this.MenuStrip1.Name = "MenuStrip1";
		this.MenuStrip1.Size = new global::System.Drawing.Size(639, 25);
		this.MenuStrip1.TabIndex = 4;
		this.MenuStrip1.Text = "MenuStrip1";
		this.mnuFile.DropDownItems.AddRange(
			new global::System.Windows.Forms.ToolStripItem[] {
				this.mnuAllowFilter,
				this.toolStripMenuItem4,
				this.mnuAllowUserSort,
				this.mnuRemoveSort,
				this.toolStripMenuItem1,
				this.mnuAllowNew,
				this.mnuNullText,
				this.mnuVerifyData,
				this.toolStripMenuItem2,
				this.mnuAddNew,
				this.mnuDeleteRows,
				this.toolStripMenuItem3,
				this.mnuQuit});
		this.mnuFile.Name = "mnuFile";
		this.mnuFile.Size = new global::System.Drawing.Size(58, 21);
		this.mnuFile.Text = "文件(&F)";
		this.mnuAllowUserSort.Name = "mnuAllowUserSort";
		this.mnuAllowUserSort.Size = new global::System.Drawing.Size(152, 22);
		this.mnuAllowUserSort.Text = "允许排序";
		this.mnuAllowUserSort.Click +=
			this.mnuAllowUserSort_Click;
		this.mnuRemoveSort.Name = "mnuRemoveSort";
		this.mnuRemoveSort.Size = new global::System.Drawing.Size(152, 22);
		this.mnuRemoveSort.Text = "取消排序";
		this.mnuRemoveSort.Click +=
			this.mnuRemoveSort_Click;
		this.toolStripMenuItem1.Name = "toolStripMenuItem1";
		this.toolStripMenuItem1.Size = new global::System.Drawing.Size(149, 6);
		this.mnuAllowNew.Checked = true;
		this.mnuAllowNew.CheckState = global::System.Windows.Forms.CheckState.Checked;
		this.mnuAllowNew.Name = "mnuAllowNew";
		this.mnuAllowNew.Size = new global::System.Drawing.Size(152, 22);
		this.mnuAllowNew.Text = "允许添加新行";
		this.mnuAllowNew.Click +=
			this.mnuAllowNew_Click;
		this.mnuNullText.Checked = true;
		this.mnuNullText.CheckState = global::System.Windows.Forms.CheckState.Checked;
		this.mnuNullText.Name = "mnuNullText";
		this.mnuNullText.Size = new global::System.Drawing.Size(152, 22);
		this.mnuNullText.Text = "显示Null值";
		this.mnuNullText.Click +=
			this.mnuNullText_Click;
		this.mnuVerifyData.Name = "mnuVerifyData";
		this.mnuVerifyData.Size = new global::System.Drawing.Size(152, 22);
		this.mnuVerifyData.Text = "验证数据";
		this.mnuVerifyData.Click +=
			this.mnuVerifyData_Click;
		this.toolStripMenuItem2.Name = "toolStripMenuItem2";
		this.toolStripMenuItem2.Size = new global::System.Drawing.Size(149, 6);
		this.mnuAddNew.Name = "mnuAddNew";
		this.mnuAddNew.Size = new global::System.Drawing.Size(152, 22);
		this.mnuAddNew.Text = "添加新行";
		this.mnuAddNew.Click +=
			this.mnuAddNew_Click;
		this.mnuDeleteRows.Name = "mnuDeleteRows";
		this.mnuDeleteRows.Size = new global::System.Drawing.Size(152, 22);
		this.mnuDeleteRows.Text = "删除选定行";
		this.mnuDeleteRows.Click +=
			this.mnuDeleteRows_Click;
		this.toolStripMenuItem3.Name = "toolStripMenuItem3";
		this.toolStripMenuItem3.Size = new global::System.Drawing.Size(149, 6);
		this.mnuQuit.Name = "mnuQuit";
		this.mnuQuit.Size = new global::System.Drawing.Size(152, 22);
		this.mnuQuit.Text = "退出(&Q)";
		this.mnuQuit.Click +=
			this.mnuQuit_Click;
		this.mnuAbout.Name = "mnuAbout";
		this.mnuAbout.Size = new global::System.Drawing.Size(60, 21);
		this.mnuAbout.Text = "关于(&A)";
		this.mnuAbout.Click +=
			this.mnuAbout_Click;
		this.mnuAllowFilter.Checked = true;
		this.mnuAllowFilter.CheckState = global::System.Windows.Forms.CheckState.Checked;
		this.mnuAllowFilter.Name = "mnuAllowFilter";
		this.mnuAllowFilter.Size = new global::System.Drawing.Size(152, 22);
		this.mnuAllowFilter.Text = "允许筛选";
		this.mnuAllowFilter.Click +=
			this.mnuAllowFilter_Click;
		this.toolStripMenuItem4.Name = "toolStripMenuItem4";
		this.toolStripMenuItem4.Size = new global::System.Drawing.Size(149, 6);
		this.AutoScaleDimensions = new global::System.Drawing.SizeF(
			96f,
			96f);
		this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Dpi;
		this.ClientSize = new global::System.Drawing.Size(639, 446);
		this.Controls.Add(this.grid1);
		this.Controls.Add(this.MenuStrip1);
		this.FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedSingle;
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = "frmDemo10";
		this.ShowInTaskbar = false;
		this.SizeGripStyle = global::System.Windows.Forms.SizeGripStyle.Hide;
		this.StartPosition = global::System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "Demo10 - 绑定数据源";
		this.Load +=
			this.frmDemo10_Load;
		this.MenuStrip1.ResumeLayout(false);
		this.MenuStrip1.PerformLayout();
		base.ResumeLayout(false);
		base.PerformLayout();
	}

	private global::SelraVex.Grid grid1;
	internal global::System.Windows.Forms.MenuStrip MenuStrip1;
	internal global::System.Windows.Forms.ToolStripMenuItem mnuFile;
	internal global::System.Windows.Forms.ToolStripMenuItem mnuQuit;
	internal global::System.Windows.Forms.ToolStripMenuItem mnuAbout;
	private global::System.Windows.Forms.ToolStripMenuItem mnuAllowUserSort;
	private global::System.Windows.Forms.ToolStripMenuItem mnuRemoveSort;
	private global::System.Windows.Forms.ToolStripSeparator toolStripMenuItem1;
	private global::System.Windows.Forms.ToolStripMenuItem mnuAllowNew;
	private global::System.Windows.Forms.ToolStripMenuItem mnuNullText;
	private global::System.Windows.Forms.ToolStripSeparator toolStripMenuItem2;
	private global::System.Windows.Forms.ToolStripMenuItem mnuAddNew;
	private global::System.Windows.Forms.ToolStripMenuItem mnuDeleteRows;
	private global::System.Windows.Forms.ToolStripSeparator toolStripMenuItem3;
	private global::System.Windows.Forms.ToolStripMenuItem mnuVerifyData;
	private global::System.Windows.Forms.ToolStripMenuItem mnuAllowFilter;
	private global::System.Windows.Forms.ToolStripSeparator toolStripMenuItem4;
}
