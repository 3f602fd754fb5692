/*
 * Dialog that adds or edits one use_datatabel record through a two-column grid: column 0 holds
 * column names and column 1 their values. Row 1 is checked against [student_name] and row 2
 * against [ID_number] for duplicates. An empty id label means add; otherwise it edits the record
 * with that autoid. Saved values are copied into the owner frmdatain's grid by refreshshow. While
 * open, the form takes over setreader.Setreader.ReceiveHandle and polls with timer1 for a card
 * number to put into row 2, then restores the previous handle on close.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using SelraVex;

namespace reader
{
    /// <summary>
    /// Summary description for frmAdd.
    /// </summary>
    public class frmadd : System.Windows.Forms.Form
    {
        /// <summary>
        /// ReceiveHandle value found at load, put back in FormClosing.
        /// </summary>
        IntPtr Handlebak;
        private System.Windows.Forms.Button OK;
        private System.Windows.Forms.Button cancel;
        public SelraVex.Grid grid1;
        /// <summary>
        /// Hidden label that this form never sets; empty means add mode, otherwise it holds the
        /// autoid being edited.
        /// </summary>
        public System.Windows.Forms.Label id;
        private System.Windows.Forms.Timer timer1;
        private System.Windows.Forms.Timer timer2;
        /// <summary>
        /// Owner form whose grid1 receives each saved row.
        /// </summary>
        frmdatain mefrm = null;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public frmadd(frmdatain frm)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            mefrm = frm;
        }

        /// <summary>
        /// Doubles single quotes so a value can sit inside a '...' literal, e.g. O'Neil becomes
        /// O''Neil.
        /// </summary>
        private static string SqlText(string value)
        {
            return value.Replace("'", "''");
        }

        /// <summary>
        /// Row 1 must be filled. After an add the form stays open, cleared, for the next record; an
        /// edit closes the form only when editdata succeeds.
        /// </summary>
        private void button1_Click(object sender, System.EventArgs e)
        {
            if (grid1.Cell(1, 1).Text.Trim() == "")
            {
                MessageBox.Show("please enter " + grid1.Cell(1, 0).Text + "   ", "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                grid1.Focus();
                grid1.Range(1, 1, 1, 1).SelectCells();
                return;

            }
            else if (id.Text == "")
            {
                adddata();
                return;
            }
            else if (!editdata())
                return;
            this.Close();
        }
        /// <summary>
        /// Rejects a duplicate row 1 or row 2 value, then inserts only the non-empty rows. Example:
        /// rows 1 and 3 filled, row 2 empty gives "insert into
        /// use_datatabel(&lt;name1&gt;,&lt;name3&gt;) values ('&lt;v1&gt;','&lt;v3&gt;')". Row 1 is
        /// always non-empty, so the list never starts with a comma.
        /// </summary>
        private bool adddata()
        {
            string sql = null;
            sql = "select *  from use_datatabel where [student_name]='" + SqlText(grid1.Cell(1, 1).Text.Trim()) + "'";
            if (PRIVALIO.CDBCLS.Sqlquery(sql))
            {
                MessageBox.Show(grid1.Cell(1, 0).Text + ":" + grid1.Cell(1, 1).Text + "  exist ", "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                grid1.Focus();
                grid1.Range(1, 1, 1, 1).SelectCells();
                return false;
            }
            sql = "select *  from use_datatabel where [ID_number]='" + SqlText(grid1.Cell(2, 1).Text.Trim()) + "'";
            if (PRIVALIO.CDBCLS.Sqlquery(sql))
            {
                MessageBox.Show(grid1.Cell(2, 0).Text + ":" + grid1.Cell(2, 1).Text + "  exist ", "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                grid1.Focus();
                grid1.Range(2, 1, 2, 1).SelectCells();
                return false;
            }

            string tmpstr = null;
            bool flag = false;
            sql = "insert into use_datatabel(";
            int i;
            for (i = 1; i < grid1.Rows; i++)
            {
                if (grid1.Cell(i, 1).Text.Trim() == "")
                    continue;
                if (flag)
                {
                    sql += ",";
                    tmpstr += ",";
                }
                sql += grid1.Cell(i, 0).Text.Trim();
                tmpstr += "'" + SqlText(grid1.Cell(i, 1).Text.Trim()) + "'";
                flag = true;
            }
            sql = sql + ") values (" + tmpstr + ")";
            if (!PRIVALIO.CDBCLS.ExecuteSQL(sql))
            {
                return false;
            }
            // Reads the new record back by its name, which the duplicate check keeps unique, to
            // get the first column as a 64-bit key for the owner grid.
            sql = "select * from use_datatabel where[student_name]='" + SqlText(grid1.Cell(1, 1).Text.Trim()) + "'";
            SqlDataReader rs = PRIVALIO.CDBCLS.DataReader(sql);

            if (rs == null)
            {
                return false;
            }
            if (rs.Read())
            {
                // Row 0 tells refreshshow to append a new row to the owner grid.
                refreshshow(0, rs.GetInt64(0));

                for (i = 1; i < grid1.Rows; i++)
                    grid1.Cell(i, 1).Text = "";
                grid1.Focus();
                grid1.Range(1, 1, 1, 1).SelectCells();
                OK.Enabled = false;
            }

            if (rs != null)
            {
                rs.Close();
                rs.Dispose();
            }
            return true;
        }

        /// <summary>
        /// Same duplicate checks, but ignoring the record's own autoid, which is inserted unquoted
        /// and so must be numeric. Unlike the insert, every row is written, and empty cells become
        /// NULL.
        /// </summary>
        private bool editdata()
        {
            string sql = null;
            sql = "select *  from use_datatabel where [student_name]='" + SqlText(grid1.Cell(1, 1).Text.Trim())
            + "'and [autoid]<>" + id.Text;
            if (PRIVALIO.CDBCLS.Sqlquery(sql))
            {
                MessageBox.Show(grid1.Cell(1, 0).Text + ":" + grid1.Cell(1, 1).Text + "  exist ", "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                grid1.Focus();
                grid1.Range(1, 1, 1, 1).SelectCells();
                return false;
            }
            sql = "select *  from use_datatabel where [ID_number]='" + SqlText(grid1.Cell(2, 1).Text.Trim())
            + "'and [autoid]<>" + id.Text;
            if (PRIVALIO.CDBCLS.Sqlquery(sql))
            {
                MessageBox.Show(grid1.Cell(2, 0).Text + ":" + grid1.Cell(2, 1).Text + "  exist ", "", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                grid1.Focus();
                grid1.Range(2, 1, 2, 1).SelectCells();
                return false;
            }
            bool flag = false;
            sql = "UPDATE use_datatabel SET ";
            for (int i = 1; i < grid1.Rows; i++)
            {
                if (flag)
                    sql += ",";
                if (grid1.Cell(i, 1).Text.Trim() == "")
                    sql += grid1.Cell(i, 0).Text.Trim() + "=NULL";
                else
                    sql += grid1.Cell(i, 0).Text.Trim() + "='" + SqlText(grid1.Cell(i, 1).Text.Trim()) + "'";
                flag = true;;
            }
            sql = sql + " where [autoid]=" + id.Text;
            if (!PRIVALIO.CDBCLS.ExecuteSQL(sql))
            {
                return false;
            }
            // Writes into the owner's active row, so that row must still be the one being edited.
            refreshshow(mefrm.grid1.ActiveCell.Row, Double.Parse(id.Text));
            return true;
        }

        private void cancel_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void frmAdd_Load(object sender, System.EventArgs e)
        {
            // Keeps the previous receiver so it can be restored, then makes this form the
            // receiver.
            Handlebak = setreader.Setreader.ReceiveHandle;
            setreader.Setreader.ReceiveHandle = this.Handle;
            grid1.Column(1).MaxLength = 50;
            grid1.Focus();
            grid1.Range(1, 1, 1, 1).SelectCells();
            grid1.Column(0).Alignment = SelraVex.AlignmentEnum.CenterBottom;
            // Row 0 is the header row; data rows start at 1.
            grid1.Row(0).Visible = false;
        }

        private void grid1_CellChanging(object Sender, Grid.CellChangingEventArgs e)
        {
            // Save starts disabled and is disabled again after an add; any edit re-enables it.
            OK.Enabled = true;
        }

        /// <summary>
        /// Puts autoid in owner column 0 and dialog row i's value in owner column i, e.g. row 3
        /// goes to column 3. The owner's columns must follow the dialog's row order.
        /// </summary>
        private void refreshshow(int row, double autoid)
        {
            if (row == 0)
            {
                mefrm.grid1.Rows += 1;
                row = mefrm.grid1.Rows - 1;
            }
            mefrm.grid1.Cell(row, 0).Text = autoid.ToString();
            for (int i = 1; i < grid1.Rows; i++)
                mefrm.grid1.Cell(row, i).Text = grid1.Cell(i, 1).Text.Trim();
            mefrm.grid1.Range(row, 1, row, 1).SelectCells();
        }

        /// <summary>
        /// Every 300 ms, acts only when this form is the receiver and DoCard is set. It copies
        /// CardNo[0] into row 2 and ignores any exception from that read.
        /// </summary>
        private void timer1_Tick(object sender, System.EventArgs e)
        {
            if (setreader.Setreader.ReceiveHandle != this.Handle)
                return;
            if (!setreader.Setreader.DoCard)
                return;
            timer1.Enabled = false;
            try
            {
                grid1.Cell(2, 1).Text = setreader.Setreader.CardNo[0];
            }
            catch
            { }
            // Polling pauses while timer2 clears DoCard on its next tick, so each card read is
            // taken once, then polling resumes.
            timer2.Interval = 1;
            timer2.Enabled = true;
        }

        private void timer2_Tick(object sender, System.EventArgs e)
        {
            timer2.Enabled = false;
            setreader.Setreader.DoCard = false;
            timer1.Enabled = true;
        }

        private void frmAdd_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Hands card input back to the receiver that was active before this form opened.
            setreader.Setreader.ReceiveHandle = Handlebak;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmadd));
            this.grid1 = new SelraVex.Grid();
            this.OK = new System.Windows.Forms.Button();
            this.cancel = new System.Windows.Forms.Button();
            this.id = new System.Windows.Forms.Label();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.timer2 = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            //
            // grid1
            //
            this.grid1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grid1.BackColor1 = System.Drawing.SystemColors.Info;
            this.grid1.BackColorBkg = System.Drawing.Color.White;
            this.grid1.BorderStyle = SelraVex.BorderStyleEnum.None;
            this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
            this.grid1.Cols = 2;
            this.grid1.DefaultFont = new System.Drawing.Font("宋体", 9F);
            this.grid1.DefaultRowHeight = ((short)(25));
            this.grid1.DisplayFocusRect = false;
            this.grid1.ExtendLastCol = true;
            this.grid1.Font = new System.Drawing.Font("宋体", 9F);
            this.grid1.GridColor = System.Drawing.SystemColors.ControlDarkDark;
            this.grid1.Location = new System.Drawing.Point(1, 1);
            this.grid1.Name = "grid1";
            this.grid1.Rows = 10;
            this.grid1.Size = new System.Drawing.Size(409, 326);
            this.grid1.TabIndex = 1;
            this.grid1.TabKeyMoveTo = SelraVex.TabKeyMoveToEnum.CurrentRow;
            this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
            this.grid1.CellChanging += new SelraVex.Grid.CellChangingEventHandler(this.grid1_CellChanging);
            //
            // OK
            //
            this.OK.Enabled = false;
            this.OK.Image = global::reader.Properties.Resources.DISK06;
            this.OK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.OK.Location = new System.Drawing.Point(247, 339);
            this.OK.Name = "OK";
            this.OK.Size = new System.Drawing.Size(68, 28);
            this.OK.TabIndex = 2;
            this.OK.Text = "Save";
            this.OK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.OK.UseVisualStyleBackColor = true;
            this.OK.Click += new System.EventHandler(this.button1_Click);
            //
            // cancel
            //
            this.cancel.Image = global::reader.Properties.Resources.OOFL;
            this.cancel.Location = new System.Drawing.Point(325, 339);
            this.cancel.Name = "cancel";
            this.cancel.Size = new System.Drawing.Size(68, 28);
            this.cancel.TabIndex = 3;
            this.cancel.Text = "Cancel";
            this.cancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.cancel.UseVisualStyleBackColor = true;
            this.cancel.Click += new System.EventHandler(this.cancel_Click);
            //
            // id
            //
            this.id.BackColor = System.Drawing.SystemColors.ActiveBorder;
            this.id.Location = new System.Drawing.Point(25, 344);
            this.id.Name = "id";
            this.id.Size = new System.Drawing.Size(36, 24);
            this.id.TabIndex = 4;
            this.id.Visible = false;
            //
            // timer1
            //
            this.timer1.Enabled = true;
            this.timer1.Interval = 300;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            //
            // timer2
            //
            this.timer2.Interval = 1;
            this.timer2.Tick += new System.EventHandler(this.timer2_Tick);
            //
            // frmadd
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(410, 373);
            this.Controls.Add(this.id);
            this.Controls.Add(this.cancel);
            this.Controls.Add(this.OK);
            this.Controls.Add(this.grid1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmadd";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Add";
            this.Load += new System.EventHandler(this.frmAdd_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmAdd_FormClosing);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
