/*
 * Drives the bar library's menus, toolbars, popups, docking, skins and customizing on a real shown
 * form, with every window created and used on one background STA thread. Each test hands a lambda
 * to OnUi, which queues it for that thread with a fresh Window: a form, a CoolBarsCodeBind
 * attached to it, and a Container for everything the test builds. OnUi blocks until the lambda
 * ends, disposes the Window and rethrows any failure on the calling thread. Keyboard and mouse
 * input is built as Message values and passed to Application.FilterMessage, so the registered
 * message filters handle it synchronously before the next statement runs. Protected or private
 * members are reached by reflection where a step has no public entry.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using BradaFen.Windows.Forms;
using ToolBar = BradaFen.Windows.Forms.ToolBar;
using Xunit;

namespace BradaFen.Tests
{
	// Menus and toolbars on a shown form, built as FormApp builds them. Keys and mouse buttons go
	// through the application's message filters, as the message loop hands them on.
	public class BarsTests
	{
		/// <summary>
		/// Work queue for the UI thread; GetConsumingEnumerable blocks while it is empty, and
		/// nothing here calls CompleteAdding, so the consuming loop keeps waiting for the whole
		/// run.
		/// </summary>
		static readonly BlockingCollection<Action> jobs = new BlockingCollection<Action>();

		// One thread owns every window, as in the program.
		static BarsTests()
		{
			// Jobs run one at a time, in the order they were added, so OnUi calls from any test
			// thread are serialized here; IsBackground lets the process exit while the loop still
			// waits.
			var thread = new Thread(() => { foreach (var job in jobs.GetConsumingEnumerable()) job(); }) { IsBackground = true };
			// The apartment state has to be set before Start; Windows Forms controls and OLE
			// drag-and-drop need a single-threaded apartment.
			thread.SetApartmentState(ApartmentState.STA);
			thread.Start();
		}

		/// <summary>
		/// Blocks the calling test thread until body has run on the UI thread against a new Window
		/// that is disposed afterwards.
		/// </summary>
		static void OnUi(Action<Window> body)
		{
			// Written on the UI thread and read only after done.Wait(), which orders the write
			// before the read.
			Exception error = null;
			var done = new ManualResetEventSlim();
			// The using disposes the Window even when body throws, and the catch also covers a
			// failing Window constructor; done.Set runs on both paths, so Wait cannot hang on an
			// exception.
			jobs.Add(() => { try { using (var w = new Window()) body(w); } catch (Exception e) { error = e; } done.Set(); });
			done.Wait();
			// Wrapping keeps the original exception, with its UI-thread stack trace, as
			// InnerException in what xUnit reports.
			if (error != null)
				throw new TargetInvocationException(error);
		}

		/// <summary>
		/// One form with its bar manager; every part made through Add lands in one Container, so a
		/// single parts.Dispose removes all the bars and items a test built.
		/// </summary>
		class Window : IDisposable
		{
			/// <summary>
			/// Manual placement at 0,0 with a fixed 500-by-300 size gives the layout tests
			/// repeatable coordinates; points the tests send are in client coordinates, which sit
			/// inside the border and caption.
			/// </summary>
			public readonly Form Form = new Form { StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(0, 0, 500, 300) };
			public readonly CoolBarsCodeBind Bars;
			readonly Container parts = new Container();

			public Window()
			{
				// The bind itself goes into parts, so it is disposed together with the bars and
				// items.
				Bars = Add(new CoolBarsCodeBind());
				Bars.MainForm = Form;
			}

			/// <summary>
			/// Returns its argument so a part can be registered and used in one expression.
			/// </summary>
			public T Add<T>(T part) where T : IComponent { parts.Add(part); return part; }

			/// <summary>
			/// The label gets an access key from the first letter: "Open" becomes "&amp;Open", so O
			/// selects it in an open menu; each Click appends the plain name to clicked, giving
			/// tests an ordered log.
			/// </summary>
			public T Item<T>(T item, string name, IList clicked) where T : BarItem
			{
				item.Name = name;
				item.Label = "&" + name;
				item.Click += (s, e) => clicked.Add(name);
				return Add(item);
			}

			/// <summary>
			/// Name and Label get the same string, so "&amp;File" both names the bar and gives it F
			/// as its access key; items are appended in argument order and dockPoint places the bar
			/// when docked.
			/// </summary>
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
				// Pumps pending messages so handles, layout and painting are done before the first
				// simulated input.
				Application.DoEvents();
			}

			public void Dispose()
			{
				// Bars and items are disposed while the form still exists; the bind is then
				// unhooked from menu and form, and the form goes last.
				parts.Dispose();
				Bars.MainMenu = null;
				Bars.MainForm = null;
				Form.Dispose();
			}
		}

		static void Key(int msg, Keys key)
		{
			// wParam carries the key code and no window handle is given; FilterMessage only runs
			// the message filters and never dispatches, so a focused control's window procedure
			// does not see the key.
			var m = Message.Create(IntPtr.Zero, msg, (IntPtr)(int)key, IntPtr.Zero);
			Application.FilterMessage(ref m);
		}

		/// <summary>
		/// Sends the Win32 key-down (0x100) and key-up (0x101) for each key in order;
		/// Press(Keys.Down, Keys.Down, Keys.Enter) sends six messages.
		/// </summary>
		static void Press(params Keys[] keys)
		{
			foreach (var key in keys)
			{
				Key(0x100, key);
				Key(0x101, key);
			}
		}

		/// <summary>
		/// A lone Alt press and release: system key-down (0x104) of the Menu key, then a plain
		/// key-up, which the tests expect to put the input focus on the menu bar.
		/// </summary>
		static void Alt()
		{
			Key(0x104, Keys.Menu);
			Key(0x101, Keys.Menu);
		}

		/// <summary>
		/// Left button down (0x201) then up (0x202) at the control's centre; for a 23-by-22 control
		/// x is 11 and y is 11, so lParam is (11 &lt;&lt; 16) | 11. Division binds tighter than the
		/// shift.
		/// </summary>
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
			// First throws when the bar has no control for the item, so a call whose result is
			// discarded still checks that the item is shown on that bar.
			return bar.BarControl.Controls.Cast<Control>().First(c => (c as BarItemControl)?.BarItem == item);
		}

		static IBarItem Focused(Window w)
		{
			// The cast throws when InputFocus is null or not a BarItemControl; call it only where
			// an item is expected to hold the focus.
			return ((BarItemControl)w.Bars.InputFocus).BarItem;
		}

		// A mouse message as the message loop hands it on: the point is in the target's client area.
		static void Mouse(Control target, int msg, Point p)
		{
			// The low word holds x and the high word y; Point(150, 35) gives (35 << 16) | 150.
			// Masking x keeps a negative x from spilling its sign bits into y.
			var m = Message.Create(target.Handle, msg, IntPtr.Zero, (IntPtr)((p.Y << 16) | (p.X & 0xFFFF)));
			Application.FilterMessage(ref m);
		}

		static void Idle()
		{
			// Raises Application.Idle directly, where the tests expect idle-time work such as
			// code-bind enabling and the MDI merge to run, then pumps the messages that work
			// queued.
			Application.RaiseIdle(EventArgs.Empty);
			Application.DoEvents();
		}

		static IEnumerable<Control> Descendants(Control c)
		{
			// Pre-order and depth-first: each child comes before its own children; c itself is not
			// included.
			return c.Controls.Cast<Control>().SelectMany(k => new[] { k }.Concat(Descendants(k)));
		}

		static BarControl LastPopup()
		{
			// Taken to be the popup opened most recently; Single throws unless that container
			// holds exactly one BarControl.
			return (BarControl)WINAPI.TopLevels.OfType<PopupBarContainerControl>().Last().Controls.OfType<BarControl>().Single();
		}

		static string[] Labels(BarControl bar)
		{
			// Separators are skipped, so a popup of Cut, a separator and Copy yields "&Cut" and
			// "&Copy".
			return bar.Controls.OfType<BarItemControl>().Where(c => !(c.BarItem is Separator)).Select(c => c.BarItem.Label).ToArray();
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
				// The File and Edit bars have UIVisible false, so they show only as popups of the
				// menu bar and not as toolbars of their own.
				w.Bar(new MenuBar { Moveable = false }, "Menu", Point.Empty, file, edit).Visible = true;
				w.Show();
				Alt();
				Assert.Same(file, Focused(w));
				// Down opens File on Open, the second Down moves to Save and Enter clicks it,
				// which is why clicked begins with "Save".
				Press(Keys.Down, Keys.Down, Keys.Enter);
				// F10 sent as plain key-down and key-up reaches the menu bar again; Right then
				// moves to Edit and Down opens it on Copy.
				Key(0x100, Keys.F10);
				Key(0x101, Keys.F10);
				Press(Keys.Right, Keys.Down);
				Assert.Same(edit.BarItems[0], Focused(w));
				// The first Escape closes the popup and leaves focus on Edit; the second leaves
				// the menu bar entirely.
				Press(Keys.Escape);
				Assert.Same(edit, Focused(w));
				Press(Keys.Escape);
				Assert.Null(w.Bars.InputFocus);
				Alt();
				// Alt, then F opens File through its access key and O clicks Open.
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
				// Added after the name handler, so each click logs the name and then Checked; the
				// expected log shows Checked already flipped when Click handlers run.
				grid.Click += (s, e) => clicked.Add(grid.Checked);
				var right = w.Item(new BarItem(), "Right", clicked);
				// The default separator is shared from the manager's items rather than made per
				// bar.
				var edit = w.Bar(new ToolBar(), "Edit", Point.Empty, w.Item(new BarItem(), "Cut", clicked), w.Bars.BarItems["__DefaultSeparator"], grid);
				var insert = w.Bar(new ToolBar(), "Insert", new Point(200, 0), w.Item(new BarItem(), "Image", clicked));
				var format = w.Bar(new ToolBar(), "Format", new Point(0, 40), w.Item(new BarItem(), "Bold", clicked));
				var status = w.Bar(new ToolBar { DockStyle = DockStyle.Bottom, Moveable = false }, "Status", Point.Empty,
					w.Item(new BarItem(), "Left", clicked), w.Bars.BarItems["__DefaultRightAlignSeparator"], right);
				foreach (var bar in new[] { edit, insert, format, status })
					bar.Visible = true;
				w.Show();
				Click(ControlOf(edit, grid));
				Click(ControlOf(edit, grid));
				Assert.Equal(new object[] { "Grid", true, "Grid", false }, clicked.ToArray());
				// Result discarded: First throws unless the separator has a control on the Edit
				// bar.
				ControlOf(edit, w.Bars.BarItems["__DefaultSeparator"]);
				// Edit and Insert both dock at y 0, so they share one row; Insert starts at its
				// requested x 200.
				Assert.Equal(edit.BarControl.Top, insert.BarControl.Top);
				Assert.InRange(insert.BarControl.Left, 200, 300);
				// Format asks for y 40 and so lands on a row below Edit.
				Assert.True(format.BarControl.Top >= edit.BarControl.Bottom);
				Assert.Equal(w.Form.ClientSize.Height, status.BarControl.Parent.Bottom);
				// The right-align separator pushes Right to within 4 pixels of the status bar's
				// right end.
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
				// Ctrl stays down through S and O; Save is disabled, so only Open fires, and the
				// later O without Ctrl fires nothing.
				Key(0x100, Keys.ControlKey);
				Press(Keys.S, Keys.O);
				Key(0x101, Keys.ControlKey);
				Press(Keys.O);
				Assert.Equal(new[] { "Open" }, clicked.ToArray());
			});
		}

		[Fact]
		public void BarsTakeNoInputWhileAModalDialogIsUp()
		{
			OnUi(w =>
			{
				var clicked = new ArrayList();
				Bar file = w.Bar(new Bar { UIVisible = false }, "&File", Point.Empty, w.Item(new BarItem { Shortcut = Shortcut.CtrlO }, "Open", clicked));
				Bar menu = w.Bar(new MenuBar(), "Menu", Point.Empty, file);
				menu.Visible = true;
				w.Show();
				Action ctrlO = () => { Key(0x100, Keys.ControlKey); Press(Keys.O); Key(0x101, Keys.ControlKey); };
				// Starts at -1 so the assertion also fails when the timer never ticked.
				int popups = -1;
				using (var dialog = new Form())
				{
					var timer = new System.Windows.Forms.Timer { Interval = 50, Enabled = true };
					timer.Tick += delegate
					{
						// Disposed first so the handler runs once; it fires inside ShowDialog's
						// own message loop while the dialog is up.
						timer.Dispose();
						ctrlO();
						Click(ControlOf(menu, file));
						popups = WINAPI.TopLevels.OfType<PopupBarContainerControl>().Count(p => p.Visible);
						dialog.Close();
					};
					dialog.ShowDialog(w.Form);
				}
				// Neither the Ctrl+O shortcut nor the click on File may act while the dialog is
				// modal; the same shortcut works once it has closed.
				Assert.Equal(0, popups);
				Assert.Empty(clicked);
				ctrlO();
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
				// Binds by name; Print reads disabled until an idle pass, after which the bound
				// item is enabled.
				bind.Bind("Print");
				object sender = null;
				bind.Click += (s, e) => sender = s;
				Assert.True(print.Disabled);
				Application.RaiseIdle(EventArgs.Empty);
				Assert.False(print.Disabled);
				print.FireClick();
				// The sender of the bind's Click is the bound item, not the bind.
				Assert.Same(print, sender);
				var separator = w.Add(new BarItemCodeBind());
				// Built-in items and bars are reached by their reserved names as well.
				separator.Bind("__DefaultSeparator");
				Assert.IsType<Separator>(separator.BindedItem);
				var context = w.Add(new BarCodeBind());
				context.Bind("__BarContainerContext");
				Assert.True(context.BarItems.Count >= 3);
			});
		}

		[Fact]
		public void ACodeBindKeepsItsClicksWhileABarHasTheFocusFromItsOwner()
		{
			OnUi(w =>
			{
				var print = w.Item(new BarItem(), "Print", new ArrayList());
				w.Bar(new MenuBar(), "Menu", Point.Empty, print).Visible = true;
				var owner = new Panel();
				var box = new TextBox();
				owner.Controls.Add(box);
				w.Form.Controls.Add(owner);
				var bind = w.Add(new BarItemCodeBind());
				bind.Bind("Print");
				// The focus will sit in box inside owner; Alt then moves the input focus to the
				// menu bar, and after an idle pass the bind must still deliver the item's clicks.
				bind.BindingOwner = owner;
				object sender = null;
				bind.Click += (s, e) => sender = s;
				w.Show();
				box.Focus();
				Alt();
				Idle();
				print.FireClick();
				Assert.Same(print, sender);
			});
		}

		[Fact]
		public void ItemsAreRedrawnWhenTheyChange()
		{
			OnUi(w =>
			{
				var grid = w.Item(new BarCheckItem(), "Grid", new ArrayList());
				var bar = w.Bar(new ToolBar(), "View", Point.Empty, grid);
				bar.Visible = true;
				w.Show();
				int repaints = 0;
				ControlOf(bar, grid).Invalidated += (s, e) => repaints++;
				// Disabling, checking and hiding must each invalidate the item's control; the
				// label change must reach its Text.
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

		[Fact]
		public void BarsMoveByTheirGripToOtherRowsAndEdges()
		{
			OnUi(w =>
			{
				var edit = w.Bar(new ToolBar(), "Edit", Point.Empty, w.Item(new BarItem(), "Cut", new ArrayList()));
				var insert = w.Bar(new ToolBar(), "Insert", new Point(200, 0), w.Item(new BarItem(), "Image", new ArrayList()));
				edit.Visible = insert.Visible = true;
				w.Show();
				// Presses on the grip at a point in DragControl's client coordinates; later moves
				// are in the form's client coordinates.
				Mouse(insert.DragControl, 0x201, new Point(2, 5));
				// A point just below the top row makes a new row container directly under Edit's.
				Mouse(w.Form, 0x200, new Point(150, 35));
				Assert.NotSame(edit.BarControl.Parent, insert.BarControl.Parent);
				Assert.Equal(edit.BarControl.Parent.Bottom, insert.BarControl.Parent.Top);
				// The middle of the form is far from every edge, so the bar floats and
				// FloatingBounds follows its floating window.
				Mouse(w.Form, 0x200, new Point(150, 150));
				Assert.True(insert.Floating);
				Assert.Equal(insert.BarControl.Parent.Bounds, insert.FloatingBounds);
				// Near the left edge the bar docks left; release ends the drag and leaves no input
				// focus.
				Mouse(w.Form, 0x200, new Point(3, 150));
				Mouse(w.Form, 0x202, new Point(3, 150));
				Assert.Equal(DockStyle.Left, insert.BarControl.Parent.Dock);
				Assert.Null(w.Bars.InputFocus);
			});
		}

		[Fact]
		public void TheLeftEdgeZoneStartsPastEveryLeftContainer()
		{
			OnUi(w =>
			{
				// DockOrder 0 and 1 give the two left bars separate containers side by side.
				var left = Enumerable.Range(0, 2).Select(i => w.Bar(new ToolBar { DockStyle = DockStyle.Left, DockOrder = i }, "Left " + i, Point.Empty,
					w.Item(new BarItem(), "Cut " + i, new ArrayList()))).ToArray();
				var tools = w.Bar(new ToolBar { Floating = true, FloatingBounds = new Rectangle(300, 100, 0, 0) }, "Tools", Point.Empty, w.Item(new BarItem(), "Bold", new ArrayList()));
				foreach (var bar in left.Concat(new[] { tools }))
					bar.Visible = true;
				w.Show();
				// Right edge of the innermost left container; 20 pixels past it still floats, 4
				// pixels past it docks.
				int edge = left.Max(b => b.BarControl.Parent.Right);
				Assert.NotSame(left[0].BarControl.Parent, left[1].BarControl.Parent);
				Mouse(tools.DragControl, 0x201, new Point(5, 5));
				Mouse(w.Form, 0x200, new Point(edge + 20, 150));
				Assert.True(tools.Floating);
				Mouse(w.Form, 0x200, new Point(edge + 4, 150));
				Mouse(w.Form, 0x202, new Point(edge + 4, 150));
				Assert.Equal(DockStyle.Left, tools.BarControl.Parent.Dock);
				// A container resized outside the form, or inside another control, is laid out
				// without the form's window state.
				using (var panel = new Panel())
				{
					// A container resized inside a plain Panel with no form must lay itself out
					// without error.
					var box = new DockedBarContainerControl();
					box.Width = 50;
					panel.Controls.Add(box);
					box.Width = 60;
				}
			});
		}

		[Fact]
		public void FloatingBarsSizeCloseAndDockAgain()
		{
			OnUi(w =>
			{
				var tools = w.Bar(new ToolBar { Floating = true, FloatingBounds = new Rectangle(300, 200, 0, 0) }, "Tools", Point.Empty,
					Enumerable.Range(1, 6).Select(i => w.Item(new BarItem(), "Command " + i, new ArrayList())).ToArray());
				tools.Visible = true;
				w.Show();
				// FloatingBounds has zero size, so the floating window sizes itself to the six
				// items and keeps only the requested location.
				var box = (FloatingBarContainerControl)tools.BarControl.Parent;
				Assert.Equal(new Point(300, 200), box.Location);
				Assert.Equal("Tools", box.Caption);
				int height = box.Height;
				// Cursor on the right edge, then sizing from the right to half the width: the
				// items wrap into more rows, so the window grows taller.
				Cursor.Position = box.PointToScreen(new Point(box.Width - 1, 20));
				box.StartSizing(DockStyle.Right);
				Mouse(box, 0x200, new Point(box.Width / 2, 20));
				Mouse(box, 0x202, new Point(box.Width / 2, 20));
				Assert.True(box.Height > height);
				Assert.Equal(box.Bounds, tools.FloatingBounds);
				var close = Descendants(box).OfType<BarItemControl>().Single(c => c.BarItem.Name == "__CloseFloatingBar");
				Click(close);
				Assert.False(tools.Visible);
				tools.Visible = true;
				// The caption is taken as the close button's parent; OnDoubleClick is protected,
				// hence reflection, and a double-click docks the bar again.
				var caption = Descendants(tools.BarControl.Parent).OfType<BarItemControl>().Single(c => c.BarItem.Name == "__CloseFloatingBar").Parent;
				typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(caption, new object[] { EventArgs.Empty });
				Assert.False(tools.Floating);
				Assert.IsType<DockedBarContainerControl>(tools.BarControl.Parent);
			});
		}

		[Fact]
		public void TheChevronListsTheHiddenItems()
		{
			OnUi(w =>
			{
				// 200 pixels is too narrow for six commands, so some are hidden behind the
				// chevron.
				w.Form.Width = 200;
				var tools = w.Bar(new ToolBar(), "Tools", Point.Empty,
					Enumerable.Range(1, 6).Select(i => w.Item(new BarItem(), "Command " + i, new ArrayList())).ToArray());
				tools.Visible = true;
				w.Show();
				var chevron = tools.BarControl.Controls.OfType<BarCustomizeControl>().Single();
				Click(chevron);
				var labels = Labels(chevron.PopupBarControl);
				Assert.DoesNotContain("&Command 1", labels);
				// The chevron popup ends with the hidden commands in bar order, then
				// "&Customize...".
				Assert.Equal(new[] { "&Command 5", "&Command 6", "&Customize..." }, labels.Skip(labels.Length - 3));
				// Every listed command except Customize has its own control hidden on the bar.
				Assert.All(labels.Take(labels.Length - 1), l => Assert.False(ControlOf(tools, tools.BarItems.Cast<IBarItem>().First(i => i.Label == l)).Visible));
				// Clearing the input focus closes the chevron popup before the Window is disposed.
				w.Bars.InputFocus = null;
			});
		}

		[Fact]
		public void BarsServeAsContextMenus()
		{
			OnUi(w =>
			{
				var clicked = new ArrayList();
				var edit = w.Bar(new Bar { UIVisible = false }, "Edit", Point.Empty, w.Item(new BarItem(), "Cut", clicked), w.Item(new BarItem(), "Copy", clicked));
				var tools = w.Bar(new ToolBar(), "Tools", Point.Empty, w.Item(new BarItem(), "Bold", clicked));
				tools.Visible = true;
				var box = new TextBox();
				w.Form.Controls.Add(box);
				// Gives box a ContextMenu that shows the Edit bar as a popup.
				w.Bars.SetCoolContext(box, edit);
				Assert.Same(edit, w.Bars.GetCoolContext(box).Bar);
				w.Show();
				box.ContextMenu.Show(box, Point.Empty);
				Assert.Equal(new[] { "&Cut", "&Copy" }, Labels(LastPopup()));
				// No separator between them, so control 1 is Copy.
				Click(LastPopup().Controls[1]);
				Assert.Equal(new[] { "Copy" }, clicked.ToArray());
				// The docked bars' own context menu lists them; a click hides or shows one.
				var container = tools.BarControl.Parent;
				// The docked container's own context menu lists the bars; clicking Tools hides
				// that toolbar.
				container.ContextMenu.Show(container, Point.Empty);
				Click(LastPopup().Controls.OfType<BarItemControl>().First(c => c.BarItem.Label == "Tools"));
				Assert.False(tools.Visible);
			});
		}

		[Fact]
		public void MdiChildrenAreListedAndMergedWhenMaximized()
		{
			OnUi(w =>
			{
				w.Form.IsMdiContainer = true;
				// The built-in window-list bar is used as an item of the Window menu.
				var window = w.Bar(new Bar { UIVisible = false }, "Window", Point.Empty, (IBarItem)w.Bars.Bars["__DefaultWindowList"]);
				var menu = w.Bar(new MenuBar { Fixed = true }, "Menu", Point.Empty, window);
				menu.Visible = true;
				Form a = new Form { Text = "A", MdiParent = w.Form }, b = new Form { Text = "B", MdiParent = w.Form };
				a.Show();
				b.Show();
				w.Show();
				Click(ControlOf(menu, window));
				// Children are listed in order with numbered access keys; B was shown last, so it
				// is active and checked.
				Assert.Equal(new[] { "&1 A", "&2 B" }, Labels(LastPopup()));
				Assert.True(((IBarCheckItem)((BarItemControl)LastPopup().Controls[1]).BarItem).Checked);
				Click(LastPopup().Controls[0]);
				Assert.Same(a, w.Form.ActiveMdiChild);
				Idle();
				int height = w.Form.ClientSize.Height;
				// Maximizing merges into the existing menu row, so the client height stays the
				// same.
				a.WindowState = FormWindowState.Maximized;
				Idle();
				Assert.Equal(height, w.Form.ClientSize.Height);
				Assert.IsType<MDISysBar>(menu.BarItems[0]);
				// After the merge: system item at 0, Window at 1, then a right-align separator and
				// the minimize, restore and close items at 2 through 5.
				Assert.Equal(new[] { typeof(MergedRightAlignSeparator), typeof(MDIMinimizeBarItem), typeof(MDIRestoreBarItem), typeof(MDICloseBarItem) },
					menu.BarItems.Cast<object>().Skip(2).Select(i => i.GetType()));
				Assert.True(ControlOf(menu, menu.BarItems[5]).Right > w.Form.ClientSize.Width - 20);
				// Item 4 is restore; it ends the maximize and the menu goes back to Window alone.
				Click(ControlOf(menu, menu.BarItems[4]));
				Idle();
				Assert.Equal(FormWindowState.Normal, a.WindowState);
				Assert.Equal(new IBarItem[] { window }, menu.BarItems.Cast<IBarItem>());
			});
		}

		[Fact]
		public void SkinsSwitchAtRunTime()
		{
			OnUi(w =>
			{
				w.Bars.NormalImages.Images.Add(new Bitmap(16, 16));
				var list = (IBarItem)w.Bars.Bars["__DefaultWindowList"];
				var window = w.Bar(new Bar { UIVisible = false }, "Window", Point.Empty, list);
				var tools = w.Bar(new ToolBar(), "Tools", Point.Empty, w.Item(new BarItem { ImageIndex = 0 }, "Bold", new ArrayList()));
				tools.Visible = true;
				w.Show();
				// Skins[1] makes Win2K bar controls and Skins[0] WinXP ones; switching keeps the
				// same item objects and adds no image.
				w.Bars.Skin = w.Bars.Skins[1];
				Assert.StartsWith("Win2K", tools.BarControl.GetType().Name);
				w.Bars.Skin = w.Bars.Skins[0];
				Assert.StartsWith("WinXP", tools.BarControl.GetType().Name);
				Assert.Same(list, window.BarItems[0]);
				Assert.Single(w.Bars.NormalImages.Images);
			});
		}

		[Fact]
		public void TheWin2KSkinKeepsItsOwnColoursAfterASystemColourChange()
		{
			OnUi(w =>
			{
				// Reset rebuilds the skin's brushes; the horizontal grip's hatch must use the
				// skin's own front and back colours.
				Win2KSkin.Reset();
				var grip = (System.Drawing.Drawing2D.HatchBrush)Win2KSkin.Brushes.BarDragControlHorisontal;
				Assert.Equal(Win2KSkin.Colors.BarControlFront, grip.ForegroundColor);
				Assert.Equal(Win2KSkin.Colors.BarControlBack, grip.BackgroundColor);
			});
		}

		[Fact]
		public void ACombinedButtonClicksItsDefaultItemOnlyWhenReleasedOnIt()
		{
			OnUi(w =>
			{
				var clicked = new ArrayList();
				var cut = w.Item(new BarItem(), "Cut", clicked);
				var paste = w.Bar(new Bar { UIVisible = false, Combined = true }, "Paste", Point.Empty, w.Item(new BarItem(), "Text", clicked));
				var tools = w.Bar(new ToolBar(), "Tools", Point.Empty, paste, cut);
				tools.Visible = true;
				w.Show();
				// In each skin: pressed on the main part, then released on the next button of the bar.
				foreach (var skin in new[] { w.Bars.Skins[1], w.Bars.Skins[0] })
				{
					w.Bars.Skin = skin;
					clicked.Clear();
					// Pressed on the main part of Paste and released over Cut: no click.
					Mouse(ControlOf(tools, paste), 0x201, new Point(3, 5));
					Mouse(ControlOf(tools, cut), 0x202, new Point(3, 5));
					Assert.Empty(clicked);
					// Press and release both on Paste click its default item, Text.
					Mouse(ControlOf(tools, paste), 0x201, new Point(3, 5));
					Mouse(ControlOf(tools, paste), 0x202, new Point(3, 5));
					Assert.Equal(new[] { "Text" }, clicked.ToArray());
				}
			});
		}

		[Fact]
		public void CustomizingShowsBarsAndDropsCommandsOnThem()
		{
			OnUi(w =>
			{
				var cut = w.Item(new BarItem(), "Cut", new ArrayList());
				var paste = w.Item(new BarItem(), "Paste", new ArrayList());
				var tools = w.Bar(new ToolBar(), "Tools", Point.Empty, cut);
				tools.Visible = true;
				w.Show();
				var customize = w.Bars.BarItems["__DefaultCustomize"];
				// While customization is disabled, the Customize item leaves the dialog hidden.
				w.Bars.DisableCustomization = true;
				customize.FireClick();
				Assert.False(w.Bars.CustomizeForm.Visible);
				w.Bars.DisableCustomization = false;
				customize.FireClick();
				var form = w.Bars.CustomizeForm;
				Assert.True(w.Bars.InCustomizeMode);
				var bars = Descendants(form).OfType<CheckedListBox>().Single();
				// Unchecking Tools in the dialog's bar list hides that toolbar.
				bars.SetItemChecked(bars.Items.Cast<object>().Select(o => o.ToString()).ToList().IndexOf("Tools"), false);
				Assert.False(tools.Visible);
				tools.Visible = true;
				// A command dragged from the dialog's list is copied onto the bar, after the item it is dropped on.
				BarItemControl.dragDropItem = Descendants(form).OfType<BarItemControl>().Single(c => c.BarItem == paste);
				var target = tools.BarControl;
				// DragEventArgs takes screen coordinates; 2 pixels left of Cut's right edge drops
				// Paste just after Cut.
				var at = target.PointToScreen(new Point(ControlOf(tools, cut).Right - 2, 5));
				typeof(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic | BindingFlags.Instance)
					.Invoke(target, new object[] { new DragEventArgs(null, 0, at.X, at.Y, DragDropEffects.Copy, DragDropEffects.Copy) });
				Assert.Equal(new IBarItem[] { cut, paste }, tools.BarItems.Cast<IBarItem>());
				// The drop copies: Paste is still listed in the dialog.
				Assert.Contains(Descendants(form).OfType<BarItemControl>(), c => c.BarItem == paste);
				// The second check box drives ShowToolTips.
				var tips = Descendants(form).OfType<CheckBox>().ElementAt(1);
				tips.Checked = false;
				Assert.False(w.Bars.ShowToolTips);
				tips.Checked = true;
				form.Close();
				Assert.False(w.Bars.InCustomizeMode);
			});
		}

		[Fact]
		public void TheSkinSwitchesAfterTheCustomizeDialogIsClosed()
		{
			OnUi(w =>
			{
				w.Bars.NormalImages.Images.Add(new Bitmap(16, 16));
				var tools = w.Bar(new ToolBar(), "Tools", Point.Empty, w.Item(new BarItem { ImageIndex = 0 }, "Cut", new ArrayList()));
				tools.Visible = true;
				w.Show();
				// Opens and closes the dialog before both skin switches, which must still end on
				// WinXP controls.
				w.Bars.BarItems["__DefaultCustomize"].FireClick();
				w.Bars.CustomizeForm.Close();
				w.Bars.Skin = w.Bars.Skins[1];
				w.Bars.Skin = w.Bars.Skins[0];
				Assert.StartsWith("WinXP", tools.BarControl.GetType().Name);
			});
		}

		[Fact]
		public void TheLayoutComesBackFromTheRegistry()
		{
			OnUi(w =>
			{
				Bar tools = w.Bar(new ToolBar { DockStyle = DockStyle.Left }, "Tools", new Point(0, 40), w.Item(new BarItem(), "Cut", new ArrayList()));
				Bar more = w.Bar(new ToolBar { Floating = true, FloatingBounds = new Rectangle(300, 200, 0, 0) }, "More", Point.Empty, tools.BarItems[0]);
				tools.Visible = more.Visible = true;
				w.Show();
				// The private serializer runs on the shared default manager and writes the layout
				// to the registry.
				typeof(CoolBarsCore).GetMethod("SerializeToTheRegistry", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(CoolBarsCore.DefaultManager, null);
				// As in a new run, the bars and items made by code are gone before the restore.
				tools.Dispose();
				more.Dispose();
				((IDisposable)w.Bars.BarItems["Cut"]).Dispose();
				// Restore rebuilds the bars and the Cut item by name from the stored layout.
				w.Bars.Restore();
				// The stored value is deleted so it does not carry into later tests.
				Application.UserAppDataRegistry.DeleteValue("CoolBars");
				tools = (Bar)w.Bars.Bars["Tools"];
				more = (Bar)w.Bars.Bars["More"];
				// Restored bars go into parts so the Window disposes them.
				w.Add(tools);
				w.Add(more);
				Assert.Equal(DockStyle.Left, tools.BarControl.Parent.Dock);
				Assert.Equal(new Point(300, 200), more.BarControl.Parent.Location);
				Assert.Equal("&Cut", tools.BarItems[0].Label);
				var bind = w.Add(new BarItemCodeBind());
				bind.Bind("Cut");
				// Cut was on both bars before saving; binding "Cut" returns the one restored item
				// that More also holds.
				Assert.Same(more.BarItems[0], w.Add((BarItem)bind.BindedItem));
			});
		}

		[Fact]
		public void BarsDockedAtTheBottomEdgeStayInsideTheStatusBar()
		{
			OnUi(w =>
			{
				var status = new CoolStatusBar();
				w.Form.Controls.Add(status);
				var tools = w.Bar(new ToolBar { Floating = true, FloatingBounds = new Rectangle(300, 100, 0, 0) }, "Tools", Point.Empty, w.Item(new BarItem(), "Bold", new ArrayList()));
				tools.Visible = true;
				w.Show();
				Mouse(tools.DragControl, 0x201, new Point(5, 5));
				// 8 pixels above the status bar docks the bar at the bottom, directly above it.
				Mouse(w.Form, 0x200, new Point(100, status.Top - 8));
				Mouse(w.Form, 0x202, new Point(100, status.Top - 8));
				Assert.Equal(DockStyle.Bottom, tools.BarControl.Parent.Dock);
				Assert.Equal(status.Top, tools.BarControl.Parent.Bottom);
				Assert.Equal(w.Form.ClientSize.Height, status.Bottom);
			});
		}

		[Fact]
		public void ABarRestoredAtTheBottomEdgeComesBackAboveTheStatusBar()
		{
			OnUi(w =>
			{
				var status = new CoolStatusBar();
				w.Form.Controls.Add(status);
				w.Show();
				// As FormApp restores its toolbars: the places first, Visible last.
				var tools = w.Bar(new ToolBar { DockStyle = DockStyle.Bottom }, "Tools", Point.Empty, w.Item(new BarItem(), "Bold", new ArrayList()));
				tools.Visible = true;
				Assert.Equal(status.Top, tools.BarControl.Parent.Bottom);
			});
		}

		[Fact]
		public void ARowTooShortShrinksTheLessDominantBars()
		{
			OnUi(w =>
			{
				// Three bars at x 0, 200 and 400, each four commands wide.
				var bars = Enumerable.Range(0, 3).Select(b => w.Bar(new ToolBar(), "Bar " + b, new Point(200 * b, 0),
					Enumerable.Range(1, 4).Select(i => w.Item(new BarItem(), "Command " + b + i, new ArrayList())).ToArray())).ToArray();
				foreach (var bar in bars)
					bar.Visible = true;
				w.Show();
				// Moving the middle bar to x 150 overlaps its left neighbour; it keeps its full
				// width, and at least one neighbour collapses so all three fit in order on row 0.
				bars[1].DockPoint = new Point(150, 0);
				var controls = bars.Select(b => (BarControl)b.BarControl).ToArray();
				Assert.Equal(controls[1].MaxSize.Width, controls[1].Width);
				Assert.True(controls[0].IsCollapsed || controls[2].IsCollapsed);
				Assert.True(controls[0].Right <= controls[1].Left && controls[1].Right <= controls[2].Left);
				Assert.True(controls[2].Right <= controls[2].Parent.Width);
				Assert.All(controls, c => Assert.Equal(0, c.Top));
			});
		}

		[Fact]
		public void BarsHeldLowByTheirHostSettleTheirSize()
		{
			OnUi(w =>
			{
				var bars = new[] { DockStyle.Top, DockStyle.Left }.Select(d => w.Bar(new ToolBar { DockStyle = d }, d.ToString(), Point.Empty,
					w.Item(new BarItem(), "Cut" + d, new ArrayList()))).ToArray();
				foreach (var bar in bars)
					bar.Visible = true;
				w.Show();
				foreach (var bar in bars)
				{
					var c = (BarControl)bar.BarControl;
					// A 10-pixel host docked Left holds the bar lower than its content wants.
					var host = new Panel { Height = 10 };
					w.Form.Controls.Add(host);
					host.Controls.Add(c);
					c.Dock = DockStyle.Left;
					// An endless sizing loop would hold the one UI thread for good: the host lets go.
					int resizes = 0;
					// After 100 resizes the bar is undocked so a sizing loop ends; the test
					// expects between 1 and 10 resizes and a height of 10.
					c.SizeChanged += (s, e) => { if (++resizes == 100) c.Dock = DockStyle.None; };
					c.RefreshBar();
					Assert.InRange(resizes, 1, 10);
					Assert.Equal(10, c.Height);
				}
			});
		}

		[Fact]
		public void ASnapshotRestoresItemsAndPlaces()
		{
			OnUi(w =>
			{
				var separator = w.Bars.BarItems["__DefaultSeparator"];
				var clicked = new ArrayList();
				BarItem cut = w.Item(new BarItem(), "Cut", clicked), copy = w.Item(new BarItem(), "Copy", clicked);
				var more = w.Bar(new Bar { UIVisible = false }, "More", Point.Empty, w.Item(new BarItem(), "Paste", clicked));
				// The same separator item appears twice; More is a bar used as an item.
				var tools = w.Bar(new ToolBar(), "Tools", new Point(40, 0), cut, separator, copy, separator, more);
				// Never made visible; its floating place and 120-pixel width must survive the
				// restore.
				var hidden = w.Bar(new ToolBar { Floating = true, FloatingBounds = new Rectangle(300, 200, 120, 0) }, "Hidden", Point.Empty, cut);
				tools.Visible = true;
				w.Show();
				var snapshot = w.Bars.MakeSnapshot();
				// Each change below must be undone by RestoreFromSnapshot.
				tools.BarItems.RemoveAt(1);
				tools.DockStyle = DockStyle.Right;
				hidden.Floating = false;
				hidden.Visible = true;
				w.Bars.RestoreFromSnapshot(snapshot);
				Assert.Equal(new IBarItem[] { cut, separator, copy, separator, more }, tools.BarItems.Cast<IBarItem>());
				Assert.Equal(DockStyle.Top, tools.BarControl.Parent.Dock);
				Assert.Equal(new Point(40, 0), tools.BarControl.Location);
				Assert.False(hidden.Visible);
				Assert.True(hidden.Floating);
				Assert.Equal(new Rectangle(300, 200, 120, 0), hidden.FloatingBounds);
				Assert.Equal("&Paste", more.BarItems[0].Label);
			});
		}

		[Fact]
		public void BarPropertiesSetAgainMakeTheSameRows()
		{
			OnUi(w =>
			{
				Func<string, int, Bar> make = (name, x) => w.Bar(new ToolBar(), name, new Point(x, 0), w.Item(new BarItem(), name + "Item", new ArrayList()));
				Bar edit = make("Edit", 0), insert = make("Insert", 200);
				edit.Visible = insert.Visible = true;
				w.Show();
				Mouse(insert.DragControl, 0x201, new Point(2, 5));
				Mouse(w.Form, 0x200, new Point(150, 35));
				Mouse(w.Form, 0x202, new Point(150, 35));
				// Records each bar's dock style, point, order, bounds and row top after the drag.
				var saved = new[] { edit, insert }.Select(b => new { b.DockStyle, b.DockPoint, b.DockOrder, Bounds = b.BarControl.Bounds, Top = b.BarControl.Parent.Top }).ToArray();
				edit.Dispose();
				insert.Dispose();
				// As FormApp restores its toolbars: the places first, Visible last.
				var again = new[] { make("Edit2", 0), make("Insert2", 0) };
				for (int i = 0; i < 2; i++)
				{
					// Places first, Visible last, as the restore under test does; the rows and
					// positions must match those recorded.
					again[i].DockStyle = saved[i].DockStyle;
					again[i].DockPoint = saved[i].DockPoint;
					again[i].DockOrder = saved[i].DockOrder;
					again[i].Visible = true;
				}
				Application.DoEvents();
				Assert.Equal(saved.Select(s => s.Top), again.Select(b => b.BarControl.Parent.Top));
				Assert.Equal(saved.Select(s => s.Bounds.Location), again.Select(b => b.BarControl.Location));
			});
		}

		[Fact]
		public void TheMergeFollowsTheActiveMaximizedChild()
		{
			OnUi(w =>
			{
				w.Form.IsMdiContainer = true;
				var menu = w.Bar(new MenuBar { Fixed = true }, "Menu", Point.Empty, w.Bar(new Bar { UIVisible = false }, "File", Point.Empty));
				menu.Visible = true;
				Form a = new Form { Text = "A", MdiParent = w.Form }, b = new Form { Text = "B", MdiParent = w.Form };
				a.Show();
				b.Show();
				w.Show();
				Idle();
				// The merged system item takes the maximized child's Text as its label.
				b.WindowState = FormWindowState.Maximized;
				Idle();
				Assert.Equal("B", menu.BarItems[0].Label);
				// Activating A moves the merge to A, still with one system item.
				a.Activate();
				Idle();
				Assert.Equal("A", menu.BarItems[0].Label);
				Assert.Equal(1, menu.BarItems.Cast<IBarItem>().Count(i => i is MDISysBar));
				a.Close();
				Idle();
				// What is expected after A closes depends on whether B is left maximized: merged
				// with six items, or the menu back to File alone.
				Assert.Equal(b.WindowState == FormWindowState.Maximized ? "B" : "&File", menu.BarItems[0].Label);
				Assert.Equal(b.WindowState == FormWindowState.Maximized ? 6 : 1, menu.BarItems.Count);
			});
		}
	}
}
