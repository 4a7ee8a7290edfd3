// Stand-in for Microsoft Word, a host program that is not rebuilt here: the Office types that the
// EditBox add-in calls (only those members), and a plain program that plays Word's part. It loads
// the add-in of ProgId "EditBox.Connect", shows a document's text in a window with a menu bar and
// the add-in's ribbon buttons, raises DocumentOpen and DocumentBeforeClose, and saves the text.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Linq;
using Extensibility;
using Microsoft.Office.Core;

namespace Extensibility
{
    public enum ext_ConnectMode { ext_cm_Startup = 1 }
    public enum ext_DisconnectMode { ext_dm_HostShutdown = 0 }

    public interface IDTExtensibility2
    {
        void OnConnection(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref Array custom);
        void OnDisconnection(ext_DisconnectMode RemoveMode, ref Array custom);
        void OnAddInsUpdate(ref Array custom);
        void OnStartupComplete(ref Array custom);
        void OnBeginShutdown(ref Array custom);
    }
}

namespace Microsoft.Office.Core
{
    public enum MsoControlType { msoControlButton = 1 }
    public enum MsoButtonStyle { msoButtonCaption = 2 }

    public interface IRibbonExtensibility { string GetCustomUI(string RibbonID); }
    public interface IRibbonUI { }
    public interface IRibbonControl { }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    /// <summary>A button on a command bar, shown as an item of Word's menu bar.</summary>
    public class CommandBarButton
    {
        internal readonly ToolStripMenuItem Item = new ToolStripMenuItem();
        internal CommandBarControls Parent;
        public event _CommandBarButtonEvents_ClickEventHandler Click;

        public CommandBarButton()
        {
            Item.Tag = this;
            Item.Click += (sender, e) => { bool cancel = false; Click?.Invoke(this, ref cancel); };
        }

        public string Caption { get => Item.Text; set => Item.Text = value; }
        public string TooltipText { get => Item.ToolTipText; set => Item.ToolTipText = value; }
        public bool Visible { get => Item.Available; set => Item.Available = value; }
        public bool Enabled { get => Item.Enabled; set => Item.Enabled = value; }
        public string Tag { get; set; }
        public string DescriptionText { get; set; }
        public MsoButtonStyle Style { get; set; }

        public void Delete(object Temporary) => Parent.Remove(this);
    }

    public class CommandBarControls
    {
        internal readonly MenuStrip Strip = new MenuStrip();

        public int Count => Strip.Items.Count;

        public CommandBarButton Add(object Type, object Id, object Parameter, object Before, object Temporary)
        {
            var button = new CommandBarButton { Parent = this };
            Strip.Items.Add(button.Item);
            return button;
        }

        internal void Remove(CommandBarButton button) => Strip.Items.Remove(button.Item);

        internal CommandBarButton Find(object Tag, object Visible) =>
            Strip.Items.Cast<ToolStripItem>().Select(item => (CommandBarButton)item.Tag)
                .FirstOrDefault(button => button.Tag == (string)Tag && (!(Visible is true) || button.Visible));
    }

    public class CommandBar
    {
        public CommandBarControls Controls { get; } = new CommandBarControls();

        public CommandBarButton FindControl(object Type, object Id, object Tag, object Visible, object Recursive) =>
            Controls.Find(Tag, Visible);
    }

    public class CommandBars
    {
        public CommandBar ActiveMenuBar { get; } = new CommandBar();

        public CommandBarButton FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null) =>
            ActiveMenuBar.Controls.Find(Tag, Visible);
    }
}

namespace Microsoft.Office.Interop.Word
{
    public delegate void ApplicationEvents4_DocumentOpenEventHandler(Document Doc);
    public delegate void ApplicationEvents4_DocumentBeforeCloseEventHandler(Document Doc, ref bool Cancel);

    /// <summary>Word itself: its add-in, window, menu bar and the open document.</summary>
    public class Application
    {
        private readonly object addIn;

        public CommandBars CommandBars { get; } = new CommandBars();
        public Window ActiveWindow { get; }
        public Document ActiveDocument { get; private set; }
        public event ApplicationEvents4_DocumentOpenEventHandler DocumentOpen;
        public event ApplicationEvents4_DocumentBeforeCloseEventHandler DocumentBeforeClose;

        /// <summary>Starts Word with the COM add-in of this ProgId, found in the assembly its ProgId names.</summary>
        public Application(string progId)
        {
            ActiveWindow = new Window(this);
            Type type = Assembly.Load(progId.Split('.')[0]).GetTypes()
                .First(t => t.GetCustomAttribute<ProgIdAttribute>()?.Value == progId);
            addIn = Activator.CreateInstance(type);
            Array custom = new object[0];
            ((IDTExtensibility2)addIn).OnConnection(this, ext_ConnectMode.ext_cm_Startup, addIn, ref custom);
            ActiveWindow.AddRibbon(addIn, ((IRibbonExtensibility)addIn).GetCustomUI("Microsoft.Word.Document"));
            ((IDTExtensibility2)addIn).OnStartupComplete(ref custom);
        }

        /// <summary>Opens a plain-text file as the document, or a new unsaved one when path is null.</summary>
        public Document Open(string path)
        {
            ActiveDocument = new Document(path, ActiveWindow.Box);
            ActiveWindow.Text = ActiveWindow.Caption + " - Microsoft Word";
            DocumentOpen?.Invoke(ActiveDocument);
            return ActiveDocument;
        }

        /// <summary>Closes the document, saving it, and shuts Word down.</summary>
        public void Quit()
        {
            bool cancel = false;
            DocumentBeforeClose?.Invoke(ActiveDocument, ref cancel);
            ActiveDocument.Save();
            Array custom = new object[0];
            ((IDTExtensibility2)addIn).OnBeginShutdown(ref custom);
            ((IDTExtensibility2)addIn).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
        }

        [STAThread]
        private static void Main(string[] args)
        {
            var word = new Application("EditBox.Connect");
            word.Open(args.FirstOrDefault());
            word.ActiveWindow.FormClosed += (sender, e) => word.Quit();
            System.Windows.Forms.Application.Run(word.ActiveWindow);
        }
    }

    public class Document
    {
        private readonly string path;
        internal readonly TextBox Box;

        internal Document(string path, TextBox box)
        {
            this.path = path;
            Box = box;
            Box.Text = path == null ? "" : File.ReadAllText(path);
            Name = path == null ? "Document1" : Path.GetFileName(path);
            FullName = path == null ? Name : Path.GetFullPath(path).Replace('/', '\\');
        }

        public string Name { get; }
        public string FullName { get; }
        public Range Content => new Range(this, 0, Box.TextLength);

        internal void Save()
        {
            if (path != null)
                File.WriteAllText(path, Box.Text);
        }
    }

    /// <summary>A stretch of the document's text, from Start up to End.</summary>
    public class Range
    {
        private readonly Document document;
        internal int Start, End;

        internal Range(Document document, int start, int end)
        {
            this.document = document;
            Start = start;
            End = end;
        }

        public Find Find => new Find(this);

        public string Text
        {
            get => document.Box.Text.Substring(Start, End - Start);
            set
            {
                document.Box.Text = document.Box.Text.Remove(Start, End - Start).Insert(Start, value);
                End = Start + value.Length;
            }
        }

        public void Select() => document.Box.Select(Start, End - Start);
    }

    public class Find
    {
        private readonly Range range;

        internal Find(Range range) => this.range = range;

        /// <summary>Looks for the text in the range; when found, the range becomes the text found.</summary>
        public bool Execute(string FindText)
        {
            int at = range.Text.IndexOf(FindText, StringComparison.Ordinal);
            if (at < 0)
                return false;
            range.Start += at;
            range.End = range.Start + FindText.Length;
            return true;
        }
    }

    /// <summary>Word's window: the menu bar, the add-in's ribbon buttons and the document's text.</summary>
    public class Window : Form
    {
        private readonly Application application;
        internal readonly TextBox Box = new TextBox { Multiline = true, Dock = DockStyle.Fill, HideSelection = false, ScrollBars = ScrollBars.Vertical };
        internal readonly ToolStrip Ribbon = new ToolStrip();

        internal Window(Application application)
        {
            this.application = application;
            Size = new System.Drawing.Size(800, 600);
            MenuStrip menu = application.CommandBars.ActiveMenuBar.Controls.Strip;
            Controls.Add(Box);
            Controls.Add(Ribbon);
            Controls.Add(menu);
            MainMenuStrip = menu;
        }

        public string Caption => application.ActiveDocument.Name;

        /// <summary>Adds a ribbon button for each button of the customUI XML, calling the add-in's callbacks by name.</summary>
        internal void AddRibbon(object addIn, string customUI)
        {
            foreach (XElement button in XDocument.Parse(customUI).Descendants().Where(e => e.Name.LocalName == "button"))
            {
                object[] control = { new RibbonControl() };
                var item = new ToolStripButton((string)button.Attribute("label"));
                item.Click += (sender, e) => Call(addIn, (string)button.Attribute("onAction"), control);
                item.Enabled = button.Attribute("getEnabled") == null || (bool)Call(addIn, (string)button.Attribute("getEnabled"), control);
                Ribbon.Items.Add(item);
            }
        }

        private static object Call(object addIn, string callback, object[] control) =>
            addIn.GetType().GetMethod(callback).Invoke(addIn, control);

        private class RibbonControl : IRibbonControl { }
    }
}
