using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using LogixInterfaceDotNet;
using Xunit;
using static ZalraRex.Tests.Kit;

namespace ZalraRex.Tests
{
    /// <summary>Tag managers over 002's PLC stand-in, tracing, utilities.</summary>
    public class LibraryTests
    {
        private static readonly string AppFolder = Path.GetDirectoryName(typeof(Logger).Assembly.Location);

        [Fact]
        public void LogixTagManagerReadsWritesAndReconnects()
        {
            var plc = new LogixController("127.0.0.1/tagmanager");
            plc.OpenDevice();
            plc.WriteTag("Speed", 5);
            plc.WriteTag("Lot", "A-1");
            var speed = new Tag(1, "Speed", 0);
            var manager = new LogixInterfaceTagManager();
            var errors = new ConcurrentQueue<string>();
            manager.ExceptionEvent += e => errors.Enqueue(e.ToString());
            manager.Init("PLC", 20, new List<Tag> { speed, new Tag(2, "Lot", "") }, new LogixController("127.0.0.1/tagmanager"));
            manager.Connect();
            Assert.Equal(5, speed.Value);
            Assert.Equal(typeof(int), speed.CIPType);

            var ui = new TagDebugUI();
            ui.Init(manager);
            using (var form = Show(ui))
            {
                var grid = Field<DataGridView>(ui, "dgvTags");
                Assert.Equal(2, grid.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
                plc.WriteTag("Speed", 9);
                WaitUntil(() => speed.Value.Equals(9) && grid.Rows.Cast<DataGridViewRow>().Any(r => "9".Equals(r.Cells[1].Value?.ToString())));

                Field<TextBox>(ui, "txtTagName").Text = "Lot";
                Field<TextBox>(ui, "txtTagData").Text = "B-2";
                Field<Button>(ui, "btnWrite").PerformClick();
                WaitUntil(() => "B-2".Equals(plc.ReadTag("Lot", typeof(string))));
            }

            manager.WriteTag(speed, 11L);
            WaitUntil(() => 11.Equals(plc.ReadTag("Speed", typeof(int))));
            Assert.Equal(11, manager.ReadTag(speed));

            manager.Disconnect();
            manager.Connect();
            plc.WriteTag("Speed", 12);
            WaitUntil(() => speed.Value.Equals(12));
            manager.IsActive = false;
            Assert.Empty(errors);
        }

        [Fact] // a clicked row fills the name and value boxes (Mono raises SelectionChanged before the whole row is selected)
        public void ClickedTagRowIsTheOneWritten()
        {
            var plc = new LogixController("127.0.0.1/tagclick");
            plc.OpenDevice();
            plc.WriteTag("Speed", 5);
            plc.WriteTag("Count", 7);
            plc.WriteTag("X1,V2000", 0);   // Automation Direct names: shown as "X1 (V2000)"
            plc.WriteTag("X10,V2010", 0);
            var manager = new LogixInterfaceTagManager();
            manager.Init("PLC", 20, new List<Tag> { new Tag(1, "Speed", 0), new Tag(2, "Count", 0), new Tag(3, "X1,V2000", 0), new Tag(4, "X10,V2010", 0) }, new LogixController("127.0.0.1/tagclick"));
            manager.Connect();
            var ui = new TagDebugUI();
            ui.Init(manager);
            using (var form = Show(ui))
            {
                var grid = Field<DataGridView>(ui, "dgvTags");
                Action<string> click = name =>
                {
                    var cell = grid.GetCellDisplayRectangle(0, grid.Rows.Cast<DataGridViewRow>().First(r => name.Equals(r.Cells[0].Value)).Index, false);
                    Kit.Invoke(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0));
                    Kit.Invoke(grid, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0));
                };
                click("Speed");
                click("Count");
                Field<TextBox>(ui, "txtTagData").Text = "12";
                Field<Button>(ui, "btnWrite").PerformClick();
                WaitUntil(() => 12.Equals(plc.ReadTag("Count", typeof(int))));
                Assert.Equal(5, plc.ReadTag("Speed", typeof(int)));

                click("X1 (V2000)");
                Field<TextBox>(ui, "txtTagData").Text = "3";
                Field<Button>(ui, "btnWrite").PerformClick();
                WaitUntil(() => 3.Equals(plc.ReadTag("X1,V2000", typeof(int))));
                Assert.Equal(0, plc.ReadTag("X10,V2010", typeof(int)));
            }
            manager.IsActive = false;
        }

        [Fact]
        public void TraceReachesLoggerWindowsAndLogFile()
        {
            var logger = new DebugLoggerControl();
            var lines = new List<string>();
            logger.DebugLoggerNewDataEvent += lines.Add;
            using (var form = Show(logger))
            {
                logger.SetupTraceListener("Camera", TraceLevel.Warning);
                logger.ShowAllTraceInfo = false;
                new TraceEntry("too low", TraceLevel.Info, "Camera");
                new TraceEntry("lens dirty", TraceLevel.Warning, "camera");
                Field<RadioButton>(logger, "rbVerbose").Checked = true;
                new TraceEntry("frame 1", TraceLevel.Verbose, "Camera");
                Assert.Equal(new[] { "lens dirty", "frame 1" }, lines);

                var box = Field<TextBox>(logger, "txtStatusLog");
                Assert.Equal(new[] { "", "lens dirty", "frame 1" }, box.Lines);
                box.Select(box.Text.IndexOf("frame"), 5);
                Field<ToolStripMenuItem>(logger, "copyToolStripMenuItem").PerformClick();
                Assert.Equal("frame", Clipboard.GetText());
                Field<ToolStripMenuItem>(logger, "cutToolStripMenuItem").PerformClick();
                Assert.EndsWith("lens dirty" + Environment.NewLine + " 1", box.Text);

                var timer = new Timer { Interval = 50 };
                timer.Tick += (s, e) =>
                {
                    var dialog = Application.OpenForms.OfType<DataEntryDialog>().FirstOrDefault();
                    if (dialog == null) return;
                    timer.Stop();
                    Field<NumericUpDown>(dialog, "numericUpDownData").Value = 2;
                    Field<Button>(dialog, "btnOK").PerformClick();
                };
                timer.Start();
                Field<ToolStripMenuItem>(logger, "setLineCountToolStripMenuItem").PerformClick();
                Assert.Equal(2, logger.NumberOfLinesInLog);
            }

            File.WriteAllText(Path.Combine(AppFolder, "debugtest.xml"),
                "<systemDebugList><debugItem name=\"Gate\" selected=\"true\" /><debugItem name=\"Scale\" selected=\"false\" /></systemDebugList>");
            var log = Path.Combine(AppFolder, "System " + DateTime.Now.ToString("yyyy-MM-dd") + ".log");
            File.Delete(log);
            var system = new SystemDebug();
            using (var form = Show(system))
            {
                system.Init("debugtest.xml");
                var items = Field<ListView>(system, "chkLstBoxDebugItems").Items.Cast<ListViewItem>();
                Assert.Equal(new[] { "Gate:True", "Scale:False" }, items.Select(i => i.Text + ":" + i.Checked));
                var systemLogger = Field<DebugLoggerControl>(system, "debugLoggerControlSystem");
                Assert.True(Field<RadioButton>(systemLogger, "rbVerbose").Checked);
                new TraceEntry("gate opened", TraceLevel.Verbose, "Gate");
            }
            Assert.Contains(",Gate,Verbose,gate opened", File.ReadAllText(log));
        }

        [Fact] // right-click on the status log opens the log's own menu (Clear, Select All...), not Mono's text box menu
        public void StatusLogRightClickOpensItsMenu()
        {
            var logger = new DebugLoggerControl();
            using (var form = Show(logger))
            {
                var box = Field<TextBox>(logger, "txtStatusLog");
                // Mono's own menu would block here: a click beside it, posted from another thread, closes it
                using (new System.Threading.Timer(_ => form.BeginInvoke((Action)(() =>
                    Kit.Invoke(form, "WndProc", Message.Create(form.Handle, 0x201, IntPtr.Zero, IntPtr.Zero)))), null, 2000, -1))
                    Kit.Invoke(box, "WndProc", Message.Create(box.Handle, 0x7B, box.Handle, (IntPtr)(-1))); // WM_CONTEXTMENU
                var menu = Field<ContextMenuStrip>(logger, "contextMenuStatusLog");
                WaitUntil(() => menu.Visible);
                menu.Close();
            }
        }

        public class Settings { public string Name = "Boat ü"; public int Count = 3; }

        private class Variables : VariableManager
        {
            public override object GetVariable(string name) => name == "Lot" ? 42 : throw new KeyNotFoundException(name);
        }

        [Fact]
        public void UtilitiesFilterSerializeStoreAndHandOn()
        {
            var filter = new MasterFilterClass("Scanner", ',', '|');
            filter.AddBCPrefix("HIN");
            filter.AddBCRegularExpression("^[0-9]{4}$");
            string message = "1234,HIN99,XYZ";
            Assert.False(filter.FilterIt(ref message));
            Assert.Equal("HIN99|1234", message);
            message = "HIN1,HIN2";
            Assert.True(filter.FilterIt(ref message));
            Assert.StartsWith("Too many barcodes with the same prefix", message);

            string xml = ObjectSerializer.XMLSerialize(new Settings());
            Assert.StartsWith("<?xml version=\"1.0\" encoding=\"utf-8\"?>", xml);
            Assert.Equal("Boat ü", ObjectSerializer.XMLDeserialize<Settings>(xml).Name);
            var dir = Path.Combine(Path.GetTempPath(), "zalrarex-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            var file = Path.Combine(dir, "settings.xml");
            ObjectSerializer.WriteToXMLDocument(new Settings(), file);
            Assert.Contains("Boat ü", File.ReadAllText(file, Encoding.UTF8));
            Assert.True(XmlSerializationController.Serialize(new Settings { Count = 7 }, file));
            Assert.Equal(7, XmlSerializationController.Deserialize<Settings>(file).Count);

            var archive = Directory.CreateDirectory(Path.Combine(dir, "archive")).FullName;
            FileManager.CreateFile(Path.Combine(dir, "a.tag"));
            Assert.Equal(new[] { "a" }, FileManager.GetAllFiles(dir, ".tag"));
            FileManager.MoveAllFilesInDirectory(dir, archive, "*.tag");
            Assert.Equal(new[] { "a" }, FileManager.GetAllFiles(archive, ".tag"));
            Directory.Delete(dir, true);

            RegistryEditor.WriteKey(@"SOFTWARE\ZalraRexTests", "Runs", 4);
            int runs = 0;
            RegistryEditor.ReadKey(@"SOFTWARE\ZalraRexTests", "Runs", ref runs, 0);
            Assert.Equal(4, runs);
            string station = null;
            RegistryEditor.ReadKey(@"SOFTWARE\ZalraRexTests", "Station", ref station, "Yard 1");
            Assert.Equal("Yard 1", station);
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\ZalraRexTests");

            File.Delete(Path.Combine(Path.GetTempPath(), "ZalraRex.lock"));
            Assert.True(FirstRunAfterBootChecker.IsFirstRunAfterBoot());
            Assert.False(FirstRunAfterBootChecker.IsFirstRunAfterBoot());

            var results = new ConcurrentQueue<string>();
            foreach (var variable in new[] { "Lot", "Hull" })
            {
                var variables = new Variables();
                variables.VariableRetrievedEvent += (name, value) => results.Enqueue(name + "=" + value);
                variables.VariableRetrievalFailureEvent += (name, error) => results.Enqueue(name + " failed");
                variables.GetVariableAsync(variable);
            }
            WaitUntil(() => results.Count == 2);
            Assert.Equal(new[] { "Hull failed", "Lot=42" }, results.OrderBy(r => r));

            var queue = new ProducerConsumer();
            string consumed = null;
            var consumer = new System.Threading.Thread(() => consumed = queue.Consume());
            consumer.Start();
            queue.Produce("tag 1");
            Assert.True(consumer.Join(2000));
            Assert.Equal("tag 1", consumed);

            Assert.Equal("HIN12", " H IN\t12 ".RemoveWhitespace());
            Assert.Equal(new[] { 2, 3 }, new[] { 1, 2, 3 }.SubArray(1));
        }
    }
}
