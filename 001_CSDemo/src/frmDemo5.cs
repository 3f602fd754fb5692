using System;
using System.Drawing;
using System.Windows.Forms;

using SelraVex;

namespace CSDemo
{
	/// <summary>
	/// Shows a table of phone costs with line, area and scatter charts built from it. The charts
	/// redraw when the figures are edited.
	/// </summary>
	public class frmDemo5 : System.Windows.Forms.Form
	{

		//Flag to indicate if the Load has completed.
		private bool mblnLoaded;

		#region Windows Form Designer generated code 

		public frmDemo5()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		//Form overrides dispose to clean up the component list.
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

		// Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		// NOTE: The following procedure is required by the Windows Form Designer
		// It can be modified using the Windows Form Designer.  
		// Do not modify it using the code editor.
		private SelraVex.Grid grid1;
		internal System.Windows.Forms.MenuStrip MenuStrip1;
		internal System.Windows.Forms.ToolStripMenuItem mnuFile;
		internal System.Windows.Forms.ToolStripMenuItem mnuPageSetup;
		internal System.Windows.Forms.ToolStripMenuItem mnuPrintPreview;
		internal System.Windows.Forms.ToolStripSeparator ToolStripMenuItem1;
		internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
		internal System.Windows.Forms.ToolStripMenuItem mnuAbout;

		private void InitializeComponent()
		{
			this.grid1 = new SelraVex.Grid();
			this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
			this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuPageSetup = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuPrintPreview = new System.Windows.Forms.ToolStripMenuItem();
			this.ToolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
			this.mnuQuit = new System.Windows.Forms.ToolStripMenuItem();
			this.mnuAbout = new System.Windows.Forms.ToolStripMenuItem();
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
			this.grid1.CellChange += new SelraVex.Grid.CellChangeEventHandler(this.grid1_CellChange);
			// 
			// MenuStrip1
			// 
			this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.mnuAbout});
			this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
			this.MenuStrip1.Name = "MenuStrip1";
			this.MenuStrip1.Size = new System.Drawing.Size(639, 25);
			this.MenuStrip1.TabIndex = 3;
			this.MenuStrip1.Text = "MenuStrip1";
			// 
			// mnuFile
			// 
			this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuPageSetup,
            this.mnuPrintPreview,
            this.ToolStripMenuItem1,
            this.mnuQuit});
			this.mnuFile.Name = "mnuFile";
			this.mnuFile.Size = new System.Drawing.Size(58, 21);
			this.mnuFile.Text = "文件(&F)";
			// 
			// mnuPageSetup
			// 
			this.mnuPageSetup.Name = "mnuPageSetup";
			this.mnuPageSetup.Size = new System.Drawing.Size(124, 22);
			this.mnuPageSetup.Text = "页面设置";
			this.mnuPageSetup.Click += new System.EventHandler(this.mnuPageSetup_Click);
			// 
			// mnuPrintPreview
			// 
			this.mnuPrintPreview.Name = "mnuPrintPreview";
			this.mnuPrintPreview.Size = new System.Drawing.Size(124, 22);
			this.mnuPrintPreview.Text = "打印预览";
			this.mnuPrintPreview.Click += new System.EventHandler(this.mnuPrintPreview_Click);
			// 
			// ToolStripMenuItem1
			// 
			this.ToolStripMenuItem1.Name = "ToolStripMenuItem1";
			this.ToolStripMenuItem1.Size = new System.Drawing.Size(121, 6);
			// 
			// mnuQuit
			// 
			this.mnuQuit.Name = "mnuQuit";
			this.mnuQuit.Size = new System.Drawing.Size(124, 22);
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
			// frmDemo5
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(639, 446);
			this.Controls.Add(this.grid1);
			this.Controls.Add(this.MenuStrip1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDemo5";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Demo5 - 图表";
			this.Load += new System.EventHandler(this.frmDemo5_Load);
			this.MenuStrip1.ResumeLayout(false);
			this.MenuStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		private void frmDemo5_Load(object sender, System.EventArgs e)
		{
			//Use this to incrase the performance during setting the properties.
			grid1.AutoRedraw = false;

			//Setup the grid.
			this.grid1.AutoScale = true;
			this.grid1.ExtendLastCol = true;
			this.grid1.GridColor = Color.White;

			// There must be at least 37 rows for the third chart's merged area.
			this.grid1.Rows = 40;
			this.grid1.Cols = 9;

			// This leaves room for the 12-point bold title set below.
			this.grid1.Row(1).Height = 36;
			this.grid1.Column(8).Width = 20;
			for (int intCnt = 1; intCnt <= 7; intCnt++)
			{
				this.grid1.Column(intCnt).Width = 75;
			}

			this.grid1.Cell(1, 1).Text = "电话费统计图表";
			this.grid1.Cell(2, 1).Text = "月份";
			this.grid1.Cell(3, 1).Text = "通话费";
			this.grid1.Cell(4, 1).Text = "上网费";
			this.grid1.Cell(2, 2).Text = "一月";
			this.grid1.Cell(2, 3).Text = "二月";
			this.grid1.Cell(2, 4).Text = "三月";
			this.grid1.Cell(2, 5).Text = "四月";
			this.grid1.Cell(2, 6).Text = "五月";
			this.grid1.Cell(2, 7).Text = "六月";
			this.grid1.Cell(3, 2).Text = "198";
			this.grid1.Cell(3, 3).Text = "128";
			this.grid1.Cell(3, 4).Text = "156";
			this.grid1.Cell(3, 5).Text = "156";
			this.grid1.Cell(3, 6).Text = "98";
			this.grid1.Cell(3, 7).Text = "100";
			this.grid1.Cell(4, 2).Text = "50";
			this.grid1.Cell(4, 3).Text = "86";
			this.grid1.Cell(4, 4).Text = "160";
			this.grid1.Cell(4, 5).Text = "136";
			this.grid1.Cell(4, 6).Text = "190";
			this.grid1.Cell(4, 7).Text = "196";

			//Add a chart.
			this.grid1.AddChart(6, 1);
			Chart oChart = this.grid1.Chart(6, 1);

			//Specify the data source.
			oChart.PlotBy = Chart.PlotTypeEnum.Rows;
			// Rows 2 to 4 and columns 1 to 7 hold the month names, the row captions and the two
			// series of six figures each. With RowPlot each row becomes one series.
			oChart.SetDataSource(2, 1, 4, 7);

			//Specify the type of the chart.
			oChart.ChartType = Chart.ChartTypeEnum.Line;

			//Turn on chart data labels.
			oChart.DisplayDataLabels = true;

			//Merge a rectangle for the chart.
			Range oRange = this.grid1.Range(6, 1, 15, 7);
			// The merged block of 10 rows by 7 columns, anchored at the cell passed to AddChart,
			// is the area the chart occupies.
			oRange.Merge();

			//Set the chart border.
			oRange.set_Borders(EdgeEnum.Outside, LineStyleEnum.Thin);


			//*******************************************************

			//Add another chart.
			this.grid1.AddChart(17, 1);

			//Obtain the Chart object.
			Chart oChart2 = this.grid1.Chart(17, 1);

			//Specify the data source.
			oChart2.SetDataSource(2, 1, 4, 7);

			//Specify the type of the chart.
			oChart2.ChartType = Chart.ChartTypeEnum.Area;

			//Merge a rectangle for the chart.
			Range oRange2 = this.grid1.Range(17, 1, 26, 7);
			oRange2.Merge();

			//Set the chart border.
			oRange2.set_Borders(EdgeEnum.Outside, LineStyleEnum.Thin);


			//*******************************************************

			//Add another chart.
			this.grid1.AddChart(28, 1);

			//Obtain the Chart object.
			Chart oChart3 = this.grid1.Chart(28, 1);

			//Specify the data source.
			oChart3.SetDataSource(2, 1, 4, 7);

			//Specify the type of the chart.
			oChart3.ChartType = Chart.ChartTypeEnum.Scatter;

			//Turn on chart data labels.
			oChart3.DisplayDataLabels = true;

			//Merge a rectangle for the chart.
			Range oRange3 = this.grid1.Range(28, 1, 37, 7);
			oRange3.Merge();

			//Set the chart border.
			oRange3.set_Borders(EdgeEnum.Outside, LineStyleEnum.Thin);


			//Set the other cell properties.
			this.grid1.Cell(1, 1).Font = new System.Drawing.Font("宋体", 12, FontStyle.Bold);
			// The title spans the same seven columns as the table and the charts.
			this.grid1.Range(1, 1, 1, 7).Merge();

			this.grid1.Range(1, 1, 2, 7).Alignment = AlignmentEnum.CenterCenter;
			this.grid1.Range(3, 1, 4, 1).Alignment = AlignmentEnum.CenterCenter;
			this.grid1.Range(3, 2, 4, 7).Alignment = AlignmentEnum.RightCenter;

			this.grid1.Range(2, 1, 2, 7).BackColor = Color.Gold;

			this.grid1.Range(2, 1, 4, 7).set_Borders(EdgeEnum.Outside | EdgeEnum.Inside, LineStyleEnum.Thin);

			//Setup the printed page.
			this.grid1.PageSetup.TopMargin = 2;
			this.grid1.PageSetup.BottomMargin = 2;
			this.grid1.PageSetup.CenterHorizontally = true;
			// These cover every chart up to row 37 and column 7. Rows 38 to 40 and column 8 are
			// not printed, so moving a chart past them needs these values raised.
			this.grid1.PageSetup.PrintRows = 37;
			this.grid1.PageSetup.PrintColumns = 7;

			//Resume the auto redraw.
			this.grid1.AutoRedraw = true;

			// Redraws once with all settings applied, since drawing was suspended during setup.
			this.grid1.Refresh();

			//When this flag is true, changes to the chart data refresh the grid.
			this.mblnLoaded = true;
		}

		private void frmDemo5_Resize(object sender, System.EventArgs e)
		{
			this.grid1.Size = this.ClientSize;
		}


		private void grid1_CellChange(object Sender, SelraVex.Grid.CellChangeEventArgs e)
		{
			// Only rows 2 to 4 feed the charts, so only edits there trigger a redraw. The flag
			// stays false until Load ends, so the many cell writes made during setup cause no
			// refreshes.
			if (this.mblnLoaded && (e.Row >= 2) && (e.Row <= 4))
			{
				this.grid1.Refresh();
			}
		}

		private void mnuPageSetup_Click(object sender, System.EventArgs e)
		{
			// Any exception from the dialog is shown in a message box instead of going unhandled.
			try
			{
				this.grid1.ShowPageSetupDialog();
			}
			catch (System.Exception ex)
			{
				MessageBox.Show(ex.Message, "演示", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void mnuPrintPreview_Click(object sender, System.EventArgs e)
		{
			try
			{
				this.grid1.PrintPreview();
			}
			catch (System.Exception ex)
			{
				MessageBox.Show(ex.Message, "演示", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void mnuQuit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			MessageBox.Show("本例程演示如何使用图表，有关图表的详细资料，请参阅帮助文档中Chart对象的相关主题。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

	}
}
