/*
 * Main window of the demo. It has a menu strip whose File entry closes the form and whose Demo
 * entry lists sixteen items, each opening its own demo form. Every demo handler builds a fresh
 * form and shows it modally, which blocks the main window until the demo closes, then disposes it.
 * InitializeComponent creates the menu items, nests them under the two top-level entries and wires
 * each Click event to its handler. Program.Main passes this form to Application.Run, so closing it
 * ends the application.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace CSDemo
{
    public class frmMain : System.Windows.Forms.Form
    {
		#region Windows 窗体设计器生成的代码
        /// <summary>
        /// Only read in Dispose; InitializeComponent here never assigns it, so it stays null unless
        /// components are added to it elsewhere.
        /// </summary>
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.MenuStrip MenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem mnuFile;
        internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo1;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo2;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo3;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo4;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo5;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo6;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo7;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo8;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo9;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo10;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo11;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo12;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo13;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo14;
        internal System.Windows.Forms.ToolStripMenuItem mnuDemo15;
        private ToolStripMenuItem mnuDemo16;

        public frmMain()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
        }

        /// <summary>
        /// Closing the form given to Application.Run exits the message loop, which ends the
        /// program.
        /// </summary>
        private void mnuQuit_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Every demo item follows this pattern: a new instance per click, ShowDialog blocks until
        /// the demo closes, and Dispose is then called explicitly because a form shown with
        /// ShowDialog is only hidden, not disposed, when it closes.
        /// </summary>
        private void mnuDemo1_Click(object sender, System.EventArgs e)
        {
            frmDemo1 frm = new frmDemo1();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo2_Click(object sender, System.EventArgs e)
        {
            frmDemo2 frm = new frmDemo2();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo3_Click(object sender, System.EventArgs e)
        {
            frmDemo3 frm = new frmDemo3();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo4_Click(object sender, System.EventArgs e)
        {
            frmDemo4 frm = new frmDemo4();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo5_Click(object sender, System.EventArgs e)
        {
            frmDemo5 frm = new frmDemo5();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo6_Click(object sender, System.EventArgs e)
        {
            frmDemo6 frm = new frmDemo6();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo7_Click(object sender, System.EventArgs e)
        {
            frmDemo7 frm = new frmDemo7();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo8_Click(object sender, System.EventArgs e)
        {
            frmDemo8 frm = new frmDemo8();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo9_Click(object sender, System.EventArgs e)
        {
            frmDemo9 frm = new frmDemo9();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo10_Click(object sender, System.EventArgs e)
        {
            frmDemo10 frm = new frmDemo10();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo11_Click(object sender, System.EventArgs e)
        {
            frmDemo11 frm = new frmDemo11();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo12_Click(object sender, System.EventArgs e)
        {
            frmDemo12 frm = new frmDemo12();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo13_Click(object sender, System.EventArgs e)
        {
            frmDemo13 frm = new frmDemo13();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo14_Click(object sender, System.EventArgs e)
        {
            frmDemo14 frm = new frmDemo14();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo15_Click(object sender, System.EventArgs e)
        {
            frmDemo15 frm = new frmDemo15();
            frm.ShowDialog();
            frm.Dispose();
        }

        private void mnuDemo16_Click(object sender, System.EventArgs e)
        {
            frmDemo16 frm = new frmDemo16();
            frm.ShowDialog();
            frm.Dispose();
        }

        /// <summary>
        /// Releases the designer container only on an explicit dispose, not on the finalizer path,
        /// then lets the base Form free its handle and child controls such as MenuStrip1.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Layout is suspended on the menu strip and the form while items are created and nested,
		/// so it runs once at the end in ResumeLayout and PerformLayout. Each Click subscription is
		/// made here, so dropping one of the += lines leaves that menu entry inert.
		/// AutoScaleDimensions of 6 by 12 with font scaling rescales the sizes against the running
		/// font, and the form opens maximized, so ClientSize is only the restored size.
		/// </summary>
		private void InitializeComponent()
		{ 
            this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
            this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo1 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo2 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo3 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo4 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo5 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo6 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo7 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo8 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo9 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo10 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo11 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo12 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo13 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo14 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo15 = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDemo16 = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // MenuStrip1
            // 
            this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.mnuDemo});
            this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
            this.MenuStrip1.Name = "MenuStrip1";
            this.MenuStrip1.Padding = new System.Windows.Forms.Padding(5, 1, 0, 1);
            this.MenuStrip1.Size = new System.Drawing.Size(509, 24);
            this.MenuStrip1.TabIndex = 1;
            this.MenuStrip1.Text = "MenuStrip1";
            // 
            // mnuFile
            // 
            this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuQuit});
            this.mnuFile.Name = "mnuFile";
            this.mnuFile.Size = new System.Drawing.Size(58, 22);
            this.mnuFile.Text = "文件(&F)";
            // 
            // mnuQuit
            // 
            this.mnuQuit.Name = "mnuQuit";
            this.mnuQuit.Size = new System.Drawing.Size(116, 22);
            this.mnuQuit.Text = "退出(&X)";
            this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
            // 
            // mnuDemo
            // 
            this.mnuDemo.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuDemo1,
            this.mnuDemo2,
            this.mnuDemo3,
            this.mnuDemo4,
            this.mnuDemo5,
            this.mnuDemo6,
            this.mnuDemo7,
            this.mnuDemo8,
            this.mnuDemo9,
            this.mnuDemo10,
            this.mnuDemo11,
            this.mnuDemo12,
            this.mnuDemo13,
            this.mnuDemo14,
            this.mnuDemo15,
            this.mnuDemo16});
            this.mnuDemo.Name = "mnuDemo";
            this.mnuDemo.Size = new System.Drawing.Size(61, 22);
            this.mnuDemo.Text = "演示(&D)";
            // 
            // mnuDemo1
            // 
            this.mnuDemo1.Name = "mnuDemo1";
            this.mnuDemo1.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo1.Text = "Demo01 - 单元格类型";
            this.mnuDemo1.Click += new System.EventHandler(this.mnuDemo1_Click);
            // 
            // mnuDemo2
            // 
            this.mnuDemo2.Name = "mnuDemo2";
            this.mnuDemo2.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo2.Text = "Demo02 - 设计器";
            this.mnuDemo2.Click += new System.EventHandler(this.mnuDemo2_Click);
            // 
            // mnuDemo3
            // 
            this.mnuDemo3.Name = "mnuDemo3";
            this.mnuDemo3.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo3.Text = "Demo03 - 属性框";
            this.mnuDemo3.Click += new System.EventHandler(this.mnuDemo3_Click);
            // 
            // mnuDemo4
            // 
            this.mnuDemo4.Name = "mnuDemo4";
            this.mnuDemo4.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo4.Text = "Demo04 - SQL Server企业管理器";
            this.mnuDemo4.Click += new System.EventHandler(this.mnuDemo4_Click);
            // 
            // mnuDemo5
            // 
            this.mnuDemo5.Name = "mnuDemo5";
            this.mnuDemo5.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo5.Text = "Demo05 - 图表";
            this.mnuDemo5.Click += new System.EventHandler(this.mnuDemo5_Click);
            // 
            // mnuDemo6
            // 
            this.mnuDemo6.Name = "mnuDemo6";
            this.mnuDemo6.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo6.Text = "Demo06 - 图片单元格";
            this.mnuDemo6.Click += new System.EventHandler(this.mnuDemo6_Click);
            // 
            // mnuDemo7
            // 
            this.mnuDemo7.Name = "mnuDemo7";
            this.mnuDemo7.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo7.Text = "Demo07 - 排序";
            this.mnuDemo7.Click += new System.EventHandler(this.mnuDemo7_Click);
            // 
            // mnuDemo8
            // 
            this.mnuDemo8.Name = "mnuDemo8";
            this.mnuDemo8.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo8.Text = "Demo08 - 虚表";
            this.mnuDemo8.Click += new System.EventHandler(this.mnuDemo8_Click);
            // 
            // mnuDemo9
            // 
            this.mnuDemo9.Name = "mnuDemo9";
            this.mnuDemo9.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo9.Text = "Demo09 - 报表标题";
            this.mnuDemo9.Click += new System.EventHandler(this.mnuDemo9_Click);
            // 
            // mnuDemo10
            // 
            this.mnuDemo10.Name = "mnuDemo10";
            this.mnuDemo10.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo10.Text = "Demo10 - 绑定数据源";
            this.mnuDemo10.Click += new System.EventHandler(this.mnuDemo10_Click);
            // 
            // mnuDemo11
            // 
            this.mnuDemo11.Name = "mnuDemo11";
            this.mnuDemo11.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo11.Text = "Demo11 - OwnerDraw";
            this.mnuDemo11.Click += new System.EventHandler(this.mnuDemo11_Click);
            // 
            // mnuDemo12
            // 
            this.mnuDemo12.Name = "mnuDemo12";
            this.mnuDemo12.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo12.Text = "Demo12 - 条形码";
            this.mnuDemo12.Click += new System.EventHandler(this.mnuDemo12_Click);
            // 
            // mnuDemo13
            // 
            this.mnuDemo13.Name = "mnuDemo13";
            this.mnuDemo13.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo13.Text = "Demo13 - 拖放";
            this.mnuDemo13.Click += new System.EventHandler(this.mnuDemo13_Click);
            // 
            // mnuDemo14
            // 
            this.mnuDemo14.Name = "mnuDemo14";
            this.mnuDemo14.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo14.Text = "Demo14 - 树状表格";
            this.mnuDemo14.Click += new System.EventHandler(this.mnuDemo14_Click);
            // 
            // mnuDemo15
            // 
            this.mnuDemo15.Name = "mnuDemo15";
            this.mnuDemo15.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo15.Text = "Demo15 - 分页显示";
            this.mnuDemo15.Click += new System.EventHandler(this.mnuDemo15_Click);
            // 
            // mnuDemo16
            // 
            this.mnuDemo16.Name = "mnuDemo16";
            this.mnuDemo16.Size = new System.Drawing.Size(262, 22);
            this.mnuDemo16.Text = "Demo16 - 财务金额栏";
            this.mnuDemo16.Click += new System.EventHandler(this.mnuDemo16_Click);
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(509, 315);
            this.Controls.Add(this.MenuStrip1);
            this.Name = "frmMain";
            this.Text = "SelraVex for .NET Demo";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.MenuStrip1.ResumeLayout(false);
            this.MenuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
    }
}
