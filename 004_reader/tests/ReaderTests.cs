/*
 * Drives the real forms end to end against tds.exe, a TDS responder over a SQLite file, with one
 * Server fixture shared by every test in ReaderTests. Each test opens the main form with Main and
 * scripts the modal dialog through WhileModal. Its steps run one per timer tick inside the modal
 * loop, type and click by sending raw window messages, and close message boxes while keeping their
 * text. Db reads and writes the database file directly, to seed records and to check what a save
 * stored. The database and CDBCLS's link are shared, so tests that change the link restore it, and
 * each test uses its own names and looks at the last list row.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using PRIVALIO;
using Xunit;

namespace reader.Tests
{
    // Starts the database stand-in (tds.exe) on a free port with a fresh database and points the reader at it
    // through its Rconfig.ini in a temporary current directory.
    public class Server : IDisposable
    {
        /// <summary>
        /// One directory per fixture, named with a fresh Guid. It holds reader.db and is the
        /// current directory while the tests run.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "reader-tests-" + Guid.NewGuid().ToString("N"));
        public readonly int Port;
        readonly Process tds;
        readonly string oldDir = Environment.CurrentDirectory;

        public Server()
        {
            Directory.CreateDirectory(Dir);
            // Port 0 lets the system pick a free loopback port, which is read back and then
            // released for tds.exe to bind.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            Port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            string bin = Path.GetDirectoryName(typeof(Server).Assembly.Location);
            tds = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" {1} \"{2}\" \"{3}\"",
                Path.Combine(bin, "tds.exe"), Port, Path.Combine(Dir, "reader.db"), Path.Combine(bin, "use_datatabel.sql")))
                { UseShellExecute = false, RedirectStandardOutput = true });
            // tds.exe prints this line only after its listener has started, so waiting for it
            // keeps the reader from connecting too early.
            tds.StandardOutput.ReadLine();                 // "tds: listening on ..."
            Environment.CurrentDirectory = Dir;
            CDBCLS.SaveLink("127.0.0.1," + Port, "reader", "sa", "x");
        }

        public void Dispose()
        {
            CDBCLS.Clear();
            tds.Kill();
            // The process must have exited before the directory holding its database file is
            // deleted.
            tds.WaitForExit();
            Environment.CurrentDirectory = oldDir;
            Directory.Delete(Dir, true);
        }
    }

    /// <summary>
    /// xUnit builds one Server for the whole class, so records a test inserts remain for the tests
    /// after it.
    /// </summary>
    public class ReaderTests : IClassFixture<Server>
    {
        readonly Server server;
        /// <summary>
        /// xUnit makes a new class instance per test, so each test starts with an empty list.
        /// </summary>
        readonly List<string> boxes = new List<string>();   // texts of the message boxes closed by Close()

        public ReaderTests(Server s) { server = s; }

        static Button Btn(Form f, string name) { return (Button)f.Controls[name]; }

        // Runs a statement with its values as parameters @p0, @p1... straight on the stand-in's database file;
        // returns the first value of the first row, null when there is no row.
        object Db(string sql, params object[] values)
        {
            using (var c = new SqliteConnection("Data Source=" + Path.Combine(server.Dir, "reader.db")))
            using (var cmd = new SqliteCommand(sql, c))
            {
                c.Open();
                for (int i = 0; i < values.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, values[i]);
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>
        /// Single throws unless exactly one dialog is open, so a step that runs after the dialog
        /// has closed fails the test.
        /// </summary>
        static frmadd Dialog() { return Application.OpenForms.OfType<frmadd>().Single(); }

        // The main form as Program.Main shows it, with its records loaded.
        static frmdatain Main()
        {
            var f = new frmdatain();
            f.Show();
            return f;
        }

        // Runs open, which shows a modal form, and posts one step per timer tick, so that a step may itself open a modal box.
        static void WhileModal(Action open, params Action[] steps)
        {
            var left = new Queue<Action>(steps);
            var poster = new Control();
            poster.CreateControl();
            // Each tick posts at most one step, so steps run in order about 350 ms apart. While a
            // step waits in a message box it opened, later ticks post the next step into that
            // box's loop.
            using (var t = new Timer { Interval = 350 })
            {
                t.Tick += (s, e) => { if (left.Count > 0) poster.BeginInvoke(left.Dequeue()); };
                t.Start();
                // open returns only once its modal form closes, so the last step must close every
                // modal form still open.
                open();
            }
            // Steps left over mean the modal form closed before they could run, for example a Save
            // that closed the dialog.
            Assert.Empty(left);
        }

        // Closes the message box on top and keeps its text.
        void Close()
        {
            // Message boxes are found by the name of their form type, and the one opened last is
            // taken as the one on top. Its text is read from a private field by reflection.
            Form box = Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == "MessageBoxForm");
            boxes.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
            box.Close();
        }

        static void Add(frmdatain main, params Action[] steps) { WhileModal(Btn(main, "add").PerformClick, steps); }

        static void Type(string name, string idNumber)
        {
            // Writes the cells directly, with no keys. Row 1 is student_name and row 2 is
            // ID_number, in the order frmdatain copies the list columns.
            Dialog().grid1.Cell(1, 1).Text = name;
            Dialog().grid1.Cell(2, 1).Text = idNumber;
        }

        // Sends a window message to a control as the message loop would.
        static void Send(Control c, int msg, int wParam, int lParam)
        {
            // PreProcessMessage sees the message first, as the loop does before dispatch, so keys
            // such as Enter reach the form's dialog-key handling. Only a message it does not take
            // goes on to the window procedure.
            Message m = Message.Create(c.Handle, msg, (IntPtr)wParam, (IntPtr)lParam);
            if (!c.PreProcessMessage(ref m))
                c.WindowTarget.OnMessage(ref m);
        }

        /// <summary>
        /// Depth-first search for the focused control; null when nothing under c has the focus.
        /// </summary>
        static Control Focused(Control c) { return c.Focused ? c : c.Controls.Cast<Control>().Select(Focused).FirstOrDefault(f => f != null); }

        // Types into the focused control of the form (the dialog by default), then presses Enter if asked.
        static void Keys(string text, bool enter, Form f = null)
        {
            Control c = Focused(f ?? Dialog());
            foreach (char ch in text)
                Send(c, 0x102, ch, 0);                     // WM_CHAR
            if (enter)
                Send(c, 0x100, 13, 0);                     // WM_KEYDOWN Enter
        }

        // A left click inside the grid's given cell, sent as Windows sends it to the control under the pointer,
        // which is an open cell editor where one lies over that point.
        static void Click(SelraVex.Grid g, int row, int col)
        {
            // Scans the grid row by row for the first pixel whose hit test gives the cell, which
            // is the cell's top-left corner. It then clicks 5 pixels further in, so the point lies
            // inside the cell rather than on its edge.
            Point p = (from y in Enumerable.Range(0, g.Height) from x in Enumerable.Range(0, g.Width)
                       let hit = g.HitTest(x, y) where hit != null && hit.Row == row && hit.Col == col
                       select new Point(x + 5, y + 5)).First();
            Control c = g.GetChildAtPoint(p, GetChildAtPointSkip.Invisible) ?? g;
            // Makes the point relative to whichever control receives the click, the editor or the
            // grid itself.
            p.Offset(-c.Left, -c.Top);
            // lParam packs y into the high 16 bits and x into the low 16 bits: the point (45, 25)
            // gives 25 << 16 | 45 = 1638445. wParam 1 marks the left button as down.
            Send(c, 0x201, 1, (p.Y << 16) | p.X);          // WM_LBUTTONDOWN
            Send(c, 0x202, 0, (p.Y << 16) | p.X);
        }

        // Save as a click does it: the button takes the focus first.
        static void Save() { Btn(Dialog(), "OK").Focus(); Btn(Dialog(), "OK").PerformClick(); }
        static void Cancel() { Btn(Dialog(), "cancel").PerformClick(); }

        [Fact]
        public void LinkIsSavedAndReadBackThroughTheIniFile()
        {
            CDBCLS.SaveLink("127.0.0.1," + server.Port, "reader2", "u2", "p2");
            // Blanking these makes GetLink prove that it reads them back from the file, not from
            // memory.
            CDBCLS.DataBaseName = CDBCLS.UID = null;
            CDBCLS.GetLink();
            Assert.Equal(new[] { "127.0.0.1," + server.Port, "reader2", "u2", "p2" },
                new[] { CDBCLS.ComputerName, CDBCLS.DataBaseName, CDBCLS.UID, CDBCLS.PWD });
            // Puts the fixture's link back, so later tests still reach the reader database.
            CDBCLS.SaveLink("127.0.0.1," + server.Port, "reader", "sa", "x");
            CDBCLS.GetLink();
        }

        [Fact]
        public void ListShowsTheRecords()
        {
            Db("insert into use_datatabel(student_name,ID_number) values(@p0,@p1)", "List1", "L1");
            frmdatain main = Main();
            // The list is ordered by autoid, so the record just inserted is expected in the last
            // row.
            int row = main.grid1.Rows - 1;
            Assert.Equal("student_name", main.grid1.Cell(0, 1).Text);
            Assert.Equal(new[] { "List1", "L1" }, new[] { main.grid1.Cell(row, 1).Text, main.grid1.Cell(row, 2).Text });
            main.Close();
        }

        [Fact]
        public void AddSavesANewRecordIntoTheList()
        {
            frmdatain main = Main();
            bool? saveOn = null;
            // Enter after the name moves the typing to the ID row, so A1 lands there without
            // Enter. The Save-state check runs after Save, while the dialog is still open.
            Add(main, () => Keys("Add1", true), () => Keys("A1", false), Save, () => saveOn = Btn(Dialog(), "OK").Enabled || Dialog().grid1.Cell(1, 1).Text != "", Cancel);
            Assert.False(saveOn);                          // the dialog stays open, cleared, for the next record
            int row = main.grid1.Rows - 1;
            Assert.Equal(new[] { "Add1", "A1" }, new[] { main.grid1.Cell(row, 1).Text, main.grid1.Cell(row, 2).Text });
            // The list's column 0 must carry the autoid the database gave the new record.
            Assert.NotNull(Db("select 1 from use_datatabel where autoid=@p0 and student_name=@p1", main.grid1.Cell(row, 0).Text, "Add1"));
            main.Close();
        }

        [Fact]
        public void SaveWithAnEmptyNameIsRefused()
        {
            frmdatain main = Main();
            int rows = main.grid1.Rows;
            Add(main, () => Type("", "E1"), Save, Close, Cancel);
            Assert.Equal(new[] { "please enter student_name   " }, boxes);
            Assert.Equal(rows, main.grid1.Rows);
            Assert.Null(Db("select 1 from use_datatabel where ID_number=@p0", "E1"));
            main.Close();
        }

        [Fact]
        public void DuplicateNameOrIdIsRefused()
        {
            Db("insert into use_datatabel(student_name,ID_number) values(@p0,@p1)", "Dup", "D1");
            frmdatain main = Main();
            // Each refused Save opens a message box that the next step closes, and the dialog
            // stays open for the second try.
            Add(main, () => Type("Dup", "D2"), Save, Close, () => Type("Dup2", "D1"), Save, Close, Cancel);
            Assert.Equal(new[] { "student_name:Dup  exist ", "ID_number:D1  exist " }, boxes);
            Assert.Null(Db("select 1 from use_datatabel where ID_number=@p0 or student_name=@p1", "D2", "Dup2"));
            main.Close();
        }

        [Fact]
        public void EditChangesTheSelectedRecord()
        {
            Db("insert into use_datatabel(student_name,ID_number) values(@p0,@p1)", "Ed", "E9");
            frmdatain main = Main();
            int row = main.grid1.Rows - 1;
            Click(main.grid1, row, 1);
            WhileModal(Btn(main, "edit").PerformClick, () => Assert.Equal("Ed", Dialog().grid1.Cell(1, 1).Text),
                () => Keys("Ed2", true), Save);
            Assert.Equal("Ed2", main.grid1.Cell(row, 1).Text);
            Assert.NotNull(Db("select 1 from use_datatabel where student_name=@p0 and ID_number=@p1", "Ed2", "E9"));
            // A field cleared in the dialog is cleared in the database too, as the list shows it.
            WhileModal(Btn(main, "edit").PerformClick, () => Click(Dialog().grid1, 2, 1),
                () => Keys("\b\b", true), Save);
            Assert.Equal("", main.grid1.Cell(row, 2).Text);
            // The cleared field must be stored as NULL, not as an empty string.
            Assert.NotNull(Db("select 1 from use_datatabel where student_name=@p0 and ID_number is null", "Ed2"));
            main.Close();
        }

        [Fact]
        public void SaveIsOffUntilTheFirstEdit()
        {
            Db("insert into use_datatabel(student_name,ID_number) values(@p0,@p1)", "Off", "O1");
            frmdatain main = Main();
            Click(main.grid1, main.grid1.Rows - 1, 1);
            var saveOn = new List<bool>();
            Action look = () => saveOn.Add(Btn(Dialog(), "OK").Enabled);
            Add(main, look, () => Keys("N", true), look, Cancel);
            WhileModal(Btn(main, "edit").PerformClick, look, () => Keys("2", true), look, Cancel);
            // Expected per dialog: off before typing and on after, once for Add and once for Edit.
            Assert.Equal(new[] { false, true, false, true }, saveOn);
            main.Close();
        }

        [Fact]
        public void TypingAfterAClickGoesIntoTheClickedRow()
        {
            frmdatain main = Main();
            string[] texts = null;
            Add(main, () => Click(Dialog().grid1, 2, 1), () => Keys("K7", true),
                () => texts = new[] { Dialog().grid1.Cell(1, 1).Text, Dialog().grid1.Cell(2, 1).Text }, Cancel);
            Assert.Equal(new[] { "", "K7" }, texts);
            main.Close();
        }

        [Fact]
        public void ListIsReadOnlyAndEditShowsTheStoredRecord()
        {
            Db("insert into use_datatabel(student_name,ID_number) values(@p0,@p1)", "Ro", "R1");
            frmdatain main = Main();
            Click(main.grid1, main.grid1.Rows - 1, 1);
            // Typing into the locked list must not reach the record, so Edit still shows the
            // stored name.
            Keys("typed", true, main);
            string name = null;
            WhileModal(Btn(main, "edit").PerformClick, () => name = Dialog().grid1.Cell(1, 1).Text, Cancel);
            Assert.Equal("Ro", name);
            main.Close();
        }

        [Fact]
        public void CardFillsTheIdField()
        {
            frmdatain main = Main();
            string id = null;
            // Sets the card as the reader's driver would. The empty step gives the dialog a tick
            // to take the card before the field is read.
            Add(main, () => { setreader.Setreader.CardNo[0] = "C42"; setreader.Setreader.DoCard = true; },
                () => { }, () => id = Dialog().grid1.Cell(2, 1).Text, Cancel);
            Assert.Equal("C42", id);
            Assert.False(setreader.Setreader.DoCard);
            main.Close();
        }

        [Fact]
        public void CancelClosesAndGivesTheCardReaderBack()
        {
            frmdatain main = Main();
            Add(main, Cancel);
            Assert.Empty(Application.OpenForms.OfType<frmadd>());
            Assert.Equal(main.Handle, setreader.Setreader.ReceiveHandle);
            main.Close();
        }

        [Fact]
        public void FailedConnectionIsReportedAndLeavesTheListEmpty()
        {
            CDBCLS.Clear();
            // Nothing listens on port 1 of loopback, so the connection fails, and Load is expected
            // to show two message boxes.
            CDBCLS.ComputerName = "127.0.0.1,1";
            frmdatain main = null;
            WhileModal(() => main = Main(), Close, Close);
            Assert.True(CDBCLS.DataErr);
            Assert.Equal(1, main.grid1.Rows);
            main.Close();
            // Reloads the working link from the ini file for the tests after this one.
            CDBCLS.GetLink();
        }

        [Fact]
        public void FailedStatementIsReportedAndReturnsFalse()
        {
            bool ok = true;
            WhileModal(() => ok = CDBCLS.ExecuteSQL("update use_datatabel set no_such = student_name"), Close);
            Assert.False(ok);
            Assert.True(CDBCLS.DataErr);
            Assert.Single(boxes);
        }
    }
}
