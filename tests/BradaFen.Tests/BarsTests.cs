using System;
using System.Collections;
using System.Collections.Concurrent;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using BradaFen.Windows.Forms;
using Xunit;

namespace BradaFen.Tests
{
	// Menus and toolbars on a shown form, built as FormApp builds them. Keys and mouse buttons go
	// through the application's message filters, as the message loop hands them on.
	public class BarsTests
	{
		static readonly BlockingCollection<Action> jobs = new BlockingCollection<Action>();

		// One thread owns every window, as in the program.
		static BarsTests()
		{
			var thread = new Thread(() => { foreach (var job in jobs.GetConsumingEnumerable()) job(); }) { IsBackground = true };
			thread.SetApartmentState(ApartmentState.STA);
			thread.Start();
		}

		static void OnUi(Action<Window> body)
		{
			Exception error = null;
			var done = new ManualResetEventSlim();
			jobs.Add(() => { try { using (var w = new Window()) body(w); } catch (Exception e) { error = e; } done.Set(); });
			done.Wait();
			if (error != null)
				throw new TargetInvocationException(error);
		}

		class Window : IDisposable
		{
			public readonly Form Form = new Form { StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(0, 0, 500, 300) };
			public readonly CoolBarsCodeBind Bars;
			readonly Container parts = new Container();

			public Window()
			{
				Bars = Add(new CoolBarsCodeBind());
				Bars.MainForm = Form;
			}

			public T Add<T>(T part) where T : IComponent { parts.Add(part); return part; }

			public T Item<T>(T item, string name, IList clicked) where T : BarItem
			{
				item.Name = name;
				item.Label = "&" + name;
				item.Click += (s, e) => clicked.Add(name);
				return Add(item);
			}

			public T Bar<T>(T bar, string name, Point dockPoint, params IBarItem[] items) where T : Bar
			{
				bar.Name = bar.Label = name;
				bar.DockPoint = dockPoint;
				foreach (var item in items)
					bar.BarItems.Add(item);
				return Add(bar);
			}

			public void Show()
			{
				Form.Show();
				Application.DoEvents();
			}

			public void Dispose()
			{
				parts.Dispose();
				Bars.MainForm = null;
				Form.Dispose();
			}
		}

		static void Key(int msg, Keys key)
		{
			var m = Message.Create(IntPtr.Zero, msg, (IntPtr)(int)key, IntPtr.Zero);
			Application.FilterMessage(ref m);
		}

		static void Press(params Keys[] keys)
		{
			foreach (var key in keys)
			{
				Key(0x100, key);
				Key(0x101, key);
			}
		}

		static void Alt()
		{
			Key(0x104, Keys.Menu);
			Key(0x101, Keys.Menu);
		}

		static void Click(Control c)
		{
			foreach (int msg in new[] { 0x201, 0x202 })
			{
				var m = Message.Create(c.Handle, msg, IntPtr.Zero, (IntPtr)((c.Height / 2 << 16) | c.Width / 2));
				Application.FilterMessage(ref m);
			}
		}

		static Control ControlOf(IBar bar, IBarItem item)
		{
			return bar.BarControl.Controls.Cast<Control>().First(c => (c as BarItemControl)?.BarItem == item);
		}

		static IBarItem Focused(Window w)
		{
			return ((BarItemControl)w.Bars.InputFocus).BarItem;
		}

		[Fact]
		public void MenuBarIsDrivenFromTheKeyboard()
		{
			OnUi(w =>
			{
				var clicked = new ArrayList();
				BarItem open = w.Item(new BarItem(), "Open", clicked), save = w.Item(new BarItem(), "Save", clicked);
				Bar file = w.Bar(new Bar { UIVisible = false }, "&File", Point.Empty, open, save);
				Bar edit = w.Bar(new Bar { UIVisible = false }, "&Edit", Point.Empty, w.Item(new BarItem(), "Copy", clicked));
				w.Bar(new MenuBar { Moveable = false }, "Menu", Point.Empty, file, edit).Visible = true;
				w.Show();
				Alt();
				Assert.Same(file, Focused(w));
				Press(Keys.Down, Keys.Down, Keys.Enter);
				Key(0x100, Keys.F10);
				Key(0x101, Keys.F10);
				Press(Keys.Right, Keys.Down);
				Assert.Same(edit.BarItems[0], Focused(w));
				Press(Keys.Escape);
				Assert.Same(edit, Focused(w));
				Press(Keys.Escape);
				Assert.Null(w.Bars.InputFocus);
				Alt();
				Press(Keys.F, Keys.O);
				Assert.Equal(new[] { "Save", "Open" }, clicked.ToArray());
			});
		}

		[Fact]
		public void ToolbarsDockInRowsAtTheEdges()
		{
			OnUi(w =>
			{
				var clicked = new ArrayList();
				w.Bars.NormalImages.Images.Add(new Bitmap(16, 16));
				var grid = w.Item(new BarCheckItem { ImageIndex = 0 }, "Grid", clicked);
				grid.Click += (s, e) => clicked.Add(grid.Checked);
				var right = w.Item(new BarItem(), "Right", clicked);
				var edit = w.Bar(new BradaFen.Windows.Forms.ToolBar(), "Edit", Point.Empty, w.Item(new BarItem(), "Cut", clicked), w.Bars.BarItems["__DefaultSeparator"], grid);
				var insert = w.Bar(new BradaFen.Windows.Forms.ToolBar(), "Insert", new Point(200, 0), w.Item(new BarItem(), "Image", clicked));
				var format = w.Bar(new BradaFen.Windows.Forms.ToolBar(), "Format", new Point(0, 40), w.Item(new BarItem(), "Bold", clicked));
				var status = w.Bar(new BradaFen.Windows.Forms.ToolBar { DockStyle = DockStyle.Bottom, Moveable = false }, "Status", Point.Empty,
					w.Item(new BarItem(), "Left", clicked), w.Bars.BarItems["__DefaultRightAlignSeparator"], right);
				foreach (var bar in new[] { edit, insert, format, status })
					bar.Visible = true;
				w.Show();
				Click(ControlOf(edit, grid));
				Click(ControlOf(edit, grid));
				Assert.Equal(new object[] { "Grid", true, "Grid", false }, clicked.ToArray());
				ControlOf(edit, w.Bars.BarItems["__DefaultSeparator"]);
				Assert.Equal(edit.BarControl.Top, insert.BarControl.Top);
				Assert.InRange(insert.BarControl.Left, 200, 300);
				Assert.True(format.BarControl.Top >= edit.BarControl.Bottom);
				Assert.Equal(w.Form.ClientSize.Height, status.BarControl.Parent.Bottom);
				Assert.InRange(status.BarControl.Width - ControlOf(status, right).Right, 0, 4);
			});
		}

		[Fact]
		public void ShortcutsClickEnabledItemsOnly()
		{
			OnUi(w =>
			{
				var clicked = new ArrayList();
				w.Item(new BarItem { Shortcut = Shortcut.CtrlO }, "Open", clicked);
				w.Item(new BarItem { Shortcut = Shortcut.CtrlS }, "Save", clicked).Disabled = true;
				w.Show();
				Key(0x100, Keys.ControlKey);
				Press(Keys.S, Keys.O);
				Key(0x101, Keys.ControlKey);
				Press(Keys.O);
				Assert.Equal(new[] { "Open" }, clicked.ToArray());
			});
		}

		[Fact]
		public void CodeBindsReachItemsByName()
		{
			OnUi(w =>
			{
				var print = w.Add(new BarItem { Name = "Print" });
				var bind = w.Add(new BarItemCodeBind());
				bind.Bind("Print");
				object sender = null;
				bind.Click += (s, e) => sender = s;
				Assert.True(print.Disabled);
				Application.RaiseIdle(EventArgs.Empty);
				Assert.False(print.Disabled);
				print.FireClick();
				Assert.Same(print, sender);
				var separator = w.Add(new BarItemCodeBind());
				separator.Bind("__DefaultSeparator");
				Assert.IsType<Separator>(separator.BindedItem);
				var context = w.Add(new BarCodeBind());
				context.Bind("__BarContainerContext");
				Assert.True(context.BarItems.Count >= 3);
			});
		}

		[Fact]
		public void ItemsAreRedrawnWhenTheyChange()
		{
			OnUi(w =>
			{
				var grid = w.Item(new BarCheckItem(), "Grid", new ArrayList());
				var bar = w.Bar(new BradaFen.Windows.Forms.ToolBar(), "View", Point.Empty, grid);
				bar.Visible = true;
				w.Show();
				int repaints = 0;
				ControlOf(bar, grid).Invalidated += (s, e) => repaints++;
				foreach (Action change in new Action[] { () => grid.Disabled = true, () => grid.Checked = true, () => grid.UIVisible = false })
				{
					int before = repaints;
					change();
					Assert.True(repaints > before);
				}
				grid.Label = "Grid lines";
				Assert.Equal("Grid lines", ControlOf(bar, grid).Text);
			});
		}
	}
}
