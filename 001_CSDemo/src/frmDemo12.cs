/*
 * Shows a fixed-size demo window whose grid lists sample barcodes of several symbologies next to
 * one merged QR code cell. The load handler builds the whole table while automatic redraw is off,
 * then turns it back on and repaints once. Each menu item passes one setting or action straight to
 * the grid: toggling barcode text, toggling stretching, print preview, closing the window or
 * showing a message box. The grid is the only state the handlers share.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CSDemo
{
	public class frmDemo12 : System.Windows.Forms.Form
	{

#region 自动生成的代码

        private System.ComponentModel.IContainer components;

		public frmDemo12()
		{
			//自动生成的代码
			InitializeComponent();
		}

		//窗体重写 Dispose 以清理组件列表。
		protected override void Dispose(bool disposing)
		{
			// The components container is never assigned in this class, so the null check keeps
			// disposal from throwing.
			if (disposing) {
				if ((components != null)) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		//自动生成的代码
        private SelraVex.Grid grid1;
        internal System.Windows.Forms.MenuStrip MenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem mnuFile;
        internal System.Windows.Forms.ToolStripMenuItem mnuDisplayBarcodeText;
        internal System.Windows.Forms.ToolStripMenuItem mnuStretchBarcode;
        internal System.Windows.Forms.ToolStripSeparator ToolStripMenuItem1;
        internal System.Windows.Forms.ToolStripMenuItem mnuPrintPreview;
        internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
        internal System.Windows.Forms.ToolStripMenuItem mnuAbout;

        private void InitializeComponent()
		{
			this.grid1 = new SelraVex.Grid();
			this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
			this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuDisplayBarcodeText = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuStretchBarcode = new System.Windows.Forms.ToolStripMenuItem();
			this.ToolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
			this.mnuPrintPreview = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.MenuStrip1.SuspendLayout();
			this.SuspendLayout();
			//grid1
			this.grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8F);
			this.grid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grid1.Location = new System.Drawing.Point(0, 24);
			this.grid1.Name = "grid1";
			this.grid1.Size = new System.Drawing.Size(639, 422);
			this.grid1.TabIndex = 1;
			//MenuStrip1
			this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.mnuFile,
				this.mnuAbout
			});
			this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
			this.MenuStrip1.Name = "MenuStrip1";
			this.MenuStrip1.Padding = new System.Windows.Forms.Padding(5, 1, 0, 1);
			this.MenuStrip1.Size = new System.Drawing.Size(639, 24);
			this.MenuStrip1.TabIndex = 3;
			this.MenuStrip1.Text = "MenuStrip1";
			//mnuFile
			this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.mnuDisplayBarcodeText,
				this.mnuStretchBarcode,
				this.ToolStripMenuItem1,
				this.mnuPrintPreview,
				this.mnuQuit
			});
			this.mnuFile.Name = "mnuFile";
			this.mnuFile.Size = new System.Drawing.Size(58, 22);
			this.mnuFile.Text = "文件(&F)";
			//mnuDisplayBarcodeText
			this.mnuDisplayBarcodeText.Checked = true;
			this.mnuDisplayBarcodeText.CheckState = System.Windows.Forms.CheckState.Checked;
			this.mnuDisplayBarcodeText.Name = "mnuDisplayBarcodeText";
			this.mnuDisplayBarcodeText.Size = new System.Drawing.Size(139, 22);
			this.mnuDisplayBarcodeText.Text = "显示文字(&T)";
			this.mnuDisplayBarcodeText.Click += new System.EventHandler(this.mnuDisplayBarcodeText_Click);
			//mnuStretchBarcode
			this.mnuStretchBarcode.Name = "mnuStretchBarcode";
			this.mnuStretchBarcode.Size = new System.Drawing.Size(139, 22);
			this.mnuStretchBarcode.Text = "自动拉伸(&S)";
			this.mnuStretchBarcode.Click += new System.EventHandler(this.mnuStretchBarcode_Click);
			//ToolStripMenuItem1
			this.ToolStripMenuItem1.Name = "ToolStripMenuItem1";
			this.ToolStripMenuItem1.Size = new System.Drawing.Size(136, 6);
			//mnuPrintPreview
			this.mnuPrintPreview.Name = "mnuPrintPreview";
			this.mnuPrintPreview.Size = new System.Drawing.Size(139, 22);
			this.mnuPrintPreview.Text = "打印预览(&P)";
			this.mnuPrintPreview.Click += new System.EventHandler(this.mnuPrintPreview_Click);
			//mnuQuit
			this.mnuQuit.Name = "mnuQuit";
			this.mnuQuit.Size = new System.Drawing.Size(139, 22);
			this.mnuQuit.Text = "退出(&Q)";
			this.mnuQuit.Click += new System.EventHandler(this.mnuQuit_Click);
			//mnuAbout
			this.mnuAbout.Name = "mnuAbout";
			this.mnuAbout.Size = new System.Drawing.Size(60, 22);
			this.mnuAbout.Text = "关于(&A)";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			//frmDemo12
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(639, 446);
			this.Controls.Add(this.grid1);
			this.Controls.Add(this.MenuStrip1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDemo12";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo12 - 条形码";
			this.Load += new System.EventHandler(this.frmDemo12_Load);
			this.MenuStrip1.ResumeLayout(false);
			this.MenuStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

        }
        #endregion

        #region 程序代码
        private void mnuDisplayBarcodeText_Click(System.Object sender, System.EventArgs e)
		{
			// The check mark is flipped first and then read, so the grid gets the new state. The
			// item starts checked, so the first click sends false and hides the text.
			mnuDisplayBarcodeText.Checked = !mnuDisplayBarcodeText.Checked;
			grid1.DisplayBarcodeText = mnuDisplayBarcodeText.Checked;
		}
		private void mnuStretchBarcode_Click(System.Object sender, System.EventArgs e)
		{
			// This item starts unchecked, so the first click turns stretching on.
			mnuStretchBarcode.Checked = !mnuStretchBarcode.Checked;
			grid1.StretchBarcode = mnuStretchBarcode.Checked;
		}
		private void mnuPrintPreview_Click(System.Object sender, System.EventArgs e)
		{
			grid1.PrintPreview();
		}

		private void mnuQuit_Click(System.Object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void mnuAbout_Click(System.Object sender, System.EventArgs e)
		{
			System.Windows.Forms.MessageBox.Show("本例程演示如何使用条形码。", "演示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}

		private void frmDemo12_Resize(System.Object sender, System.EventArgs e)
		{
			grid1.Size = this.ClientSize;
		}

		private void frmDemo12_Load(System.Object sender, System.EventArgs e)
		{
			// Redraw stays off while the many cell properties below are set. It is turned back on
			// before the final Refresh, which paints the result once.
			grid1.AutoRedraw = false;
			grid1.AutoScale = true;

			// The header row is 20 pixels tall, and 50 is set as the default height.
			grid1.Row(0).Height = 20;
			grid1.DefaultRowHeight = 50;
			grid1.CommentWindowWidth = 250;
			grid1.BoldFixedCell = false;
			grid1.ExtendLastCol = true;
			// Eleven rows give the header row plus data rows 1 to 10.
			grid1.Rows = 11;
			grid1.Cols = 4;

			using (Graphics g = this.CreateGraphics())
			{
				// Scales the QR module from 3 pixels at 96 DPI. At 144 DPI, 3 × 144 / 96 = 4.5,
				// which the cast truncates to 4.
				grid1.QRCodeModuleSize = (int)(3f * g.DpiX / 96f);
			}

			grid1.Range(0, 1, 0, 2).Alignment = SelraVex.AlignmentEnum.CenterCenter;
			grid1.Cell(0, 1).Text = "类型";
			grid1.Cell(0, 2).Text = "条形码";
			grid1.Cell(0, 3).Text = "二维码";

			grid1.Column(1).Width = 120;
			grid1.Column(2).Width = 300;
			grid1.Column(3).Width = 120;
			grid1.Column(1).Alignment = SelraVex.AlignmentEnum.LeftCenter;
			grid1.Column(2).Alignment = SelraVex.AlignmentEnum.CenterCenter;

			// The bold font covers barcode column rows 1 to 10, although only rows 1 to 7 get
			// barcodes.
			grid1.Range(1, 2, 10, 2).Font = new Font("Arial", 8, FontStyle.Bold);

			//EAN13条形码（商品条码）
			grid1.Cell(1, 1).Text = "EAN13";
			grid1.Cell(1, 1).Comment = "EAN13是商品编码，必须是13位数字，第13位是根据前面12位运算后得到的。";
			grid1.Cell(1, 2).Text = "1234567890128";
			grid1.Cell(1, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(1, 2).BarcodeType = SelraVex.BarcodeTypeEnum.EAN13;

			//CODE39条形码
			grid1.Cell(2, 1).Text = "CODE39";
			grid1.Cell(2, 1).Comment = "CODE39支持的字符：空格, 数字, 大写字母, $, %, *, +, -, ., /。";
			grid1.Cell(2, 2).Text = "202201010888";
			grid1.Cell(2, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(2, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE39;

			//CODE128A条形码
			grid1.Cell(3, 1).Text = "CODE128A";
			grid1.Cell(3, 1).Comment = "CODE128A支持的字符：空格, 数字, 大写字母, 标点符号, @, #, $, %, ^, &, +, -, *, /。";
			grid1.Cell(3, 2).Text = "123-456-7890";
			grid1.Cell(3, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(3, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE128A;

			//CODE128B条形码
			grid1.Cell(4, 1).Text = "CODE128B";
			grid1.Cell(4, 1).Comment = "CODE128B支持的字符：空格, 数字, 小写字母, 大写字母, 标点符号, @, #, $, %, ^, &, +, -, *, /, ~。";
			grid1.Cell(4, 2).Text = "FLEX-20220101";
			grid1.Cell(4, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(4, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE128B;

			//CODE128C条形码
			grid1.Cell(5, 1).Text = "CODE128C";
			grid1.Cell(5, 1).Comment = "CODE128C只能包含数字。";
			grid1.Cell(5, 2).Text = "20220101001010020001";
			grid1.Cell(5, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(5, 2).BarcodeType = SelraVex.BarcodeTypeEnum.CODE128C;

			//EAN128条形码
			grid1.Cell(6, 1).Text = "EAN128";
			grid1.Cell(6, 1).Comment = "EAN128支持应用标识符，在两段数据之间可以插入FNC1分隔符（\\F）。";
			// In source, "\\F" is a backslash followed by F, the marker that the comment above
			// gives for the FNC1 separator.
			grid1.Cell(6, 2).Text = "0199310095000358\\F3008";
			grid1.Cell(6, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(6, 2).BarcodeType = SelraVex.BarcodeTypeEnum.EAN128;

			//Interleaved2of5条形码
			grid1.Cell(7, 1).Text = "INTERLEAVED2OF5";
			grid1.Cell(7, 1).Comment = "Interleaved2of5只能包含数字，数字的长度必须为偶数。";
			// This value has 20 digits, an even count, as the comment above requires.
			grid1.Cell(7, 2).Text = "20220101001010020001";
			grid1.Cell(7, 2).CellType = SelraVex.CellTypeEnum.BarCode;
			grid1.Cell(7, 2).BarcodeType = SelraVex.BarcodeTypeEnum.Interleaved2of5;

			//QRCode码
			grid1.CorrectionLevel = SelraVex.CorrectionLevelEnum.M;
			grid1.Cell(1, 3).Text = "http://www.sample.example";
			grid1.Cell(1, 3).BackColor = Color.LightBlue;
			grid1.Cell(1, 3).CellType = SelraVex.CellTypeEnum.QRCode;
			// Merges rows 1 to 7 of column 3, so the QR code is drawn in one tall cell beside the
			// barcode rows.
			grid1.Range(1, 3, 7, 3).Merge();

			grid1.AutoRedraw = true;
			grid1.Refresh();
        }
        #endregion

    }

}
