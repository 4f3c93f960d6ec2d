/*
 * Hosts bar controls along one edge of the main form and lays them out in rows across that edge.
 * The first bar added decides the docking side and the container's place among the form's
 * children; later bars are ordered by dock point and laid out. Size changes and DockPoint changes
 * also trigger layout, and a moved bar becomes the most dominant when space is short. A
 * BarContainerControlCore holds the bar list and caption.
 */
namespace BradaFen.Windows.Forms
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Collections;
	using System.Reflection;
	using BradaFen.Collections;

	[ToolboxItem(false)]
	internal partial class DockedBarContainerControl : System.Windows.Forms.Control, IBarContainer
	{
		BarContainerControlCore core;
		BarCodeBind context;
		/// <summary>
		/// One handler instance, added to each bar as it joins and removed when it leaves or events
		/// are released.
		/// </summary>
		PropertyChangedEventHandler OnBarPropertyChangedHandler;

		public DockedBarContainerControl()
		{
			core = new BarContainerControlCore(this);
			OnBarPropertyChangedHandler = new PropertyChangedEventHandler( OnBarPropertyChanged );
			core.CaptionChanged += new EventHandler(OnCoreCaptionChanged);
			this.HandleDestroyed += new EventHandler(OnHandleDestrouyed);

			context = new BarCodeBind(BarContainerContext.predefinedGuid);
			CoolBarsCore.DefaultManager.SetCoolContext(this, context);
		}

		public IBarContainer IBarContainer { get { return this;}}

		private void OnHandleDestrouyed(object sender, EventArgs e)
		{
			ReleaseEvents();
		}

		private void ReleaseEvents()
		{
			foreach(BarControl barControl in core.Bars)
			{
				barControl.Bar.PropertyChanged -= OnBarPropertyChangedHandler;
			}
			core.ReleaseEvents();
		}

		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
				if(context != null)
				{
					context.Dispose();
					// Nulled so a repeated Dispose skips it.
					context = null;
				}

				ReleaseEvents();
			}
			base.Dispose( disposing );
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded (e);
			BarControl barControl = e.Control as BarControl;
			if(barControl == null)
				return;

			IBar bar = barControl.Bar;
			// While Dock is still None, the arriving bar sets the side and places the container
			// instead of being ordered and laid out.
			if(Dock == DockStyle.None)
			{
				Dock = bar.DockStyle;
				this.Visible = true;
				if(this.Parent == null)
				{
					// Looked up before this container joins the form, where it would find itself.
					Control dockBefore = bar.DockBefore;
					Control dockAfter = bar.DockAfter;
					this.Parent = BarManager.MainForm;

					// WinForms docks children from the highest index down, so a higher index puts
					// this container nearer the edge than the controls in front of it.
					int orderIndex = 0;
					if(dockBefore != null)
					{
						// One past DockBefore's index, so this container is docked before that
						// control.
						orderIndex = Parent.Controls.GetChildIndex(dockBefore);
						orderIndex ++;
					}
					else
					{
						if(dockAfter!= null)
						{
							orderIndex = Parent.Controls.GetChildIndex(dockAfter);
						}
						// A top or bottom container goes behind every left- or right-docked
						// control so it spans the full width; e.g. side controls at indexes 1 and
						// 3 give 4.
						if(Dock == DockStyle.Top || Dock == DockStyle.Bottom)
						{
							for(int i = 0; i < Parent.Controls.Count; i++)
								if(Parent.Controls[i].Dock == DockStyle.Left ||Parent.Controls[i].Dock == DockStyle.Right)
									orderIndex = Math.Max(orderIndex, i + 1);
						}
						else
						{
							// A side container goes in front of the top and bottom controls,
							// clamped to 0; e.g. DockAfter at 3 and a top control at 2 give 1.
							for(int i = Parent.Controls.Count - 1; i >= 0; i--)
								if(Parent.Controls[i].Dock == DockStyle.Top || Parent.Controls[i].Dock == DockStyle.Bottom)
									orderIndex = Math.Min(orderIndex, i - 1);
							if(orderIndex < 0)
								orderIndex = 0;
						}
					}
					Parent.Controls.SetChildIndex(this, orderIndex);
				}
			}
			else
			{

				UpdateBarOrder(barControl);

				((IBarContainer)this).LayoutBars();
			}

			bar.PropertyChanged += OnBarPropertyChangedHandler;
		}

		private void UpdateBarOrder(BarControl barControl)
		{
			int order = 0;
			//位置で追い出す
			if(Dock == DockStyle.Top || Dock == DockStyle.Bottom)
			{
				// Relies on the other bars already being in position order: it stops at the first
				// one at or past the moved bar's DockPoint and takes the index after the last one
				// before it.
				foreach(Control c in Controls)
				{
					BarControl otherBarControl = c as BarControl;
					if(otherBarControl == null)
						continue;
					if(otherBarControl == barControl)
						continue;
					if(otherBarControl.Location.X >= barControl.Bar.DockPoint.X)
						break;
					order = Controls.GetChildIndex(otherBarControl) + 1;
				}
			}
			else
			{
				foreach(Control c in Controls)
				{
					BarControl otherBarControl = c as BarControl;
					if(otherBarControl == null)
						continue;
					if(otherBarControl == barControl)
						continue;
					if(otherBarControl.Location.Y >= barControl.Bar.DockPoint.Y)
						break;
					order = Controls.GetChildIndex(otherBarControl) + 1;
				}
			}

			// Taking the bar out shifts later indexes down; e.g. bars A, B, C at 0, 1, 2 with A's
			// DockPoint between B and C give order 2, then 1.
			if(Controls.GetChildIndex(barControl) < order)
				order --;

			if(order < 0)
				order = 0;

			Controls.SetChildIndex(barControl, order);
		}

		protected override void OnControlRemoved(ControlEventArgs e)
		{
			base.OnControlRemoved (e);
			BarControl barControl = e.Control as BarControl;
			if(barControl == null)
				return;
			IBar bar = barControl.Bar;
			bar.PropertyChanged -= OnBarPropertyChangedHandler;
			// The container keeps its size when the last bar leaves.
			if(BarControls.Count != 0)
			{
				((IBarContainer)this).LayoutBars();
			}
		}

		protected virtual void OnBarPropertyChanged(object sender, PropertyInfo propertyInfo)
		{
			if(propertyInfo.Name == "DockPoint")
			{
				IBar bar = sender as IBar;

				// The moved bar is found through its drag control's parent, then made dominant so
				// it gives up length last.
				UpdateBarOrder(bar.DragControl.Parent as BarControl);
				UpdateLayoutDomination(bar);

				((IBarContainer)this).LayoutBars();
			}
		}

		/// <summary>
		/// Gives the dominant bar a rank one above the highest LayoutDomination among the bars,
		/// e.g. ranks 0, 2 and 3 make it 4; null resets every rank to 0.
		/// </summary>
		public void UpdateLayoutDomination(IBar dominant)
		{
			//余剰があれば整理する。
			if(dominant == null)
			{
				foreach(BarControl barControl in core.Bars)
				{
					barControl.Bar.LayoutDomination = 0;
				}
				return;
			}
			int min = 0;
			int max = 0;
			foreach(BarControl barControl in core.Bars)
			{
				if(barControl.Bar.LayoutDomination > 0)
				{
					min = Math.Min(barControl.Bar.LayoutDomination, min);
					max = Math.Max(barControl.Bar.LayoutDomination, max);
				}
			}
			if(min > 1)
			{
				min --;
				foreach(BarControl barControl in core.Bars)
				{
					if(barControl.Bar.LayoutDomination > 0)
						barControl.Bar.LayoutDomination -= min;
				}
				max -= min;
				min = 1;
			}
			else
				max++;
			dominant.LayoutDomination = max;
		}

		public IBarManager BarManager
		{
			get
			{
				return core.BarManager;
			}
			set
			{
				core.BarManager = value;
			}
		}

		public Control Control
		{
			get
			{
				return this;
			}
		}

		Control IBarContainer.Parent
		{
			get
			{
				return base.Parent;
			}

			set
			{
				// Setting the same parent again is a no-op; moving a container that already has a
				// parent throws.
				if(base.Parent == value)
					return;
				if(base.Parent != null)
					throw new Exception("IBarContainer.Parent property reassignment is not supported yet.");
				base.Parent = value;
			}
		}

		public IList BarControls
		{
			get
			{
				return core.Bars;
			}
		}

		public string Caption
		{
			get
			{
				return core.Caption;
			}
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged (e);

			// No layout while the hosting form is minimized; a later size change lays the bars out
			// again.
			if(Parent is Form && ((Form)Parent).WindowState == FormWindowState.Minimized)
				return;
			((IBarContainer)this).LayoutBars();
		}

		private bool inLayoutBars = false;

		/// <summary>
		/// Lays the bars out in rows (columns on the left and right edges). A bar joins the row its
		/// DockPoint lies in, keeps its place among the controls (see UpdateBarOrder) and starts at
		/// its DockPoint when there is room; a fixed bar takes a row of its own and the full length.
		/// Bars that do not fit give up length, the least dominant first, down to their minimum.
		/// The container takes the thickness of its rows.
		/// </summary>
		void IBarContainer.LayoutBars()
		{
			// The flag stops re-entry when setting Height or Width below raises OnSizeChanged.
			if(inLayoutBars || Parent == null)
				return;
			inLayoutBars = true;
			try
			{
				bool horizontal = Dock != DockStyle.Left && Dock != DockStyle.Right;
				int length = horizontal ? Width - NonBarItemsSize.Width : Height - NonBarItemsTopMargin - NonBarItemsBottomMargin;
				ArrayList bars = new ArrayList(), sorted = new ArrayList();
				foreach(Control control in Controls)
				{
					BarControl bar = control as BarControl;
					if(bar == null)
						continue;
					bars.Add(bar);
					int i = sorted.Count;
					// Insertion sort by DockPoint's across coordinate; ties keep child order, and
					// bars keeps child order for placing within rows.
					while(i > 0 && Across(((BarControl)sorted[i - 1]).Bar.DockPoint, horizontal) > Across(bar.Bar.DockPoint, horizontal))
						i--;
					sorted.Insert(i, bar);
				}
				// A bar lying past the current row's thickness, or a fixed bar, starts a new row.
				Hashtable rowOf = new Hashtable();
				int rows = 0, rowTop = 0, rowThickness = 0;
				bool rowFixed = false;
				foreach(BarControl bar in sorted)
				{
					// E.g. on a top edge, bars at DockPoint.Y 0, 5 and 30, each 25 high: the first
					// two share row 0, the third starts row 1 at 25. Thickness here comes from
					// MaxSize.
					if(rows == 0 || rowFixed || bar.Bar.Fixed || Across(bar.Bar.DockPoint, horizontal) >= rowTop + rowThickness)
					{
						rowTop += rowThickness;
						rowThickness = 0;
						rows++;
					}
					rowFixed = bar.Bar.Fixed;
					rowThickness = Math.Max(rowThickness, Across(bar.MaxSize, horizontal));
					rowOf[bar] = rows - 1;
				}
				int across = 0;
				for(int row = 0; row < rows; row++)
				{
					ArrayList rowBars = new ArrayList();
					foreach(BarControl bar in bars)
						if((int)rowOf[bar] == row)
							rowBars.Add(bar);
					across += LayoutRow(rowBars, across, length, horizontal) + BarsSeparatorHeight;
				}
				// Only the side across the edge is applied; with no bars it falls back to
				// EmptyBarsBounds.
				Size size = bars.Count == 0 ? EmptyBarsBounds : new Size(across - BarsSeparatorHeight + NonBarItemsSize.Width, across - BarsSeparatorHeight + NonBarItemsTopMargin + NonBarItemsBottomMargin);
				if(horizontal)
					Height = size.Height;
				else
					Width = size.Width;
			}
			finally
			{
				inLayoutBars = false;
			}
		}

		/// <summary>
		/// Along follows the edge and Across goes away from it: X and Width on a horizontal edge, Y
		/// and Height on a vertical one.
		/// </summary>
		private static int Along(Point p, bool horizontal) { return horizontal ? p.X : p.Y; }
		private static int Across(Point p, bool horizontal) { return horizontal ? p.Y : p.X; }
		private static int Along(Size s, bool horizontal) { return horizontal ? s.Width : s.Height; }
		private static int Across(Size s, bool horizontal) { return horizontal ? s.Height : s.Width; }

		/// <summary>Places the bars of one row and returns the row's thickness.</summary>
		private int LayoutRow(ArrayList bars, int across, int length, bool horizontal)
		{
			int count = bars.Count, total = 0;
			int[] size = new int[count], pos = new int[count], order = new int[count], domination = new int[count];
			for(int k = 0; k < count; k++)
			{
				BarControl bar = (BarControl)bars[k];
				size[k] = bar.Bar.Fixed ? length : Along(bar.MaxSize, horizontal);
				total += size[k];
				order[k] = k;
				domination[k] = bar.Bar.LayoutDomination;
			}
			// Sorts the indexes by LayoutDomination, so the least dominant bars give up length
			// first.
			Array.Sort(domination, order);
			foreach(int k in order)
			{
				if(total <= length)
					break;
				BarControl bar = (BarControl)bars[k];
				// Gives only the remaining overflow, never going below MinSize or 10; e.g. length
				// 300, sizes 200 and 150 at ranks 0 and 5: the first shrinks to 150. With every
				// bar at its minimum the row still overflows.
				int give = Math.Min(total - length, size[k] - Math.Max(Along(bar.MinSize, horizontal), horizontal ? MinimumBarWidth : MinimumBarHeight));
				if(give > 0)
				{
					size[k] -= give;
					total -= give;
				}
			}
			int cursor = 0;
			for(int k = 0; k < count; k++)
			{
				// Each bar starts at its DockPoint but after the previous bar's end.
				pos[k] = Math.Max(cursor, Along(((BarControl)bars[k]).Bar.DockPoint, horizontal));
				cursor = pos[k] + size[k];
			}
			// Pulls bars back so each ends by the next one's start and the last within length; the
			// final pass stops overlap and negative starts. E.g. length 300, two 100-long bars at
			// DockPoints 50 and 250 end at 50 and 200.
			for(int k = count - 1, limit = length; k >= 0; limit = pos[k--])
				pos[k] = Math.Min(pos[k], limit - size[k]);
			int thickness = 0;
			cursor = 0;
			for(int k = 0; k < count; k++)
			{
				BarControl bar = (BarControl)bars[k];
				pos[k] = Math.Max(pos[k], cursor);
				cursor = pos[k] + size[k];
				int depth = Across(bar.MaxSize, horizontal);
				bar.Bounds = horizontal ? new Rectangle(NonBarItemsLeftMargin + pos[k], NonBarItemsTopMargin + across, size[k], depth)
					: new Rectangle(NonBarItemsLeftMargin + across, NonBarItemsTopMargin + pos[k], depth, size[k]);
				bar.LayoutItems();
				// Measured after LayoutItems, so the row takes the bars' final sizes.
				thickness = Math.Max(thickness, Across(bar.Size, horizontal));
			}
			return thickness;
		}

		private int BarsSeparatorWidth{get{return 0;}}
		private int BarsSeparatorHeight{get{return 0;}}
		private int NonBarItemsTopMargin{get{return 0;}}
		private int NonBarItemsLeftMargin{get{return 0;}}
		private int NonBarItemsRightMargin{get{return 0;}}
		private int NonBarItemsBottomMargin{get{return 0;}}

		private Size EmptyBarsBounds{get{return new Size(100, 30);}}
		private int MinimumBarWidth{get{return 10;}}
		private int MinimumBarHeight{get{return 10;}}

		//Bar以外が占有しているサイズ。
		private Size NonBarItemsSize
		{
			get
			{
				return new Size(NonBarItemsRightMargin + NonBarItemsLeftMargin, NonBarItemsTopMargin + NonBarItemsBottomMargin + (core.Bars.Count - 1)* BarsSeparatorWidth);
			}
		}
		#region Caption

		private EventHandler captionChangedHandler = null;

		public event System.EventHandler CaptionChanged
		{
			add
			{
				captionChangedHandler += value;
			}
			remove
			{
				captionChangedHandler -= value;
			}
		}

		private void OnCoreCaptionChanged(object sender, EventArgs e)
		{
			// Relays the core's caption changes with this control as the sender.
			if(captionChangedHandler != null)
				captionChangedHandler(this, e);
		}


		#endregion Caption
	}
}
