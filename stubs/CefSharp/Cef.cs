// Stand-in for CefSharp (the embedded Chromium browser, a renderer that can't be had here):
// Cef.Initialize keeps the settings; ChromiumWebBrowser is a plain control that shows, as text, the
// address it was told to load and the scripts it was handed.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace CefSharp
{
    public static class Cef
    {
        public static bool IsInitialized { get; private set; }

        public static IDictionary<string, string> CommandLineArgs { get; private set; }

        public static bool Initialize(WinForms.CefSettings settings)
        {
            CommandLineArgs = new Dictionary<string, string>(settings.CefCommandLineArgs);
            IsInitialized = true;
            return true;
        }
    }

    public class ConsoleMessageEventArgs : EventArgs
    {
        public ConsoleMessageEventArgs(string message, string source, int line)
        {
            Message = message;
            Source = source;
            Line = line;
        }

        public string Message { get; }
        public string Source { get; }
        public int Line { get; }
    }
}

namespace CefSharp.WinForms
{
    public class CefSettings
    {
        public IDictionary<string, string> CefCommandLineArgs { get; } = new Dictionary<string, string>();
    }

    public class ChromiumWebBrowser : Control
    {
        private const int MaxLines = 20;
        private readonly TextBox _text = new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };
        private readonly List<string> _lines = new List<string>();
        private bool _showPending;

        public ChromiumWebBrowser()
        {
            Controls.Add(_text);
        }

        public event EventHandler<ConsoleMessageEventArgs> ConsoleMessage;

        public bool ActivateBrowserOnCreation { get; set; }

        public bool ParkControlOnHandleDestroyed { get; set; }

        /// <summary>The address last handed to Load.</summary>
        public string Address { get; private set; }

        /// <summary>Every script handed to the browser, oldest first.</summary>
        public IList<string> ExecutedScripts { get; } = new List<string>();

        public void Load(string url)
        {
            Address = url;
            Show("Load: " + url);
        }

        /// <summary>Takes a script to run in the page; the stand-in shows it and reports it on the console.</summary>
        public void ExecuteScriptAsync(string script)
        {
            lock (ExecutedScripts) ExecutedScripts.Add(script);
            Show("Script: " + script);
            ConsoleMessage?.Invoke(this, new ConsoleMessageEventArgs(script, Address, 0));
        }

        /// <summary>Shows the address, then the lines it was handed, newest first. Lines that come
        /// while a redraw is still queued join that redraw (Mono lays the whole box out each time).</summary>
        private void Show(string line)
        {
            lock (_lines)
            {
                _lines.Insert(0, line);
                if (_lines.Count > MaxLines) _lines.RemoveAt(MaxLines);
                if (IsHandleCreated && _showPending) return;
                _showPending = IsHandleCreated;
            }
            if (!IsHandleCreated) { _text.Lines = ShownLines(); return; }
            BeginInvoke(new MethodInvoker(() => _text.Lines = ShownLines()));
        }

        private string[] ShownLines()
        {
            lock (_lines)
            {
                _showPending = false;
                return new[] { "Address: " + Address }.Concat(_lines).ToArray();
            }
        }
    }
}
