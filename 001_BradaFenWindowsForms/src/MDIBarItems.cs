/*
 * Builds the items merged into the main menu of an MDI application: the maximized child's system
 * menu and its buttons, each acting on one child form, and a window list that is rebuilt from the
 * main form's MDI children whenever it is shown. Every item creates its controls through its bar's
 * skin, and each button class picks its own skin factory by overriding Create. The system menu,
 * the buttons and the window list's entries return no snapshot.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// The maximized MDI child's system menu, merged at the start of the main menu: its icon opens
	/// Restore, Minimize, Maximize and Close.
	/// </summary>
	internal class MDISysBar : UIHiddenBar, IMergedItem
	{
		public MDISysBar(Form child)
		{
			Label = child.Text;
			// Passing image keys makes these the system menu's entries, drawn with the skin's
			// images rather than as buttons.
			BarItems.Add(new MDIRestoreBarItem(child, "MDISysMenuRestore"));
			BarItems.Add(new MDIMinimizeBarItem(child, "MDISysMenuMinimize"));
			BarItems.Add(new MDIMaximizeItem(child, "MDISysMenuMaximize"));
			BarItems.Add(new MDICloseBarItem(child, "MDISysMenuClose"));
		}

		public override Control[] CreateControl(Control bar, IBarItem topInterface)
		{
			// The whole system menu is one control made by the skin of the bar being shown.
			return new Control[] { ((BarControl)bar).Bar.BarSkin.CreateMDISysBar(bar, topInterface) };
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return null;
		}

		protected override void Dispose(bool disposing)
		{
			// Each pass disposes the first item left, so the loop ends only once disposing an item
			// takes it out of BarItems.
			if(disposing)
				while(BarItems != null && BarItems.Count > 0)
					((IDisposable)BarItems[0]).Dispose();
			base.Dispose(disposing);
		}
	}

	/// <summary>
	/// The merged MDI buttons; each acts on its child form. Given an image key, the item is the
	/// system menu's entry instead and shows the skin's image.
	/// </summary>
	internal class MDIMinimizeBarItem : BarItem, IMergedItem
	{
		protected Form child;

		public MDIMinimizeBarItem(Form child) : this(child, null)
		{
		}

		public MDIMinimizeBarItem(Form child, string imageKey)
		{
			this.child = child;
			// The label resource is looked up by the runtime class name, so each subclass gets its
			// own text, for example MDICloseBarItem.
			Label = CoolBarsCore.GetString(GetType().Name);
			// With no image key the item stays a plain button. With a key but no skin it gets no
			// image.
			if(imageKey != null && Skin != null)
				NormalImage = Skin.GetDefaultImage(imageKey);
			Click += new EventHandler(OnClick);
		}

		protected virtual void OnClick(object sender, EventArgs e)
		{
			child.WindowState = FormWindowState.Minimized;
		}

		/// <summary>
		/// Subclasses override this to choose the skin's factory for their kind of button.
		/// CreateControl wraps the single result in an array.
		/// </summary>
		protected virtual Control Create(IBarSkin skin, Control bar, IBarItem topInterface)
		{
			return skin.CreateMDIMinimizeBarItem(bar, topInterface);
		}

		public override Control[] CreateControl(Control bar, IBarItem topInterface)
		{
			return new Control[] { Create(((BarControl)bar).Bar.BarSkin, bar, topInterface) };
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return null;
		}
	}

	internal class MDIRestoreBarItem : MDIMinimizeBarItem
	{
		public MDIRestoreBarItem(Form child) : base(child) {}
		public MDIRestoreBarItem(Form child, string imageKey) : base(child, imageKey) {}

		protected override void OnClick(object sender, EventArgs e)
		{
			child.WindowState = FormWindowState.Normal;
		}

		protected override Control Create(IBarSkin skin, Control bar, IBarItem topInterface)
		{
			return skin.CreateMDIRestoreBarItem(bar, topInterface);
		}
	}

	internal class MDICloseBarItem : MDIMinimizeBarItem
	{
		public MDICloseBarItem(Form child) : base(child) {}
		public MDICloseBarItem(Form child, string imageKey) : base(child, imageKey) {}

		protected override void OnClick(object sender, EventArgs e)
		{
			child.Close();
		}

		protected override Control Create(IBarSkin skin, Control bar, IBarItem topInterface)
		{
			return skin.CreateMDICloseBarItem(bar, topInterface);
		}
	}

	internal class MDIMaximizeItem : MDIMinimizeBarItem
	{
		public MDIMaximizeItem(Form child, string imageKey) : base(child, imageKey) {}

		protected override void OnClick(object sender, EventArgs e)
		{
			child.WindowState = FormWindowState.Maximized;
		}

		protected override Control Create(IBarSkin skin, Control bar, IBarItem topInterface)
		{
			// Maximize exists only as a system menu entry, so it is drawn as an ordinary bar item.
			return skin.CreateBarItemControl(bar, topInterface);
		}
	}

	/// <summary>
	/// The window list: one check item per MDI child of the main form, the active one checked; a
	/// click activates that child.
	/// </summary>
	public class MdiChildsListItem : ListBarItem
	{
		public static readonly Guid predefinedGuid = new Guid("{E81D4B36-9F27-4C5A-B0D3-5A6C2F8E9B74}");

		public MdiChildsListItem()
		{
			CoolBarsItem.Guid = predefinedGuid;
			// The "__" prefix keeps the list out of the customize dialog's commands.
			Name = "__DefaultWindowList";
			Label = CoolBarsCore.GetString("WindowList");
			AlwaysShowText = true;
		}

		protected override void OnCreatePopupItemControls()
		{
			// Rebuilding on each popup makes the entries match the children open at that moment.
			ResetBarItems();
		}

		protected override void OnListItemControls()
		{
			ResetBarItems();
		}

		private void ResetBarItems()
		{
			// Earlier entries are disposed first, so repeated opening does not pile them up.
			DisposeItems();
			Form main = BarManager.MainForm;
			if(main == null || !main.IsMdiContainer)
				return;
			// Numbering counts only visible children, starting at 1, so hidden children leave no
			// gaps in the numbers.
			int i = 1;
			foreach(Form child in main.MdiChildren)
				if(child.Visible)
					BarItems.Add(new ChildItem(child, i++, child == main.ActiveMdiChild));
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
				DisposeItems();
			base.Dispose(disposing);
		}

		private class ChildItem : BarCheckItem
		{
			private Form child;

			public ChildItem(Form child, int index, bool active)
			{
				this.child = child;
				// Only 1 to 9 get an access key. A third child titled "Doc" reads "&3 Doc", and a
				// tenth reads "10 Doc".
				Label = (index < 10 ? "&" : "") + index + " " + child.Text;
				Checked = active;
				Click += new EventHandler(OnChildClick);
			}

			private void OnChildClick(object sender, EventArgs e)
			{
				child.Activate();
			}

			protected override object MakeCoolBarsItemSnapshot()
			{
				return null;
			}
		}
	}
}
