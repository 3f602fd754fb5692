/*
 * Fills two in-memory DataTables with sample products and categories, binds the product table to
 * the grid, and binds the category table to the combo box in grid column 3 so that the byte IDs
 * stored in the Category column are shown as category names. Loading happens in the form's Load
 * handler, so both tables and all grid setup exist only after the form has loaded. The menu
 * handlers toggle grid options and keep each menu item's check mark in step with the matching grid
 * property. The LeaveRow handler reads the check marks of mnuVerifyData and mnuAllowNew, so those
 * menu items also act as shared switches for row validation.
 */
using System;
using System.Data;
using System.Windows.Forms;
using SelraVex;
using Grid = SelraVex.Grid;

namespace CSDemo;

public partial class frmDemo10 : Form {
	/// <summary>
	/// Rows bound to grid1; stays null until frmDemo10_Load runs.
	/// </summary>
	DataTable productTable;
	/// <summary>
	/// Lookup list for the column 3 combo box; its ID column has the same byte type as
	/// productTable's Category column.
	/// </summary>
	DataTable categoryTable;

	public frmDemo10() {
		InitializeComponent();
	}

	void frmDemo10_Load(object sender, EventArgs e) {
		//
		// 数据源
		//
		// 见: http://northwind.codeplex.com/releases/view/48991
		//
		productTable = new DataTable();
		productTable.Columns.Add("Product ID", typeof(int));
		productTable.Columns.Add("Product Name", typeof(string));
		// Holds a category ID from 0 to 7, which is a key into categoryTable.ID rather than a
		// name.
		productTable.Columns.Add("Category", typeof(byte));
		productTable.Columns.Add("Unit Price", typeof(double));
		productTable.Columns.Add("Discontinued", typeof(bool));

		categoryTable = new DataTable();
		categoryTable.Columns.Add("ID", typeof(byte));
		categoryTable.Columns.Add("Name", typeof(string));

		productTable.Rows.Add([1, "Chai", (byte)0, 18d, false]);
		productTable.Rows.Add([2, "Chang", (byte)0, 19d, false]);
		productTable.Rows.Add([3, "Aniseed Syrup", (byte)1, 10d, false]);
		productTable.Rows.Add([4, "Chef Anton's Cajun Seasoning", (byte)1, 22d, true]);
		productTable.Rows.Add([5, "Chef Anton's Gumbo Mix", (byte)1, 21.35d, true]);
		productTable.Rows.Add([6, "Grandma's Boysenberry Spread", (byte)1, 25d, false]);
		productTable.Rows.Add([7, "Uncle Bob's Organic Dried Pears", (byte)6, 30d, false]);
		productTable.Rows.Add([8, "Northwoods Cranberry Sauce", (byte)1, 40d, false]);
		productTable.Rows.Add([9, "Mishi Kobe Niku", (byte)5, 97d, true]);
		productTable.Rows.Add([10, "Ikura", (byte)7, 31d, true]);
		productTable.Rows.Add([11, "Queso Cabrales", (byte)3, 21d, false]);
		productTable.Rows.Add([12, "Queso Manchego La Pastora", (byte)3, 38d, false]);
		productTable.Rows.Add([13, "Konbu", (byte)7, 6d, false]);
		productTable.Rows.Add([14, "Tofu", (byte)6, 23.25d, false]);
		productTable.Rows.Add([15, "Genen Shouyu", (byte)1, 15.5d, false]);
		productTable.Rows.Add([16, "Pavlova", (byte)2, 17.45d, false]);
		productTable.Rows.Add([17, "Alice Mutton", (byte)5, 39d, true]);
		productTable.Rows.Add([18, "Carnarvon Tigers", (byte)7, 62.5d, false]);
		productTable.Rows.Add([19, "Teatime Chocolate Biscuits", (byte)2, 9.2d, false]);
		productTable.Rows.Add([20, "Sir Rodney's Marmalade", (byte)2, 81d, false]);
		productTable.Rows.Add([21, "Sir Rodney's Scones", (byte)2, 10d, false]);
		productTable.Rows.Add([22, "Nord-Ost Matjeshering", (byte)7, 25.89d, false]);
		productTable.Rows.Add([23, "Gorgonzola Telino", (byte)3, 12.5d, false]);
		productTable.Rows.Add([24, "Mascarpone Fabioli", (byte)3, 32d, false]);
		productTable.Rows.Add([25, "Geitost", (byte)3, 2.5d, false]);
		productTable.Rows.Add([26, "Sasquatch Ale", (byte)0, 14d, false]);
		productTable.Rows.Add([27, "Steeleye Stout", (byte)0, 18d, false]);
		productTable.Rows.Add([28, "Inlagd Sill", (byte)7, 19d, false]);
		productTable.Rows.Add([29, "Gravad lax", (byte)7, 26d, false]);
		productTable.Rows.Add([30, "Chartreuse verte", (byte)0, 18d, false]);
		productTable.Rows.Add([31, "Boston Crab Meat", (byte)7, 18.4d, false]);
		productTable.Rows.Add([32, "Jack's New England Clam Chowder", (byte)7, 9.65d, false]);
		productTable.Rows.Add([33, "Singaporean Hokkien Fried Mee", (byte)4, 14d, true]);
		productTable.Rows.Add([34, "Ipoh Coffee", (byte)0, 46d, false]);
		productTable.Rows.Add([35, "Gula Malacca", (byte)1, 19.45d, false]);
		productTable.Rows.Add([36, "Spegesild", (byte)7, 12d, false]);
		productTable.Rows.Add([37, "Zaanse koeken", (byte)2, 9.5d, false]);
		productTable.Rows.Add([38, "Chocolade", (byte)2, 12.75d, false]);
		productTable.Rows.Add([39, "Maxilaku", (byte)2, 20d, false]);
		productTable.Rows.Add([40, "Outback Lager", (byte)0, 15d, false]);

		categoryTable.Rows.Add([0, "Beverages"]);
		categoryTable.Rows.Add([1, "Condiments"]);
		categoryTable.Rows.Add([2, "Confections"]);
		categoryTable.Rows.Add([3, "Dairy Products"]);
		categoryTable.Rows.Add([4, "Grains/Cereals"]);
		categoryTable.Rows.Add([5, "Meat/Poultry"]);
		categoryTable.Rows.Add([6, "Produce"]);
		categoryTable.Rows.Add([7, "Seafood"]);

		//
		// 初始化表格
		//
		grid1.DataSource = productTable;
		grid1.AutoScale = true;
		grid1.BoldFixedCell = false;
		grid1.DisplayFocusRect = false;
		grid1.DisplayRowArrow = true;
		grid1.ExtendLastCol = true;
		grid1.AllowUserSort = false;
		grid1.AllowFilter = true;
		grid1.AdditionalSettings = 32;

		// Row 0 is the header row; these texts replace the English column names with Chinese
		// captions.
		grid1.Row(0).Height = 22;
		grid1.Cell(0, 1).Text = "产品编号";
		grid1.Cell(0, 2).Text = "产品名称";
		grid1.Cell(0, 3).Text = "类别";
		grid1.Cell(0, 4).Text = "单价";
		grid1.Cell(0, 5).Text = "已终止";
		grid1.Column(0).Width = 16;
		grid1.Column(1).Width = 80;
		grid1.Column(2).Width = 220;
		grid1.Column(3).Width = 120;
		grid1.Column(4).Width = 80;
		grid1.Column(5).Width = 80;
		grid1.Column(1).Alignment = AlignmentEnum.RightCenter;
		grid1.Column(3).Alignment = AlignmentEnum.LeftCenter;
		grid1.Column(3).CellType = CellTypeEnum.ComboBox;
		grid1.Column(3).Mask = MaskEnum.Digital;	// 强制用户从列表中选择值
		grid1.ComboBox(3).DropDownFont = new System.Drawing.Font("Tahoma", 8);
		// With ValueMember "ID" and DisplayMember "Name", a cell holding 0 displays "Beverages"
		// and a cell holding 7 displays "Seafood".
		grid1.ComboBox(3).DataSource = categoryTable;
		grid1.ComboBox(3).ValueMember = "ID";
		grid1.ComboBox(3).DisplayMember = "Name";
		grid1.ComboBox(3).Locked = true;
		grid1.ComboBox(3).AutoComplete = true;

		grid1.Refresh();
	}

	/// <summary>
	/// Checks product name, then category, then price, and stops at the first empty one: it cancels
	/// leaving the row and warns. Because e.Cancel is set, the user stays on that row until the
	/// field is filled.
	/// </summary>
	private void grid1_LeaveRow(object Sender, Grid.LeaveRowEventArgs e) {
		// 演示如何验证数据
		if (!mnuVerifyData.Checked) { return; }
		// Row 0 is the header and is never validated.
		if (e.Row < 1) { return; }
		// When the grid has N rows, row N-1 is skipped only while adding new rows is switched on,
		// so leaving the blank last row is not blocked.
		if (e.Row == grid1.Rows - 1 && mnuAllowNew.Checked) { return; }  // 添加新行
		if (grid1.Cell(e.Row, 2).Text == "") {
			e.Cancel = true;
			MessageBox.Show("[产品名称] 不能为空，请重新输入。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return;
		}
		if (grid1.Cell(e.Row, 3).Text == "") {
			e.Cancel = true;
			MessageBox.Show("[类别] 不能为空，请重新输入。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return;
		}
		if (grid1.Cell(e.Row, 4).Text == "") {
			e.Cancel = true;
			MessageBox.Show("[单价] 不能为空，请重新输入。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return;
		}
	}

	/// <summary>
	/// Only columns 1 and 4 get a message; a mask error in any other column is not reported here.
	/// </summary>
	private void grid1_MaskError(object Sender, Grid.MaskErrorEventArgs e) {
		if (e.Col == 1) {
			MessageBox.Show("[产品编号] 列只能输入数字。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return;
		}
		if (e.Col == 4) {
			MessageBox.Show("[单价] 列只能输入数字。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return;
		}
	}

	/// <summary>
	/// The dialog offers only Yes and No; only No cancels the delete.
	/// </summary>
	private void grid1_BeforeUserDeleteRow(object Sender, Grid.BeforeUserDeleteRowEventArgs e) {
		// 删除行前确认
		if (MessageBox.Show("您确定要删除选中的行？", "演示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No) {
			e.Cancel = true;
		}
	}

	private void mnuAllowFilter_Click(object sender, EventArgs e) {
		mnuAllowFilter.Checked = !mnuAllowFilter.Checked;
		grid1.AllowFilter = mnuAllowFilter.Checked;
	}

	/// <summary>
	/// Turning sorting off also removes any sort already applied, so the grid does not stay sorted
	/// in a state the user can no longer change.
	/// </summary>
	private void mnuAllowUserSort_Click(object sender, EventArgs e) {
		mnuAllowUserSort.Checked = !mnuAllowUserSort.Checked;
		grid1.AllowUserSort = mnuAllowUserSort.Checked;
		if (!grid1.AllowUserSort) { grid1.RemoveSort(); }
	}

	private void mnuRemoveSort_Click(object sender, EventArgs e) {
		grid1.RemoveSort();
	}

	private void mnuAllowNew_Click(object sender, EventArgs e) {
		// 是否允许用户通过在最后一行输入数据来向BindingManagerBase添加新数据
		grid1.EndCurrentEdit();
		mnuAllowNew.Checked = !mnuAllowNew.Checked;
		grid1.AllowNew = mnuAllowNew.Checked;
	}

	private void mnuNullText_Click(object sender, EventArgs e) {
		// 为添加空值提供显示文本
		mnuNullText.Checked = !mnuNullText.Checked;
		// Refresh is needed afterwards so that cells already painted pick up the new null text.
		if (mnuNullText.Checked) {
			grid1.NullText = "(Null)";
		} else {
			grid1.NullText = "";
		}
		grid1.Refresh();
	}

	/// <summary>
	/// Only flips the check mark; grid1_LeaveRow reads it on each row change.
	/// </summary>
	private void mnuVerifyData_Click(object sender, EventArgs e) {
		mnuVerifyData.Checked = !mnuVerifyData.Checked;
	}

	private void mnuAddNew_Click(object sender, EventArgs e) {
		// 向数据源中添加新行
		grid1.EndCurrentEdit();
		// Ends the current edit first, then adds the new row through the grid's list manager
		// rather than to productTable directly.
		grid1.ListManager.AddNew();
	}

	private void mnuDeleteRows_Click(object sender, EventArgs e) {
		// 删除选定行
		grid1.Selection.DeleteByRow();
	}

	private void mnuQuit_Click(object sender, EventArgs e) {
		Close();
	}

	/// <summary>
	/// Shows a fixed message only.
	/// </summary>
	private void mnuAbout_Click(object sender, EventArgs e) {
		MessageBox.Show("本例程演示如何将控件绑定到数据源。", "演示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
	}
}
