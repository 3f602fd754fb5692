/*
 * UI tests that open each demo form and drive it through its private handlers, called by
 * reflection, and through Control's protected On* methods, then check the grid's state. Each test
 * instance installs a ThreadException sink and a 200 ms timer. The timer answers every modal form
 * with the current answer and records its caption in modals. Dispose fails the test if any handler
 * threw. The helpers chain as user input does: Open shows the form and pumps messages, Press finds
 * a cell by hit testing and raises a mouse down there, and Type feeds characters to the open
 * editor.
 */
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
        /// <summary>
        /// Reaches the forms' private designer fields and handlers by name. A wrong name makes
        /// GetField or GetMethod return null, and the call on it then throws.
        /// </summary>
        const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
        readonly List<Exception> errors = new List<Exception>();
        readonly List<string> modals = new List<string>();
        /// <summary>
        /// The Windows Forms timer ticks on the UI thread whenever messages are pumped, including
        /// inside the message loop of a modal dialog or message box. This is how it can answer them
        /// while the test is blocked in the call that opened them.
        /// </summary>
        readonly Timer closer = new Timer { Interval = 200 };
        /// <summary>
        /// Result handed to each modal form. Cancel unless a test changes it, as the Demo10
        /// deletion test does with No.
        /// </summary>
        DialogResult answer = DialogResult.Cancel;

        public DemoTests()
        {
            // Routes exceptions thrown in UI event handlers to ThreadException instead of ending
            // the process, so they are collected and checked in Dispose.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
            Application.ThreadException += OnThreadException;
            // Message boxes and dialogs are modal: they are answered from a timer.
            closer.Tick += (s, e) =>
            {
                // Snapshot with ToArray because setting DialogResult closes the modal form, which
                // removes it from OpenForms during the loop.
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
            // The timer is stopped before the assertion so it cannot tick again. A non-empty
            // errors list fails the test that just ran.
            closer.Dispose();
            Application.ThreadException -= OnThreadException;
            Assert.Empty(errors);
        }

        static T Open<T>() where T : Form, new()
        {
            T form = new T();
            form.Show();
            // Pumps messages so the Load handler and first layout have run before the test reads
            // the grid.
            Application.DoEvents();
            return form;
        }

        static object Field(object o, string name) => o.GetType().GetField(name, Any).GetValue(o);

        static Grid GridOf(Form f) => (Grid)Field(f, "grid1");

        static void Call(object o, string name, params object[] args)
        {
            // With no arguments the handler is called in EventHandler form: a null sender and
            // EventArgs.Empty.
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

        /// <summary>
        /// Looked up on Control but invoked on c, so virtual dispatch reaches the grid's or text
        /// box's own override.
        /// </summary>
        static void Raise(Control c, string method, EventArgs e) => typeof(Control).GetMethod(method, Any).Invoke(c, new object[] { e });

        /// <summary>A point of the cell where it shows on the grid, found as the mouse would.</summary>
        static Point CellPoint(Grid g, int row, int col)
        {
            // Scans the client area in 2-pixel steps and returns the first point, top row first,
            // whose hit test gives the cell, moved 1 pixel inward. A scrolled-away cell throws,
            // which is why the last-row test calls EnsureVisible first.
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
                // A handler may set Handled to reject the character, or change KeyChar. Only an
                // unhandled character is inserted, replacing the selection as typing would.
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
            // The system cursor is moved over the cell too, so anything reading the cursor
            // position sees the same point the event carries.
            Cursor.Position = g.PointToScreen(p);
            Application.DoEvents();
            Raise(g, "OnMouseDown", new MouseEventArgs(button, 1, p.X, p.Y, 0));
            Application.DoEvents();
        }

        [Fact]
        public void MainMenuOpensAndClosesEveryDemo()
        {
            frmMain main = Open<frmMain>();
            // Each demo menu handler shows its form modally. The timer closes each one, so all 16
            // captions starting with "Demo" should be recorded.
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
            // Pressing row 4 of the drop-down list and clicking should store 4 as the value of the
            // combo in column 2.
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
            // The rows are selected by dragging over them, as a user does.
            Press(g, 1, 1, MouseButtons.Left);
            Point end = CellPoint(g, 2, 2);
            Raise(g, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, end.X, end.Y, 0));
            Raise(g, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, end.X, end.Y, 0));
            Call(f, "mnuInsertRow_Click");
            // The two dragged rows mean two inserted rows, and the "a" typed into row 1 moves to
            // row 3.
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
            // Press then Click reproduces the order of events of a real mouse click.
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
            // Committing "int" in row 10 should make the form fill the length and the following
            // column of that row.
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
            // The rejected name keeps the active cell and the open editor. The message box
            // captioned 演示 was answered by the timer.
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
            // Scrolls the last row into view so CellPoint can find it.
            g.Cell(rows - 1, 1).EnsureVisible();
            Press(g, rows - 1, 1, MouseButtons.Left);
            Type(Editor(g), "Memo");
            // The row count grows while typing, before the edit is committed.
            Assert.Equal(rows + 1, g.Rows);
            Assert.Equal("Memo", g.Cell(rows - 1, 1).Text);
            Close(f);
        }

        [Fact]
        public void Demo05_AFigureTypedIntoTheTableReachesTheCharts()
        {
            frmDemo5 f = Open<frmDemo5>();
            Grid g = GridOf(f);
            Press(g, 3, 2, MouseButtons.Left);
            TextBox editor = g.Controls.Cast<Control>().Where(c => c.Visible).SelectMany(c => c.Controls.OfType<TextBox>()).First();
            // Characters go in as WM_CHAR messages straight to the editor's WndProc instead of
            // through the Type helper.
            foreach (char c in "123") editor.GetType().GetMethod("WndProc", Any).Invoke(editor, new object[] { Message.Create(editor.Handle, 0x102, (IntPtr)c, IntPtr.Zero) });
            Raise(editor, "OnKeyDown", new KeyEventArgs(Keys.Enter));
            Application.DoEvents();
            // The charts on screen redraw from rows 2-4, columns 1-7: the edited cell (3, 2) is their item (1, 1).
            foreach (int row in new[] { 6, 17 })
                Assert.Equal("123", ((string[,])Field(g.Chart(row, 1), "_data"))?[1, 1]);
            Close(f);
        }

        [Fact]
        public void Demo06_ClearingTheCheckBoxDropsTheLineSpacing()
        {
            frmDemo6 f = Open<frmDemo6>();
            Grid g = GridOf(f);
            Press(g, 4, 2, MouseButtons.Left);
            // The first press clears the check box and drops the spacing to 0; the second sets it
            // again and restores 20.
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
            // Assigning Text directly is enough to make the form recompute the amount and the
            // total.
            g.Cell(2, 3).Text = "100";
            float amount = 100 * g.Cell(2, 4).SingleValue;
            Assert.Equal(amount, g.Cell(2, 5).SingleValue);
            // Example: a total of 500 with an old amount of 60 and a new amount of 300 should give
            // 740.
            Assert.Equal(total - old + amount, g.Cell(g.Rows - 1, 5).SingleValue);
            Close(f);
        }

        [Fact]
        public void Demo07_ClickOnThePriceHeaderSortsTheRowsAboveTheTotal()
        {
            frmDemo7 f = Open<frmDemo7>();
            Grid g = GridOf(f);
            int last = g.Rows - 1;
            Press(g, 1, 3, MouseButtons.Left);
            // Data rows only: from the first non-fixed row up to, but not including, the total
            // row. With 2 fixed rows and the total in row 10 this is rows 2 to 9.
            var rows = Enumerable.Range(g.FixedRows, last - g.FixedRows);
            var prices = rows.Select(r => g.Cell(r, 3).SingleValue).ToArray();
            Assert.Equal(prices.OrderBy(p => p), prices);
            Assert.All(rows, r => Assert.Equal(g.Cell(r, 3).SingleValue * g.Cell(r, 4).SingleValue, g.Cell(r, 5).SingleValue));
            Assert.Equal("合计：", g.Cell(last, 3).Text);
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
            // The cell's text is written back into the form's array, not only shown from it.
            Assert.Equal("777", cells[5, 3]);
            Close(f);
        }

        // Runs in DrawLog's own domain. The demo shows the vertical scroll bar only; with both bars shown (the form
        // narrowed) the corner between them shows the scroll bar colour.
        static void Demo09LightGreen()
        {
            frmDemo9 f = Open<frmDemo9>();
            GridOf(f).ScrollBars = ScrollBarsEnum.Both;
            f.Width = 300;
            // The marker is written before the click so the test can skip every drawing call
            // logged before it.
            System.IO.File.AppendAllText(Environment.GetEnvironmentVariable("DRAWLOG"), "mnuColor2\n");
            ((ToolStripMenuItem)Field(f, "mnuColor2")).PerformClick();
            f.Close();
        }

        [Fact]
        public void Demo09_LightGreenColoursTheFrameHeadersAndScrollBar()
        {
            // Rectangle dc left top right bottom pen brush, after the click
            string[][] drawn = SelraVex.Tests.DrawLog.Drawn(Demo09LightGreen).SkipWhile(c => c != "mnuColor2")
                .Where(c => c.StartsWith("Rectangle ")).Select(c => c.Split(' ')).ToArray();
            // Fields after splitting: 0 is the word Rectangle, 1 the dc, 2 to 5 the edges, 6 the
            // pen and 7 the brush. A rectangle at the origin must use this pen.
            Assert.Contains(drawn, c => c[2] == "0" && c[3] == "0" && c[6] == "5699a5");
            // Apart from the ffffffff brush, exactly these two brushes are used after the click.
            Assert.Equal(new[] { "e6f0f2", "eef5f7" }, drawn.Select(c => c[7]).Where(c => c != "ffffffff").Distinct().OrderBy(c => c));
        }

        [Fact]
        public void Demo10_AddNewRowAndTheNewRowLineAddRowsToTheTable()
        {
            frmDemo10 f = Open<frmDemo10>();
            Grid g = GridOf(f);
            var table = (System.Data.DataTable)Field(f, "productTable");
            int count = table.Rows.Count;
            Call(f, "mnuAddNew_Click");
            // The menu adds a row just above the last row, which is the new-row line, so both
            // typing targets sit at the bottom.
            Press(g, g.Rows - 2, 2, MouseButtons.Left);
            Type(Editor(g), "Added");
            Press(g, g.Rows - 1, 2, MouseButtons.Left);
            Type(Editor(g), "Typed");
            // Pressing a different row ends the edit of the new-row line, so its text reaches the
            // table before the rows are read.
            Press(g, g.Rows - 5, 2, MouseButtons.Left);
            Assert.Equal(new[] { "Added", "Typed" }, table.Rows.Cast<System.Data.DataRow>().Skip(count).Select(r => (string)r["Product Name"]));
            // The bound Boolean field takes True from the text the grid itself shows for it.
            g.Cell(1, 5).Text = "True";
            Assert.True((bool)table.Rows[0]["Discontinued"]);
            Close(f);
        }

        [Fact]
        public void Demo10_AnsweringNoKeepsTheRows()
        {
            frmDemo10 f = Open<frmDemo10>();
            Grid g = GridOf(f);
            int rows = g.Rows;
            // The timer now answers the deletion question with No, so no row may go.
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
            // Subscribed after the form's own handler, so it runs second and sees the Handled flag
            // that handler set.
            g.OwnerDrawCell += (s, e) => { if (e.Handled) handled.Add(e.Col); };
            g.Refresh();
            Assert.Equal(new[] { 2, 3 }, handled.OrderBy(c => c));
            Close(f);
        }

        [Fact]
        public void Demo12_EachRowEncodesItsValueAndTheMenusSwitchTextAndStretch()
        {
            frmDemo12 f = Open<frmDemo12>();
            Grid g = GridOf(f);
            Type module = typeof(Grid).Assembly.GetType("BarcodeRendering.BarcodeRenderer");
            Func<string, object[], string> encode = (name, args) => (string)module.GetMethod(name, BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, args);
            // The modules each barcode takes: Code 39 gives dark and light modules; Code 128 (types 2-5 are
            // sets 1-4, the last EAN-128) and Interleaved 2 of 5 give bar and space widths.
            var modules = new List<int> { encode("Code39Pattern", new object[] { g.Cell(2, 2).Text }).Length };
            for (int row = 3; row <= 6; row++)
                modules.Add(encode("Code128Pattern", new object[] { (int)g.Cell(row, 2).BarcodeType - 1, g.Cell(row, 2).Text }).Sum(c => c - '0'));
            modules.Add(encode("Interleaved2of5Pattern", new object[] { g.Cell(7, 2).Text }).Sum(c => c - '0'));
            Assert.Equal(new[] { 182, 167, 178, 145, 167, 189 }, modules);
            // Each handler toggles its setting once, so one call each should turn text display off
            // and stretching on.
            Call(f, "mnuDisplayBarcodeText_Click");
            Call(f, "mnuStretchBarcode_Click");
            Assert.False(g.DisplayBarcodeText);
            Assert.True(g.StretchBarcode);
            Close(f);
        }

        [Fact]
        public void Demo13_AListItemDroppedOnTheGridBecomesARow()
        {
            frmDemo13 f = Open<frmDemo13>();
            Grid g = GridOf(f);
            ListView list = (ListView)Field(f, "listView1");
            int rows = g.Rows;
            // The internal drag item wraps the first list entry. The drop handler is then called
            // directly with the grid as sender.
            object item = Activator.CreateInstance(typeof(frmMain).Assembly.GetType("CSDemo.DraggedItem"), list.Items[0]);
            Call(f, "grid1_DragDrop", g, new DragEventArgs(new DataObject(item), 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move));
            Assert.Equal(rows + 1, g.Rows);
            Assert.Equal("ListView", g.Cell(g.Rows - 1, 1).Text);
            // After the drop the list is expected to hold four items.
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
            // The root is expanded, so the menu offers Collapse and disables Expand.
            Assert.False(((ToolStripItem)Field(f, "mnuExpand")).Enabled);
            Call(f, "mnuCollapse_Click");
            Assert.False(g.Row(2).Visible);
            Close(f);
        }

        [Fact]
        public void Demo14_TheMenuOpensAgainOverTheEditedNodeAndInsertGivesAnEmptyNode()
        {
            frmDemo14 f = Open<frmDemo14>();
            Grid g = GridOf(f);
            var menu = (ContextMenuStrip)Field(f, "ContextMenuStrip1");
            Press(g, 2, 1, MouseButtons.Right);
            // The first menu is closed so that the check after the editor's right click sees the
            // menu shown again.
            menu.Close();
            // A left click opens the cell editor over the node, so the right click falls on its text box.
            Press(g, 2, 1, MouseButtons.Left);
            Raise(Editor(g), "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, 3, 3, 0));
            Application.DoEvents();
            Assert.True(menu.Visible);
            Call(f, "mnuInsert_Click");
            Assert.Equal(new[] { "", "Bin" }, new[] { g.Cell(2, 1).Text, g.Cell(3, 1).Text });
            Close(f);
        }

        [Fact]
        public void Demo15_PreviewShowsFivePagesOfTwentyRows()
        {
            frmDemo15 f = Open<frmDemo15>();
            // The shared timer would answer the preview with a DialogResult. It is stopped so this
            // test's own timer can read the preview before closing it.
            closer.Stop();
            string pageBox = null;
            int[] starts = null, ends = null;
            // The preview is modal: its pages are read while it is open, then the user closes it.
            using (var user = new Timer { Interval = 100, Enabled = true })
            {
                user.Tick += (s, e) =>
                {
                    Form preview = Application.OpenForms.Cast<Form>().FirstOrDefault(p => p.Modal);
                    if (preview == null) return;
                    pageBox = ((Control)Field(preview, "_PageTextBox")).Text;
                    starts = (int[])Field(preview, "_pageRowStarts");
                    ends = (int[])Field(preview, "_pageRowEnds");
                    preview.Close();
                };
                // This call blocks in the preview's modal loop, and the timer above ticks inside
                // it; the using block then disposes the timer.
                Call(f, "mnuPrintPreview_Click");
            }
            Assert.EndsWith("5", pageBox);
            // These match the page breaks frmDemo15 sets at rows 21, 41, 61 and 81 over data rows
            // 1 to 100.
            Assert.Equal(new[] { 1, 21, 41, 61, 81 }, starts);
            Assert.Equal(new[] { 20, 40, 60, 80, 100 }, ends);
            Close(f);
        }

        [Fact]
        public void Demo16_DrawsTheAmountColumnsItself()
        {
            frmDemo16 f = Open<frmDemo16>();
            Grid g = GridOf(f);
            var handled = new HashSet<int>();
            // Row 1 is left out because the digit label row is handled as well; only data rows
            // count.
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
            // The properties dialog is modal, so its caption is recorded by the timer that closed
            // it.
            Assert.Contains("表格属性", modals);
            Close(f);
        }
    }
}
