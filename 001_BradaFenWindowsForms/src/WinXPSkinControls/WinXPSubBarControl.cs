/*
 * Gives SubBarControl the WinXP look by passing painting, the focus frame, content, parent-resize
 * handling and minimum size to a core object. The base constructor calls the abstract CreateCore
 * to make the core. A subclass's override therefore runs before that subclass's own constructor
 * body and must not rely on its fields.
 */
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal abstract class WinXPSubBarControl : SubBarControl
	{
		protected abstract WinXPBarItemControl.WinXPBarItemControlCore CreateCore();
		private WinXPBarItemControl.WinXPBarItemControlCore core = null;

		public WinXPSubBarControl(IBar item) : base(item)
		{
			core = CreateCore();
		}

		protected virtual WinXPBarItemControl.WinXPBarItemControlCore Core
		{
			get
			{
				return core;
			}
		}

		protected override void OnPaint (System.Windows.Forms.PaintEventArgs e)
		{
			// The core paints before the base class does.
			Core.OnPaint(e);
			base.OnPaint (e);
		}

		protected override void DrawFocusRect(Graphics graphics)
		{
			Core.DrawFocusRect(graphics);
		}

		protected override void OnParentSizeChanged()
		{
			Core.OnParentSizeChanged();
		}

		protected override void DrawContent(Graphics graphics)
		{
			Core.DrawContent(graphics);
		}

		public override Size MinimumSize
		{
			get
			{
				return Core.MinimumSize;
			}
		}

		internal abstract class WinXPSubBarControlCore : WinXPBarItemControl.WinXPBarItemControlCore
		{
			public WinXPSubBarControlCore(SubBarControl impl) : base (impl) {}
			public new SubBarControl Impl	// this is hides old member, not overrides it.
			{
				get
				{
					return (SubBarControl)base.Impl;
				}
			}
		}
	}
}
