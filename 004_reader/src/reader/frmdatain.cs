/*
 * Lists every row of use_datatabel in autoid order in a locked grid, with the column names in row
 * 0. Add and Edit open the modal frmadd dialog, for a new record or for the selected one. On load
 * the form also takes the card reader's messages for its own window. NewDialog fills the dialog
 * from the list: the headers go into its column 0, and for an edit the row's values go into column
 * 1 and autoid into its id box.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace reader
{
    /// <summary>
    /// The records list, read-only: column 0 holds autoid, column i the field that frmadd shows in its row i.
    /// </summary>
    public class frmdatain : System.Windows.Forms.Form
    {
        public SelraVex.Grid grid1;
        private System.Windows.Forms.Button add;
        private System.Windows.Forms.Button edit;

        public frmdatain()
        {
            InitializeComponent();
        }

        private void frmdatain_Load(object sender, System.EventArgs e)
        {
            // The main form receives the card reader's cards while no dialog has taken them.
            setreader.Setreader.ReceiveHandle = this.Handle;
            SqlDataReader rs = PRIVALIO.CDBCLS.DataReader("select * from use_datatabel order by [autoid]");
            // A null reader leaves the grid at its single designer row, with no headers.
            if (rs == null)
                return;
            grid1.Cols = rs.FieldCount;
            for (int i = 0; i < rs.FieldCount; i++)
                grid1.Cell(0, i).Text = rs.GetName(i);
            while (rs.Read())
            {
                grid1.Rows += 1;
                for (int i = 0; i < rs.FieldCount; i++)
                    grid1.Cell(grid1.Rows - 1, i).Text = rs[i].ToString();
            }
            rs.Close();
        }

        // The dialog for a new record (row 0) or for the record in the given row of the list.
        private frmadd NewDialog(int row)
        {
            frmadd frm = new frmadd(this);
            // The dialog gets one row per list column and leaves row 0 unused. With autoid,
            // student_name and ID_number it fills rows 1 and 2, and autoid goes to the id box
            // instead.
            frm.grid1.Rows = grid1.Cols;
            for (int i = 1; i < grid1.Cols; i++)
            {
                frm.grid1.Cell(i, 0).Text = grid1.Cell(0, i).Text;
                if (row > 0)
                    frm.grid1.Cell(i, 1).Text = grid1.Cell(row, i).Text;
            }
            if (row > 0)
                frm.id.Text = grid1.Cell(row, 0).Text;
            // Each write above raised the dialog's CellChanging, which turns Save on: Save waits for the user's first edit.
            frm.Controls["OK"].Enabled = false;
            return frm;
        }

        private void add_Click(object sender, System.EventArgs e)
        {
            // A form shown with ShowDialog is hidden, not disposed, when it closes, so the using
            // disposes it.
            using (frmadd frm = NewDialog(0))
                frm.ShowDialog(this);
        }

        private void edit_Click(object sender, System.EventArgs e)
        {
            int row = grid1.ActiveCell.Row;
            // Row 0 is the header, so Edit does nothing unless a record row is active.
            if (row < 1)
                return;
            using (frmadd frm = NewDialog(row))
                frm.ShowDialog(this);
        }

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            this.grid1 = new SelraVex.Grid();
            this.add = new System.Windows.Forms.Button();
            this.edit = new System.Windows.Forms.Button();
            this.SuspendLayout();
            //
            // grid1
            //
            this.grid1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grid1.Cols = 1;
            this.grid1.Location = new System.Drawing.Point(1, 1);
            this.grid1.Locked = true;
            this.grid1.Name = "grid1";
            this.grid1.Rows = 1;
            this.grid1.Size = new System.Drawing.Size(630, 400);
            this.grid1.TabIndex = 0;
            //
            // add
            //
            this.add.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.add.Location = new System.Drawing.Point(485, 410);
            this.add.Name = "add";
            this.add.Size = new System.Drawing.Size(68, 28);
            this.add.TabIndex = 1;
            this.add.Text = "Add";
            this.add.Click += new System.EventHandler(this.add_Click);
            //
            // edit
            //
            this.edit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.edit.Location = new System.Drawing.Point(560, 410);
            this.edit.Name = "edit";
            this.edit.Size = new System.Drawing.Size(68, 28);
            this.edit.TabIndex = 2;
            this.edit.Text = "Edit";
            this.edit.Click += new System.EventHandler(this.edit_Click);
            //
            // frmdatain
            //
            this.ClientSize = new System.Drawing.Size(632, 445);
            this.Controls.Add(this.edit);
            this.Controls.Add(this.add);
            this.Controls.Add(this.grid1);
            this.Name = "frmdatain";
            this.Text = "reader";
            this.Load += new System.EventHandler(this.frmdatain_Load);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
