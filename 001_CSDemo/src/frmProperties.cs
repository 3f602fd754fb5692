/*
 * Fixed-size dialog whose whole client area is a PropertyGrid. After SetGrid hands it a
 * SelraVex.Grid, the user can view and change that grid's properties.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace CSDemo
{
    /// <summary>
    /// Summary description for frmProperties.
    /// </summary>
    public class frmProperties : System.Windows.Forms.Form
    {
		#region Windows 窗体设计器生成的代码
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.PropertyGrid propertyGrid1;

        public frmProperties()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
        }

        /// <summary>
        /// Edits made in the property grid are written straight to the passed object, not to a
        /// copy.
        /// </summary>
        public void SetGrid(SelraVex.Grid grid)
        {
	        propertyGrid1.Size = ClientSize;
	        propertyGrid1.SelectedObject = grid;
        }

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

		private void InitializeComponent()
		{ 
            this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
            this.SuspendLayout();
            // 
            // propertyGrid1
            // 
            this.propertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.propertyGrid1.Location = new System.Drawing.Point(0, 0);
            this.propertyGrid1.Name = "propertyGrid1";
            this.propertyGrid1.Size = new System.Drawing.Size(244, 318);
            this.propertyGrid1.TabIndex = 0;
            // 
            // frmProperties
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(244, 318);
            this.Controls.Add(this.propertyGrid1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmProperties";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "表格属性";
            this.ResumeLayout(false);

		}
		#endregion
    }
}
