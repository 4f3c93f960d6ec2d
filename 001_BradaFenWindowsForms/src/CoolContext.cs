using System;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// A bar used as a control's context menu; it keeps the bar's Guid so it can be found again.
	/// </summary>
	public class CoolContext
	{
		private IBar bar;
		private Guid guid;

		public CoolContext(IBar bar)
		{
			this.bar = bar;
			guid = bar == null ? Guid.Empty : bar.Guid;
		}

		public CoolContext(Guid guid)
		{
			this.guid = guid;
		}

		public IBar Bar
		{
			get
			{
				if(bar == null && guid != Guid.Empty)
					bar = (IBar)CoolBarsCore.DefaultManager.Bars.Find(guid);
				return bar;
			}
		}

		public Guid Guid
		{
			get { return guid; }
		}
	}

	/// <summary>
	/// The context menu set on a control for a CoolContext: it has no items of its own and shows
	/// the bar as a popup where the menu was asked for.
	/// </summary>
	internal class CoolContextBinder : ContextMenu
	{
		private CoolContext context;

		public CoolContextBinder(CoolContext context)
		{
			this.context = context;
		}

		public CoolContextBinder(IBar bar) : this(new CoolContext(bar))
		{
		}

		public CoolContext CoolContext
		{
			get { return context; }
		}

		protected override void OnPopup(EventArgs e)
		{
			base.OnPopup(e);
			Point p = CoolBarsCore.ContextPoint;
			if(p.X == -1 && p.Y == -1 || p.IsEmpty)
				p = Control.MousePosition;
			if(context.Bar != null)
				context.Bar.Popup(p);
		}
	}
}
