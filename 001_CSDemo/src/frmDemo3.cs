/*
 * Turns a grid into a property sheet with collapsible groups. On load it fills a 25-row, 4-column
 * grid with five bold group rows (1, 10, 15, 17 and 22) and name/value rows under each. Column 1
 * holds a group's image, column 2 the property name and column 3 the value. Clicking a group's
 * image swaps Image2 (expanded) and Image1 (collapsed) and shows or hides that group's rows
 * through SetRowVisible. Other grid events fill combo lists, reset button-cell values or handle
 * the two hyperlink cells, all keyed by hard-coded row numbers that must match the layout built in
 * frmDemo3_Load.
 */
using SelraVex;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CSDemo
{
    /// <summary>
    /// Form holding a menu strip and a single grid used as a property box; all grid behaviour is
    /// driven by the row-keyed handlers below.
    /// </summary>
    public class frmDemo3 : System.Windows.Forms.Form
	{
        /// <summary>
        /// Designer container released in Dispose; nothing in InitializeComponent adds to it, so it
        /// can stay null, which Dispose checks.
        /// </summary>
        private System.ComponentModel.IContainer components;

		/// <summary>
		/// The controls and event wiring must exist before Load fires, since every handler below
		/// uses grid1.
		/// </summary>
		public frmDemo3()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
		}

        private void frmDemo3_Load(object sender, System.EventArgs e)
        {
            // Redraw stays off for the whole bulk setup and is turned back on with a Refresh at
            // the end, so the grid paints once.
            grid1.AutoRedraw = false;
            grid1.Cols = 4;
            grid1.Rows = 25;
            // Row 0 and column 0 are hidden, so visible content is rows 1 to 24 and columns 1 to
            // 3, which is why the click handler ignores MouseRow or MouseCol below 1.
            grid1.Row(0).Visible = false;
            grid1.Column(0).Visible = false;
            grid1.SelectionMode = SelraVex.SelectionModeEnum.ByRow;
            grid1.AutoScale = true;
            grid1.ExtendLastCol = true;
            grid1.DisplayFocusRect = false;
            grid1.LockButton = true;
            grid1.ReadonlyFocusRect = SelraVex.FocusRectEnum.None;
            grid1.BorderStyle = SelraVex.BorderStyleEnum.Fixed3D;
            grid1.ScrollBars = SelraVex.ScrollBarsEnum.Vertical;
            grid1.BackColorBkg = SystemColors.Control;
            grid1.GridColor = SystemColors.Control;
            grid1.DefaultFont = new System.Drawing.Font("Tahoma", 8.0F);
            // Column 1 of rows 1 to 24 (Rows - 1) is given the control colour so it reads as an
            // icon margin beside the names.
            SelraVex.Range Range = grid1.Range(1, 1, grid1.Rows - 1, 1);
            Range.Alignment = SelraVex.AlignmentEnum.LeftCenter;
            Range.BackColor = SystemColors.Control;
            // Both images are registered by key before any SetImage call, because SetImage and the
            // click handler refer to them only by key.
            grid1.Images.Add(CSDemo.Properties.Resources.Image1, "Image1");
            grid1.Images.Add(CSDemo.Properties.Resources.Image2, "Image2");
            // Each group starts expanded, so its header shows Image2; the click handler relies on
            // that pairing.
            grid1.Cell(1, 1).SetImage("Image2");
            grid1.Cell(1, 2).Text = "Appearance";
            grid1.Cell(1, 2).FontBold = true;
            // Columns 2 and 3 of a header row are merged so the bold group title spans the name
            // and value area.
            grid1.Range(1, 2, 1, 3).Merge();
            // Combo rows 2, 4 and 7 here and 11 to 14 below must match the cases in
            // grid1_ComboDropDown, or their list opens empty.
            grid1.Cell(2, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            grid1.Cell(4, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            grid1.Cell(7, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            // Button rows 3, 6, 8, 9 and 16 must match the cases in grid1_ButtonClick.
            grid1.Cell(3, 3).CellType = SelraVex.CellTypeEnum.Button;
            grid1.Cell(6, 3).CellType = SelraVex.CellTypeEnum.Button;
            grid1.Cell(8, 3).CellType = SelraVex.CellTypeEnum.Button;
            grid1.Cell(9, 3).CellType = SelraVex.CellTypeEnum.Button;
            grid1.Cell(2, 2).Text = "Appearance";
            grid1.Cell(2, 3).Text = "1 - 3D";
            grid1.Cell(3, 2).Text = "BackColor";
            grid1.Cell(3, 3).Text = "&HFFFFFF";
            grid1.Cell(4, 2).Text = "BorderStyle";
            grid1.Cell(4, 3).Text = "0 - None";
            grid1.Cell(5, 2).Text = "Caption";
            grid1.Cell(5, 3).Text = "Form1";
            grid1.Cell(6, 2).Text = "FillColor";
            grid1.Cell(6, 3).Text = "&HFFFFFF";
            grid1.Cell(7, 2).Text = "FillStyle";
            grid1.Cell(7, 3).Text = "0 - Solid";
            grid1.Cell(8, 2).Text = "ForeColor";
            grid1.Cell(8, 3).Text = "&H000000";
            grid1.Cell(9, 2).Text = "Picture";
            grid1.Cell(9, 3).Text = "Image1.bmp";
            grid1.Cell(10, 1).SetImage("Image2");
            grid1.Cell(10, 2).Text = "Behavior";
            grid1.Cell(10, 2).FontBold = true;
            grid1.Range(10, 2, 10, 3).Merge();
            grid1.Cell(12, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            grid1.Cell(13, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            grid1.Cell(14, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            grid1.Cell(11, 3).CellType = SelraVex.CellTypeEnum.ComboBox;
            grid1.Cell(11, 2).Text = "AutoRedraw";
            grid1.Cell(11, 3).Text = "False";
            grid1.Cell(12, 2).Text = "ClipControls";
            grid1.Cell(12, 3).Text = "True";
            grid1.Cell(13, 2).Text = "Enabled";
            grid1.Cell(13, 3).Text = "True";
            grid1.Cell(14, 2).Text = "Visible";
            grid1.Cell(14, 3).Text = "True";
            grid1.Cell(15, 1).SetImage("Image2");
            grid1.Cell(15, 2).Text = "Font";
            grid1.Cell(15, 2).FontBold = true;
            grid1.Range(15, 2, 15, 3).Merge();
            grid1.Cell(16, 3).CellType = SelraVex.CellTypeEnum.Button;
            grid1.Cell(16, 2).Text = "Font";
            grid1.Cell(16, 3).Text = "Tahoma";
            grid1.Cell(17, 1).SetImage("Image2");
            grid1.Cell(17, 2).Text = "Position";
            grid1.Cell(17, 2).FontBold = true;
            grid1.Range(17, 2, 17, 3).Merge();
            grid1.Cell(18, 2).Text = "Height";
            grid1.Cell(18, 3).Text = "2000";
            grid1.Cell(19, 2).Text = "Left";
            grid1.Cell(19, 3).Text = "280";
            grid1.Cell(20, 2).Text = "Top";
            grid1.Cell(20, 3).Text = "360";
            grid1.Cell(21, 2).Text = "Width";
            grid1.Cell(21, 3).Text = "3600";
            grid1.Cell(22, 1).SetImage("Image2");
            grid1.Cell(22, 2).Text = "Other";
            grid1.Cell(22, 2).FontBold = true;
            grid1.Range(22, 2, 22, 3).Merge();
            grid1.Cell(23, 2).Text = "HomePage";
            grid1.Cell(23, 3).Text = "SelraVex Technologies";
            // The Tag stores the address that grid1_HyperLinkClick passes out as the URL for row
            // 23.
            grid1.Cell(23, 3).Tag = "http://www.grid2000.com/cn";
            grid1.Cell(23, 3).CellType = SelraVex.CellTypeEnum.HyperLink;
            grid1.Cell(23, 3).ForeColor = System.Drawing.Color.Blue;
            grid1.Cell(24, 2).Text = "About";
            grid1.Cell(24, 3).Text = "About SelraVex";
            grid1.Cell(24, 3).CellType = SelraVex.CellTypeEnum.HyperLink;
            grid1.Cell(24, 3).ForeColor = System.Drawing.Color.Blue;
            grid1.Column(1).Width = 18;
            grid1.Column(2).Width = 80;
            grid1.Column(3).Width = 80;
            // Icon and name columns are locked and removed from tab order, so editing and keyboard
            // focus stay on the value column 3.
            grid1.Column(1).Locked = true;
            grid1.Column(2).Locked = true;
            grid1.Column(1).TabStop = false;
            grid1.Column(2).TabStop = false;
            // ComboBox(0) is the same combo object that grid1_ComboDropDown fills; its drop-down
            // uses the grid font set above.
            grid1.ComboBox(0).Locked = true;
            grid1.ComboBox(0).DropDownFont = grid1.DefaultFont;
            grid1.AutoRedraw = true;
            grid1.Refresh();
        }

        /// <summary>
        /// Keeps the grid covering the whole client area whenever the form is resized.
        /// </summary>
        private void frmDemo3_Resize(object sender, System.EventArgs e)
        {
            grid1.Size = this.ClientSize;
        }


        /// <summary>
        /// e.Row picks the value written. Rows 3 and 6 get white, 8 black, 9 "(None)" and 16
        /// "Arial", and any other row does nothing. The value goes into ActiveCell, not into the
        /// cell at e.Row and e.Col.
        /// </summary>
        private void grid1_ButtonClick(object Sender, SelraVex.Grid.ButtonClickEventArgs e)
        {
            switch (e.Row)
            {
                case 3:
                    grid1.ActiveCell.Text = "&HFFFFFF";
                    break;
                case 6:
                    grid1.ActiveCell.Text = "&HFFFFFF";
                    break;
                case 8:
                    grid1.ActiveCell.Text = "&H000000";
                    break;
                case 9:
                    grid1.ActiveCell.Text = "(None)";
                    break;
                case 16:
                    grid1.ActiveCell.Text = "Arial";
                    break;
            }
        }

        private void grid1_Click(object Sender, System.EventArgs e)
        {
            // Clicks on the hidden row 0 or column 0, or outside the cells, give values below 1
            // and are ignored.
            if (grid1.MouseRow < 1 || grid1.MouseCol < 1)
                return;
            // Only group header cells in column 1 carry an image key; other cells match neither
            // branch, so clicking them has no effect.
            if (grid1.ActiveCell.ImageKey == "Image1")
            {
                grid1.ActiveCell.SetImage("Image2");
                // Each case maps a header row to the inclusive range of rows under it, for example
                // row 1 to rows 2 to 9 and row 15 to row 16 alone; these ranges must track the
                // layout in frmDemo3_Load.
                switch (grid1.ActiveCell.Row)
                {
                    case 1:
                        SetRowVisible(2, 9, true);
                        break;
                    case 10:
                        SetRowVisible(11, 14, true);
                        break;
                    case 15:
                        SetRowVisible(16, 16, true);
                        break;
                    case 17:
                        SetRowVisible(18, 21, true);
                        break;
                    case 22:
                        SetRowVisible(23, 24, true);
                        break;
                }
            }
            else if (grid1.ActiveCell.ImageKey == "Image2")
            {
                // Image2 marks an expanded group, so clicking it collapses the group and switches
                // the image to Image1.
                grid1.ActiveCell.SetImage("Image1");
                switch (grid1.ActiveCell.Row)
                {
                    case 1:
                        SetRowVisible(2, 9, false);
                        break;
                    case 10:
                        SetRowVisible(11, 14, false);
                        break;
                    case 15:
                        SetRowVisible(16, 16, false);
                        break;
                    case 17:
                        SetRowVisible(18, 21, false);
                        break;
                    case 22:
                        SetRowVisible(23, 24, false);
                        break;
                }
            }
        }

        private void grid1_ComboDropDown(object Sender, SelraVex.Grid.ComboDropDownEventArgs e)
        {
            // The single shared combo box receives the items for the row being opened; rows not
            // listed get no items added.
            SelraVex.ComboBox combolist = grid1.ComboBox(0);
            switch (e.Row)
            {
                case 2:
                    combolist.Items.Add("0 - Flat");
                    combolist.Items.Add("1 - 3D");
                    break;
                case 4:
                    combolist.Items.Add("0 - None");
                    combolist.Items.Add("1 - Fixed Single");
                    combolist.Items.Add("2 - Sizable");
                    combolist.Items.Add("3 - Fixed Dialog");
                    combolist.Items.Add("4 - Fixed ToolWindow");
                    combolist.Items.Add("5 - Sizable ToolWindow");
                    break;
                case 7:
                    combolist.Items.Add("0 - Solid");
                    combolist.Items.Add("1 - Transparent");
                    break;
                case 11:
                case 12:
                case 13:
                case 14:
                    combolist.Items.Add("True");
                    combolist.Items.Add("False");
                    break;
            }
        }

        private void grid1_HyperLinkClick(object Sender, SelraVex.Grid.HyperLinkClickEventArgs e)
        {
            // Row 23 passes its Tag as the URL. Row 24 sets an empty URL, marks the event as
            // changed and opens the grid's about box instead.
            switch (e.Row)
            {
                case 23:
                    e.URL = grid1.Cell(e.Row, e.Col).Tag;
                    e.Changed = true;
                    break;
                case 24:
                    e.URL = "";
                    e.Changed = true;
                    grid1.AboutBox();
                    break;
            }
        }

        private void mnuQuit_Click(System.Object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void mnuAbout_Click(System.Object sender, System.EventArgs e)
        {
            // Shows the demo's description text in a message box with OK and an exclamation icon.
            MessageBox.Show(@"本例程演示如何制作一个类似属性框样式的表格。", @"演示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Shows or hides rows Row1 to Row2 inclusive with redraw off and then refreshes once. If
        /// Row1 is greater than Row2 no row changes, but the refresh still runs.
        /// </summary>
        private void SetRowVisible(int Row1, int Row2, Boolean Value)
        {
            grid1.AutoRedraw = false;
            for (int i = Row1; i <= Row2; i++)
            {
                grid1.Row(i).Visible = Value;
            }
            grid1.AutoRedraw = true;
            grid1.Refresh();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not during
            // finalization.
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
        /// Menu items created and wired in InitializeComponent; mnuQuit and mnuAbout route to the
        /// Click handlers above.
        /// </summary>
        internal System.Windows.Forms.MenuStrip MenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem mnuFile;
        internal System.Windows.Forms.ToolStripMenuItem mnuQuit;
        internal System.Windows.Forms.ToolStripMenuItem mnuAbout;
        /// <summary>
        /// The one grid whose Click, ButtonClick, ComboDropDown and HyperLinkClick events drive the
        /// form.
        /// </summary>
        private SelraVex.Grid grid1;

        /// <summary>
        /// Creates the grid and menu, wires the four grid events, the two menu Click events and
        /// Load, and sets the form to a fixed, centred dialog with no minimize or maximize box.
        /// Layout is suspended while properties are set and resumed at the end.
        /// </summary>
        private void InitializeComponent()
        {
            grid1 = new SelraVex.Grid();
            MenuStrip1 = new MenuStrip();
            mnuFile = new ToolStripMenuItem();
            mnuQuit = new ToolStripMenuItem();
            mnuAbout = new ToolStripMenuItem();
            MenuStrip1.SuspendLayout();
            SuspendLayout();
            //
            //grid1
            //
            grid1.DefaultFont = new Font("Tahoma", 8.0F);
            grid1.Dock = DockStyle.Fill;
            grid1.Location = new Point(0, 25);
            grid1.Name = "grid1";
            grid1.Size = new Size(222, 343);
            grid1.TabIndex = 0;
            grid1.Click += grid1_Click;
            grid1.ButtonClick += grid1_ButtonClick;
            grid1.ComboDropDown += grid1_ComboDropDown;
            grid1.HyperLinkClick += grid1_HyperLinkClick;
            //
            //MenuStrip1
            //
            MenuStrip1.Items.AddRange(new ToolStripItem[] { mnuFile, mnuAbout });
            MenuStrip1.Location = new Point(0, 0);
            MenuStrip1.Name = "MenuStrip1";
            MenuStrip1.Size = new Size(222, 25);
            MenuStrip1.TabIndex = 2;
            MenuStrip1.Text = "MenuStrip1";
            //
            //mnuFile
            //
            mnuFile.DropDownItems.AddRange(new ToolStripItem[] { mnuQuit });
            mnuFile.Name = "mnuFile";
            mnuFile.Size = new Size(58, 21);
            mnuFile.Text = "文件(&F)";
            //
            //mnuQuit
            //
            mnuQuit.Name = "mnuQuit";
            mnuQuit.Size = new Size(118, 22);
            mnuQuit.Text = "退出(&Q)";
            mnuQuit.Click += mnuQuit_Click;
            //
            //mnuAbout
            //
            mnuAbout.Name = "mnuAbout";
            mnuAbout.Size = new Size(60, 21);
            mnuAbout.Text = "关于(&A)";
            mnuAbout.Click += mnuAbout_Click;
            //
            //frmDemo3
            //
            AutoScaleDimensions = new SizeF(96.0F, 96.0F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(232, 368);
            Controls.Add(grid1);
            Controls.Add(MenuStrip1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmDemo3";
            ShowInTaskbar = false;
            SizeGripStyle = SizeGripStyle.Hide;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Demo3 - 属性框";
            Load += frmDemo3_Load;
            MenuStrip1.ResumeLayout(false);
            MenuStrip1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
