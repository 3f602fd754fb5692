namespace CSDemo;

public partial class frmDemo16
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
    if (disposing && (components != null))
    {
      components.Dispose();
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
    this.grid1 = new SelraVex.Grid();
    this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
    this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
    this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
    this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
    this.MenuStrip1.SuspendLayout();
    this.SuspendLayout();
    // 
    // grid1
    // 
    this.grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8.25F);
    this.grid1.Dock = System.Windows.Forms.DockStyle.Fill;
    this.grid1.Location = new System.Drawing.Point(0, 25);
    this.grid1.Name = "grid1";
    this.grid1.Size = new System.Drawing.Size(694, 421);
    this.grid1.TabIndex = 0;
    this.grid1.OwnerDrawCell += new SelraVex.Grid.OwnerDrawCellEventHandler(this.grid1_OwnerDrawCell);
    // 
    // MenuStrip1
    // 
    this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.mnuAbout});
    this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
    this.MenuStrip1.Name = "MenuStrip1";
    this.MenuStrip1.Size = new System.Drawing.Size(694, 25);
    this.MenuStrip1.TabIndex = 4;
    this.MenuStrip1.Text = "MenuStrip1";
    // 
    // mnuFile
    // 
    this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuQuit});
    this.mnuFile.Name = "mnuFile";
    this.mnuFile.Size = new System.Drawing.Size(58, 21);
    this.mnuFile.Text = "文件(&F)";
    // 
    // mnuQuit
    // 
    this.mnuQuit.Name = "mnuQuit";
    this.mnuQuit.Size = new System.Drawing.Size(118, 22);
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
    // frmDemo16
    // 
    this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
    this.ClientSize = new System.Drawing.Size(694, 446);
    this.Controls.Add(this.grid1);
    this.Controls.Add(this.MenuStrip1);
    this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.Name = "frmDemo16";
    this.ShowInTaskbar = false;
    this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
    this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
    this.Text = "Demo16 - 财务金额栏";
    this.Load += new System.EventHandler(this.frmDemo16_Load);
    this.MenuStrip1.ResumeLayout(false);
    this.MenuStrip1.PerformLayout();
    this.ResumeLayout(false);
    this.PerformLayout();
  }
  #endregion

  internal SelraVex.Grid grid1;
  internal System.Windows.Forms.MenuStrip MenuStrip1;
  internal System.Windows.Forms.ToolStripMenuItem mnuFile;
  internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
  internal System.Windows.Forms.ToolStripMenuItem mnuAbout;
}
