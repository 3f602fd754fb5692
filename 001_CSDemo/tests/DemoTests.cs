using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CSDemo;
using SelraVex;
using Xunit;

// Grids built in parallel under Mono corrupt memory.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CSDemo.Tests
{
    /// <summary>Drives the demo forms as a user would: menus, cell edits and the grid's input events.</summary>
    public class DemoTests : IDisposable
    {
        const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
        readonly List<Exception> errors = new List<Exception>();
        readonly List<string> modals = new List<string>();
        readonly Timer closer = new Timer { Interval = 200 };
        DialogResult answer = DialogResult.Cancel;

        public DemoTests()
        {
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
            Application.ThreadException += OnThreadException;
            // Message boxes and dialogs are modal: they are answered from a timer.
            closer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray())
                {
                    modals.Add(f.Text);
                    f.DialogResult = answer;
                }
            };
            closer.Start();
        }

        void OnThreadException(object s, System.Threading.ThreadExceptionEventArgs e) => errors.Add(e.Exception);

        public void Dispose()
        {
            closer.Dispose();
            Application.ThreadException -= OnThreadException;
            Assert.Empty(errors);
        }

        static T Open<T>() where T : Form, new()
        {
            T form = new T();
            form.Show();
            Application.DoEvents();
            return form;
        }

        static object Field(object o, string name) => o.GetType().GetField(name, Any).GetValue(o);

        static Grid GridOf(Form f) => (Grid)Field(f, "grid1");

        static void Call(object o, string name, params object[] args)
        {
            if (args.Length == 0) args = new object[] { null, EventArgs.Empty };
            o.GetType().GetMethod(name, Any).Invoke(o, args);
            Application.DoEvents();
        }

        void Close(Form f)
        {
            f.Close();
            f.Dispose();
            Application.DoEvents();
        }

        static void Raise(Control c, string method, EventArgs e) => typeof(Control).GetMethod(method, Any).Invoke(c, new object[] { e });

        /// <summary>A point of the cell where it shows on the grid, found as the mouse would.</summary>
        static Point CellPoint(Grid g, int row, int col)
        {
            for (int y = 0; y < g.ClientSize.Height; y += 2)
                for (int x = 0; x < g.ClientSize.Width; x += 2)
                {
                    Cell c = g.HitTest(x, y);
                    if (c != null && c.Row == row && c.Col == col) return new Point(x + 1, y + 1);
                }
            throw new ArgumentException("The cell is not on screen.");
        }

        /// <summary>The text box of the cell editor open on the grid.</summary>
        static TextBox Editor(Grid g) => g.Controls.Cast<Control>().Where(c => c.Visible).SelectMany(c => c.Controls.OfType<TextBox>()).First();

        /// <summary>Keys typed into a text box: KeyPress, then the character goes in where the box lets it through.</summary>
        static void Type(TextBox box, string text)
        {
            foreach (char ch in text)
            {
                var e = new KeyPressEventArgs(ch);
                Raise(box, "OnKeyPress", e);
                if (!e.Handled) box.SelectedText = e.KeyChar.ToString();
            }
            Application.DoEvents();
        }

        static void Key(Control c, Keys key)
        {
            Raise(c, "OnKeyDown", new KeyEventArgs(key));
            Application.DoEvents();
        }

        /// <summary>A press on the cell with the mouse pointer over it.</summary>
        static void Press(Grid g, int row, int col, MouseButtons button)
        {
            Point p = CellPoint(g, row, col);
            Cursor.Position = g.PointToScreen(p);
            Application.DoEvents();
            Raise(g, "OnMouseDown", new MouseEventArgs(button, 1, p.X, p.Y, 0));
            Application.DoEvents();
        }

        [Fact]
        public void MainMenuOpensAndClosesEveryDemo()
        {
            frmMain main = Open<frmMain>();
            for (int i = 1; i <= 16; i++) Call(main, "mnuDemo" + i + "_Click");
            Assert.Equal(16, modals.Count(t => t.StartsWith("Demo")));
            Close(main);
        }

        [Fact]
        public void Demo01_PickingARowInTheDropDownSetsTheComboValue()
        {
            frmDemo1 f = Open<frmDemo1>();
            Grid g = GridOf(f), list = (Grid)Field(f, "dropdownGrid");
            Press(g, 1, 2, MouseButtons.Left);
            ((System.Windows.Forms.ToolStripDropDown)Field(f, "dropDown")).Show(g, Point.Empty);
            Application.DoEvents();
            Press(list, 4, 2, MouseButtons.Left);
            Raise(list, "OnClick", EventArgs.Empty);
            Assert.Equal(4, Convert.ToInt32(g.ComboBox(2).Value));
            Close(f);
        }

        [Fact]
        public void Demo02_InsertRowShiftsTheSelectedRowsDown()
        {
            frmDemo2 f = Open<frmDemo2>();
            Grid g = GridOf(f);
            int rows = g.Rows;
            g.Cell(1, 1).Text = "a";
            g.Range(1, 1, 2, 2).SelectCells();
            Call(f, "mnuInsertRow_Click");
            Assert.Equal(rows + 2, g.Rows);
            Assert.Equal("a", g.Cell(3, 1).Text);
            Close(f);
        }

        [Fact]
        public void Demo03_ClickOnAGroupIconCollapsesItsRows()
        {
            frmDemo3 f = Open<frmDemo3>();
            Grid g = GridOf(f);
            Press(g, 1, 1, MouseButtons.Left);
            Raise(g, "OnClick", EventArgs.Empty);
            Assert.False(g.Row(2).Visible);
            Assert.Equal("Image1", g.Cell(1, 1).ImageKey);
            Close(f);
        }

        [Fact]
        public void Demo04_ChoosingADataTypeFillsItsLength()
        {
            frmDemo4 f = Open<frmDemo4>();
            Grid g = GridOf(f);
            Press(g, 10, 2, MouseButtons.Left);
            Type(Editor(g), "int");
            Key(Editor(g), Keys.Enter);
            Assert.Equal("4", g.Cell(10, 3).Text);
            Assert.Equal("1", g.Cell(10, 4).Text);
            Close(f);
        }

        [Fact]
        public void Demo04_ADuplicateColumnNameKeepsTheFocus()
        {
            frmDemo4 f = Open<frmDemo4>();
            Grid g = GridOf(f);
            Press(g, 12, 1, MouseButtons.Left);
            Type(Editor(g), "address");
            Key(Editor(g), Keys.Enter);
            Assert.Equal(new[] { 12, 1 }, new[] { g.ActiveCell.Row, g.ActiveCell.Col });
            Assert.True(g.EditorVisible);
            Assert.Contains("演示", modals);
            Close(f);
        }

        [Fact]
        public void Demo04_ATypeNotInTheListIsRefused()
        {
            frmDemo4 f = Open<frmDemo4>();
            Grid g = GridOf(f);
            Press(g, 11, 2, MouseButtons.Left);
            Type(Editor(g), "zz");
            Key(Editor(g), Keys.Enter);
            Assert.Equal(new[] { 11, 2 }, new[] { g.ActiveCell.Row, g.ActiveCell.Col });
            Assert.Contains("演示", modals);
            Close(f);
        }

        [Fact]
        public void Demo04_EditingTheLastRowAppendsARow()
        {
            frmDemo4 f = Open<frmDemo4>();
            Grid g = GridOf(f);
            int rows = g.Rows;
            g.Cell(rows - 1, 1).EnsureVisible();
            Press(g, rows - 1, 1, MouseButtons.Left);
            Type(Editor(g), "Memo");
            Assert.Equal(rows + 1, g.Rows);
            Assert.Equal("Memo", g.Cell(rows - 1, 1).Text);
            Close(f);
        }

        [Fact]
        public void Demo05_ChartsSitUnderTheTable()
        {
            frmDemo5 f = Open<frmDemo5>();
            Grid g = GridOf(f);
            g.Cell(3, 2).Text = "123";
            Assert.Equal(SelraVex.Chart.ChartTypeEnum.Line, g.Chart(6, 1).ChartType);
            Close(f);
        }

        [Fact]
        public void Demo06_ClearingTheCheckBoxDropsTheLineSpacing()
        {
            frmDemo6 f = Open<frmDemo6>();
            Grid g = GridOf(f);
            Press(g, 4, 2, MouseButtons.Left);
            Assert.Equal(0, g.LineSpacing);
            Press(g, 4, 2, MouseButtons.Left);
            Assert.Equal(20, g.LineSpacing);
            Close(f);
        }

        [Fact]
        public void Demo07_EditingAPriceUpdatesAmountAndTotal()
        {
            frmDemo7 f = Open<frmDemo7>();
            Grid g = GridOf(f);
            float total = g.Cell(g.Rows - 1, 5).SingleValue, old = g.Cell(2, 5).SingleValue;
            g.Cell(2, 3).Text = "100";
            float amount = 100 * g.Cell(2, 4).SingleValue;
            Assert.Equal(amount, g.Cell(2, 5).SingleValue);
            Assert.Equal(total - old + amount, g.Cell(g.Rows - 1, 5).SingleValue);
            Close(f);
        }

        [Fact]
        public void Demo08_CellsShowAndStoreTheArray()
        {
            frmDemo8 f = Open<frmDemo8>();
            Grid g = GridOf(f);
            string[,] cells = (string[,])Field(f, "marrCellText");
            Assert.Equal(cells[5, 3], g.Cell(5, 3).Text);
            g.Cell(5, 3).Text = "777";
            Assert.Equal("777", cells[5, 3]);
            Close(f);
        }

        [Fact]
        public void Demo09_LightGreenColoursTheHeaders()
        {
            frmDemo9 f = Open<frmDemo9>();
            Grid g = GridOf(f);
            Call(f, "mnuColor2_Click");
            Assert.Equal(Color.FromArgb(230, 240, 242).ToArgb(), g.BackColorFixed.ToArgb());
            Close(f);
        }

        [Fact]
        public void Demo10_AddNewRowAndTheNewRowLineAddRowsToTheTable()
        {
            frmDemo10 f = Open<frmDemo10>();
            Grid g = GridOf(f);
            var table = (System.Data.DataTable)Field(f, "productTable");
            int count = table.Rows.Count;
            Call(f, "mnuAddNew_Click");
            Press(g, g.Rows - 2, 2, MouseButtons.Left);
            Type(Editor(g), "Added");
            Press(g, g.Rows - 1, 2, MouseButtons.Left);
            Type(Editor(g), "Typed");
            Press(g, g.Rows - 5, 2, MouseButtons.Left);
            Assert.Equal(new[] { "Added", "Typed" }, table.Rows.Cast<System.Data.DataRow>().Skip(count).Select(r => (string)r["Product Name"]));
            Close(f);
        }

        [Fact]
        public void Demo10_AnsweringNoKeepsTheRows()
        {
            frmDemo10 f = Open<frmDemo10>();
            Grid g = GridOf(f);
            int rows = g.Rows;
            answer = DialogResult.No;
            g.Range(3, 1, 4, 1).SelectCells();
            Call(f, "mnuDeleteRows_Click");
            Assert.Equal(rows, g.Rows);
            Close(f);
        }

        [Fact]
        public void Demo11_DrawsProgressAndStarsItself()
        {
            frmDemo11 f = Open<frmDemo11>();
            Grid g = GridOf(f);
            var handled = new HashSet<int>();
            g.OwnerDrawCell += (s, e) => { if (e.Handled) handled.Add(e.Col); };
            g.Refresh();
            Assert.Equal(new[] { 2, 3 }, handled.OrderBy(c => c));
            Close(f);
        }

        [Fact]
        public void Demo12_ShowTextTogglesTheBarcodeText()
        {
            frmDemo12 f = Open<frmDemo12>();
            Grid g = GridOf(f);
            Call(f, "mnuDisplayBarcodeText_Click");
            Assert.False(g.DisplayBarcodeText);
            Close(f);
        }

        [Fact]
        public void Demo13_AListItemDroppedOnTheGridBecomesARow()
        {
            frmDemo13 f = Open<frmDemo13>();
            Grid g = GridOf(f);
            ListView list = (ListView)Field(f, "listView1");
            int rows = g.Rows;
            object item = Activator.CreateInstance(typeof(frmMain).Assembly.GetType("CSDemo.DraggedItem"), list.Items[0]);
            Call(f, "grid1_DragDrop", g, new DragEventArgs(new DataObject(item), 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move));
            Assert.Equal(rows + 1, g.Rows);
            Assert.Equal("ListView", g.Cell(g.Rows - 1, 1).Text);
            Assert.Equal(4, list.Items.Count);
            Close(f);
        }

        [Fact]
        public void Demo14_RightClickOnTheRootOffersCollapse()
        {
            frmDemo14 f = Open<frmDemo14>();
            Grid g = GridOf(f);
            Press(g, 1, 1, MouseButtons.Right);
            Assert.True(((ContextMenuStrip)Field(f, "ContextMenuStrip1")).Visible);
            Assert.False(((ToolStripItem)Field(f, "mnuExpand")).Enabled);
            Call(f, "mnuCollapse_Click");
            Assert.False(g.Row(2).Visible);
            Close(f);
        }

        [Fact]
        public void Demo14_TheMenuOpensAgainAndInsertGivesAnEmptyNode()
        {
            frmDemo14 f = Open<frmDemo14>();
            Grid g = GridOf(f);
            var menu = (ContextMenuStrip)Field(f, "ContextMenuStrip1");
            Press(g, 2, 1, MouseButtons.Right);
            menu.Close();
            Press(g, 2, 1, MouseButtons.Right);
            Assert.True(menu.Visible);
            Call(f, "mnuInsert_Click");
            Assert.Equal(new[] { "", "Bin" }, new[] { g.Cell(2, 1).Text, g.Cell(3, 1).Text });
            Close(f);
        }

        [Fact]
        public void Demo15_PreviewsTheSheetInFivePages()
        {
            frmDemo15 f = Open<frmDemo15>();
            Grid g = GridOf(f);
            Call(f, "mnuPrintPreview_Click");
            Assert.Equal(new[] { 21, 41, 61, 81 }, Enumerable.Range(1, g.HPageBreaks.Count).Select(i => g.HPageBreaks.Item(i).Location));
            Assert.Contains(modals, t => t.Length > 0);
            Close(f);
        }

        [Fact]
        public void Demo16_DrawsTheAmountColumnsItself()
        {
            frmDemo16 f = Open<frmDemo16>();
            Grid g = GridOf(f);
            var handled = new HashSet<int>();
            g.OwnerDrawCell += (s, e) => { if (e.Handled && e.Row > 1) handled.Add(e.Col); };
            g.Cell(2, 5).Text = "12.34";
            g.Refresh();
            Assert.Equal(new[] { 4, 5 }, handled.OrderBy(c => c));
            Close(f);
        }

        [Fact]
        public void Properties_EditsTheDesignersGrid()
        {
            frmDemo2 f = Open<frmDemo2>();
            Call(f, "mnuGridProperties_Click");
            Assert.Contains("表格属性", modals);
            Close(f);
        }
    }
}
