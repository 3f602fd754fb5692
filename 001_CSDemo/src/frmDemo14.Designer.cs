namespace CSDemo;

public partial class frmDemo14
{
  /// <summary>
  /// Required designer variable.
  /// </summary>
  private System.ComponentModel.IContainer components = null;

  /// <summary>
  /// Clean up any resources being used.
  /// </summary>
  /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
  protected override void Dispose(bool disposing)
  {
    if (disposing && (this.components != null))
    {
      this.components.Dispose();
    }
    base.Dispose(disposing);
  }

  #region Windows Form Designer generated code

  /// <summary>
  /// Required method for Designer support - do not modify
  /// the contents of this method with the code editor.
  /// </summary>
  private void InitializeComponent()
  {
    this.components = new System.ComponentModel.Container();
    this.Label1 = new System.Windows.Forms.Label();
    this.grid1 = new SelraVex.Grid();
    this.ContextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
    this.mnuExpand = new System.Windows.Forms.ToolStripMenuItem();
    this.mnuCollapse = new System.Windows.Forms.ToolStripMenuItem();
    this.ToolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
    this.mnuAdd = new System.Windows.Forms.ToolStripMenuItem();
    this.mnuRemove = new System.Windows.Forms.ToolStripMenuItem();
    this.checkBox1 = new System.Windows.Forms.CheckBox();
    this.checkBox2 = new System.Windows.Forms.CheckBox();
    this.mnuExpandAll = new System.Windows.Forms.ToolStripMenuItem();
    this.mnuInsert = new System.Windows.Forms.ToolStripMenuItem();
    this.ContextMenuStrip1.SuspendLayout();
    this.SuspendLayout();
    // 
    // Label1
    // 
    this.Label1.AutoSize = true;
    this.Label1.Font = new System.Drawing.Font("Tahoma", 8.25F);
    this.Label1.ForeColor = System.Drawing.Color.DimGray;
    this.Label1.Location = new System.Drawing.Point(399, 10);
    this.Label1.Name = "Label1";
    this.Label1.Size = new System.Drawing.Size(295, 13);
    this.Label1.TabIndex = 3;
    this.Label1.Text = "请先选择一个节点，再点击鼠标右键进行相应的操作。";
    // 
    // grid1
    // 
    this.grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
    this.grid1.Location = new System.Drawing.Point(12, 34);
    this.grid1.Name = "grid1";
    this.grid1.Size = new System.Drawing.Size(681, 431);
    this.grid1.TabIndex = 4;
    this.grid1.MouseDown += new SelraVex.Grid.MouseDownEventHandler(this.grid1_MouseDown);
    // 
    // ContextMenuStrip1
    // 
    this.ContextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuExpand,
            this.mnuExpandAll,
            this.mnuCollapse,
            this.ToolStripMenuItem1,
            this.mnuAdd,
            this.mnuInsert,
            this.mnuRemove});
    this.ContextMenuStrip1.Name = "ContextMenuStrip1";
    this.ContextMenuStrip1.Size = new System.Drawing.Size(125, 142);
    // 
    // mnuExpand
    // 
    this.mnuExpand.Name = "mnuExpand";
    this.mnuExpand.Size = new System.Drawing.Size(152, 22);
    this.mnuExpand.Text = "展开";
    this.mnuExpand.Click += new System.EventHandler(this.mnuExpand_Click);
    // 
    // mnuCollapse
    // 
    this.mnuCollapse.Name = "mnuCollapse";
    this.mnuCollapse.Size = new System.Drawing.Size(152, 22);
    this.mnuCollapse.Text = "折叠";
    this.mnuCollapse.Click += new System.EventHandler(this.mnuCollapse_Click);
    // 
    // ToolStripMenuItem1
    // 
    this.ToolStripMenuItem1.Name = "ToolStripMenuItem1";
    this.ToolStripMenuItem1.Size = new System.Drawing.Size(149, 6);
    // 
    // mnuAdd
    // 
    this.mnuAdd.Name = "mnuAdd";
    this.mnuAdd.Size = new System.Drawing.Size(152, 22);
    this.mnuAdd.Text = "添加";
    this.mnuAdd.Click += new System.EventHandler(this.mnuAdd_Click);
    // 
    // mnuRemove
    // 
    this.mnuRemove.Name = "mnuRemove";
    this.mnuRemove.Size = new System.Drawing.Size(152, 22);
    this.mnuRemove.Text = "删除";
    this.mnuRemove.Click += new System.EventHandler(this.mnuRemove_Click);
    // 
    // checkBox1
    // 
    this.checkBox1.AutoSize = true;
    this.checkBox1.Checked = true;
    this.checkBox1.CheckState = System.Windows.Forms.CheckState.Checked;
    this.checkBox1.Font = new System.Drawing.Font("Tahoma", 8.25F);
    this.checkBox1.Location = new System.Drawing.Point(12, 9);
    this.checkBox1.Name = "checkBox1";
    this.checkBox1.Size = new System.Drawing.Size(74, 17);
    this.checkBox1.TabIndex = 5;
    this.checkBox1.Text = "显示图标";
    this.checkBox1.UseVisualStyleBackColor = true;
    this.checkBox1.CheckedChanged += new System.EventHandler(this.checkBox1_CheckedChanged);
    // 
    // checkBox2
    // 
    this.checkBox2.AutoSize = true;
    this.checkBox2.Font = new System.Drawing.Font("Tahoma", 8.25F);
    this.checkBox2.Location = new System.Drawing.Point(123, 9);
    this.checkBox2.Name = "checkBox2";
    this.checkBox2.Size = new System.Drawing.Size(74, 17);
    this.checkBox2.TabIndex = 6;
    this.checkBox2.Text = "显示线条";
    this.checkBox2.UseVisualStyleBackColor = true;
    this.checkBox2.CheckedChanged += new System.EventHandler(this.checkBox2_CheckedChanged);
    // 
    // mnuExpandAll
    // 
    this.mnuExpandAll.Name = "mnuExpandAll";
    this.mnuExpandAll.Size = new System.Drawing.Size(152, 22);
    this.mnuExpandAll.Text = "展开全部";
    this.mnuExpandAll.Click += new System.EventHandler(this.mnuExpandAll_Click);
    // 
    // mnuInsert
    // 
    this.mnuInsert.Name = "mnuInsert";
    this.mnuInsert.Size = new System.Drawing.Size(152, 22);
    this.mnuInsert.Text = "插入";
    this.mnuInsert.Click += new System.EventHandler(this.mnuInsert_Click);
    // 
    // frmDemo14
    // 
    this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
    this.ClientSize = new System.Drawing.Size(706, 477);
    this.Controls.Add(this.checkBox2);
    this.Controls.Add(this.checkBox1);
    this.Controls.Add(this.grid1);
    this.Controls.Add(this.Label1);
    this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.Name = "frmDemo14";
    this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
    this.Text = "Demo14 - 树状表格";
    this.Load += new System.EventHandler(this.frmDemo14_Load);
    this.ContextMenuStrip1.ResumeLayout(false);
    this.ResumeLayout(false);
    this.PerformLayout();
  }
  #endregion

  internal System.Windows.Forms.Label Label1;
  private SelraVex.Grid grid1;
  internal System.Windows.Forms.ContextMenuStrip ContextMenuStrip1;
  internal System.Windows.Forms.ToolStripMenuItem mnuExpand;
  internal System.Windows.Forms.ToolStripMenuItem mnuCollapse;
  internal System.Windows.Forms.ToolStripSeparator ToolStripMenuItem1;
  internal System.Windows.Forms.ToolStripMenuItem mnuAdd;
  internal System.Windows.Forms.ToolStripMenuItem mnuRemove;
  internal System.Windows.Forms.CheckBox checkBox1;
  internal System.Windows.Forms.CheckBox checkBox2;
  private System.Windows.Forms.ToolStripMenuItem mnuExpandAll;
  private System.Windows.Forms.ToolStripMenuItem mnuInsert;
}
