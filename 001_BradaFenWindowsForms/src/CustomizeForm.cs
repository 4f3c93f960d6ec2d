using System;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// The customize dialog, one per manager. The bars are in customize mode while it shows: their
	/// items can be dragged to other places or off the bars, and commands from its list onto them.
	/// It also shows or hides bars and sets the manager's options. Closing it hides it.
	/// </summary>
	internal class CustomizeForm : Form
	{
		private static CustomizeForm defaultForm = null;
		private IBarManager manager;
		private CheckedListBox bars = new CheckedListBox();
		private Panel commandsPanel = new Panel();
		private CommandsBar commands = null;
		private CheckBox largeImages = new CheckBox(), toolTips = new CheckBox(), shortcuts = new CheckBox();

		public static Form GetDefaultForm(IBarManager manager)
		{
			if(defaultForm == null || defaultForm.IsDisposed)
				defaultForm = new CustomizeForm(manager);
			return defaultForm;
		}

		private CustomizeForm(IBarManager manager)
		{
			this.manager = manager;
			Text = CoolBarsCore.GetString("Customize").Replace("&", "").TrimEnd('.');
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			ClientSize = new Size(320, 280);
			TabControl tabs = new TabControl();
			tabs.Dock = DockStyle.Fill;
			Controls.Add(tabs);

			bars.Dock = DockStyle.Fill;
			bars.CheckOnClick = true;
			bars.ItemCheck += new ItemCheckEventHandler(OnBarCheck);
			Page(tabs, "BarList").Controls.Add(bars);

			TabPage page = Page(tabs, "Commands");
			commandsPanel.Dock = DockStyle.Fill;
			commandsPanel.AutoScroll = true;
			page.Controls.Add(commandsPanel);

			page = Page(tabs, "Options");
			int y = 8;
			foreach(CheckBox box in new CheckBox[] {largeImages, toolTips, shortcuts})
			{
				box.Bounds = new Rectangle(8, y, 290, 20);
				box.CheckedChanged += new EventHandler(OnOptionChanged);
				page.Controls.Add(box);
				y += 24;
			}
			largeImages.Text = CoolBarsCore.GetString("LargeIcons");
			toolTips.Text = CoolBarsCore.GetString("ShowToolTips");
			shortcuts.Text = CoolBarsCore.GetString("ShowShortcutInToolTips");
		}

		private static TabPage Page(TabControl tabs, string name)
		{
			TabPage page = new TabPage(CoolBarsCore.GetString(name));
			tabs.TabPages.Add(page);
			return page;
		}

		/// <summary>
		/// Shown, it lists the bars, the commands and the options as they are now. Hidden, it drops
		/// the commands list, whose controls are of the skin they were built in.
		/// </summary>
		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged(e);
			CoolBarsCore.SetCustomizeMode(Visible);
			if(!Visible)
			{
				commands.Dispose();
				return;
			}
			bars.Items.Clear();
			foreach(IBar bar in manager.Bars)
				if(bar.UIVisible)
					bars.Items.Add(new BarEntry(bar), bar.Visible);

			ListCommands();
			largeImages.Checked = manager.ShowLargeImages;
			toolTips.Checked = manager.ShowToolTips;
			shortcuts.Checked = manager.ShowShortcutInToolTips;
		}

		/// <summary>The named commands, built-in ones (named "__...") left out but the separator.</summary>
		private void ListCommands()
		{
			commands = new CommandsBar();
			commands.Behavior = manager.DefaultPopupBarBehavior;
			foreach(IBarItem item in manager.BarItems)
				if(item is Separator || item.UIVisible && item.Customizable && item.Name != null && !item.Name.StartsWith("__"))
					commands.BarItems.Add(item);
			commandsPanel.Controls.Add(commands.CreateControlEx());
		}

		private void OnBarCheck(object sender, ItemCheckEventArgs e)
		{
			IBar bar = ((BarEntry)bars.Items[e.Index]).Bar;
			if(bar.Mondatory)
				e.NewValue = CheckState.Checked;
			bar.Visible = e.NewValue == CheckState.Checked;
		}

		private void OnOptionChanged(object sender, EventArgs e)
		{
			if(sender == largeImages)
				manager.ShowLargeImages = largeImages.Checked;
			else if(sender == toolTips)
				manager.ShowToolTips = toolTips.Checked;
			else if(sender == shortcuts)
				manager.ShowShortcutInToolTips = shortcuts.Checked;
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			base.OnFormClosing(e);
			if(e.CloseReason == CloseReason.UserClosing)
			{
				e.Cancel = true;
				Hide();
			}
		}

		private class BarEntry
		{
			public IBar Bar;
			public BarEntry(IBar bar) { Bar = bar; }
			public override string ToString() { return Bar.Label.Replace("&", ""); }
		}

		/// <summary>The bar listing the commands to drag onto bars: they are copied, never moved.</summary>
		internal class CommandsBar : Bar
		{
			public CommandsBar()
			{
				UIVisible = false;
				Customizable = false;
			}

			public override bool IsDDSource
			{
				get { return true; }
			}

			protected override object MakeCoolBarsItemSnapshot()
			{
				return null;
			}
		}
	}
}
