/*
 * Builds an MDI demo window with a menu bar, a "Standard" toolbar, and a context menu and status
 * bar on each document. The constructor first builds every named item and bar, then captures that
 * layout as the default snapshot and calls Restore. Only after that does it attach click handlers,
 * looking items up by name. Each handler also writes its item's label, without the '&', to the
 * status bar. Cut, Copy and Paste act on the focused text box of the active child form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using BradaFen.Windows.Forms;

namespace BradaFen.Example
{
	/// <summary>
	/// The library's example: an MDI window with a menu bar, a toolbar, a context menu on each
	/// document and a status bar. The bar layout of the last run comes back from the registry.
	/// </summary>
	public class ExampleForm : Form
	{
		private Container components = new Container();
		private CoolBarsCodeBind bars;
		private CoolStatusBar status = new CoolStatusBar();
		private int documents = 0;

		public ExampleForm()
		{
			Text = "BradaFen example";
			IsMdiContainer = true;
			ClientSize = new Size(640, 420);
			status.Text = "Ready";
			Controls.Add(status);
			bars = new CoolBarsCodeBind(components);
			bars.MainForm = this;
			// The order here gives the image indices: 0 for New, 1 for Cut, 2 for Copy and 3 for
			// Paste, as passed to Item below.
			foreach(Color color in new Color[] {Color.SteelBlue, Color.IndianRed, Color.SeaGreen, Color.Goldenrod})
			{
				Bitmap image = new Bitmap(16, 16);
				using(Graphics g = Graphics.FromImage(image))
					g.FillEllipse(new SolidBrush(color), 2, 2, 12, 12);
				bars.NormalImages.Images.Add(image);
			}

			// The default layout; the items are named, so that code binds find them after a restore.
			BarItem newItem = Item(new BarItem(), "&New document", 0, Shortcut.CtrlN);
			BarItem cut = Item(new BarItem(), "Cu&t", 1, Shortcut.CtrlX);
			BarItem copy = Item(new BarItem(), "&Copy", 2, Shortcut.CtrlC);
			BarItem paste = Item(new BarItem(), "&Paste", 3, Shortcut.CtrlV);
			BarItem skin2000 = Item(new BarCheckItem(), "Windows &2000 skin", -1, Shortcut.None);
			// One separator instance is shared: it goes into the File and View menus and twice
			// into the toolbar.
			IBarItem separator = bars.BarItems["__DefaultSeparator"];
			Bar menu = new MenuBar();
			menu.Name = menu.Label = "Menu";
			menu.Mondatory = true;
			menu.Fixed = true;
			menu.BarItems.Add(Menu("&File", newItem, separator, Item(new BarItem(), "E&xit", -1, Shortcut.None)));
			menu.BarItems.Add(Menu("&Edit", cut, copy, paste));
			menu.BarItems.Add(Menu("&View", skin2000, bars.Bars["__BarListItem"], separator, bars.BarItems["__DefaultCustomize"]));
			menu.BarItems.Add(Menu("&Window", bars.Bars["__DefaultWindowList"]));
			menu.Visible = true;
			Bar tools = new BradaFen.Windows.Forms.ToolBar();
			tools.Name = tools.Label = "Standard";
			tools.DockPoint = new Point(0, 30);
			foreach(IBarItem item in new IBarItem[] {newItem, separator, cut, copy, paste, separator, skin2000})
				tools.BarItems.Add(item);
			tools.Visible = true;
			// The default snapshot must hold the complete layout, so it is taken only after both
			// bars are built and before Restore runs.
			bars.DefaultSnapshot = bars.MakeSnapshot();
			bars.Restore();

			// Bind(string) throws ArgumentException when no item has the name, so each name here
			// must match an Item label exactly, '&' included.
			On("&New document", delegate { NewDocument(); });
			On("E&xit", delegate { Close(); });
			On("Cu&t", delegate { WithText(delegate(TextBox t) { t.Cut(); }); });
			On("&Copy", delegate { WithText(delegate(TextBox t) { t.Copy(); }); });
			On("&Paste", delegate { WithText(delegate(TextBox t) { t.Paste(); }); });
			// This reads the check state through a name lookup at click time, not through the
			// local skin2000. Checked picks Skins[1]; unchecked picks Skins[0].
			On("Windows &2000 skin", delegate { bars.Skin = bars.Skins[((IBarCheckItem)bars.BarItems["Windows &2000 skin"]).Checked ? 1 : 0]; });
			NewDocument();
		}

		private BarItem Item(BarItem item, string label, int image, Shortcut shortcut)
		{
			item.Name = item.Label = label;
			item.ImageIndex = image;
			item.Shortcut = shortcut;
			return item;
		}

		private Bar Menu(string label, params IBarItem[] items)
		{
			Bar bar = new Bar();
			bar.Name = bar.Label = label;
			bar.UIVisible = false;
			foreach(IBarItem item in items)
				bar.BarItems.Add(item);
			return bar;
		}

		/// <summary>
		/// Each bind is owned by components, so it is disposed with the form. The action runs
		/// first, then the status text is set; for example, "Cu&amp;t" shows "Cut".
		/// </summary>
		private void On(string name, EventHandler click)
		{
			BarItemCodeBind bind = new BarItemCodeBind(components);
			bind.Bind(name);
			bind.Click += click;
			bind.Click += delegate { status.Text = name.Replace("&", ""); };
		}

		private void NewDocument()
		{
			Form child = new Form();
			// The increment comes first, so the first window is "Document 1".
			child.Text = "Document " + ++documents;
			child.MdiParent = this;
			TextBox text = new TextBox();
			text.Multiline = true;
			text.Dock = DockStyle.Fill;
			text.Text = "Right-click for the Edit menu.";
			// Ctrl+X, Ctrl+C and Ctrl+V are the Edit items' shortcuts: the text box leaves them to the items.
			text.KeyDown += delegate(object sender, KeyEventArgs e) { e.Handled = e.Control && (e.KeyCode == Keys.X || e.KeyCode == Keys.C || e.KeyCode == Keys.V); };
			child.Controls.Add(text);
			bars.SetCoolContext(text, bars.Bars["&Edit"]);
			child.Show();
		}

		private void WithText(Action<TextBox> action)
		{
			// Does nothing when no child is active or its focused control is not a TextBox.
			TextBox text = ActiveMdiChild == null ? null : ActiveMdiChild.ActiveControl as TextBox;
			if(text != null)
				action(text);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
				components.Dispose();
			base.Dispose(disposing);
		}

		[STAThread]
		public static void Main()
		{
			Application.EnableVisualStyles();
			Application.Run(new ExampleForm());
		}
	}
}
