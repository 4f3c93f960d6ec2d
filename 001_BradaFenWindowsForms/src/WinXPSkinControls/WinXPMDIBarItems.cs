/*
 * Draws the buttons that stand in for an MDI child's system menu, minimize, restore and close when
 * the child is maximized into the menu bar. Each control class picks its drawing core in
 * CreateCore, and the core reads size and image back through Impl. The system-menu core paints the
 * active MDI child's icon. The three buttons share WinXPMDIBarItem, which supplies the image and
 * only lets the UI chain be controlled while one of its mouse handlers is running.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPMDISysBar : WinXPMenuSubBarControl, IUIInfrastructureSupport
	{
		public WinXPMDISysBar(IBar bar) : base(bar)
		{
		}		

		protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore()
		{
			return new WinXPMDISysBarCore(this);
		}

		internal class WinXPMDISysBarCore : WinXPMenuSubBarControl.WinXPMenuSubBarControlCore
		{
			public WinXPMDISysBarCore(WinXPMDISysBar impl) : base(impl)
			{
			}

			protected Icon Image
			{
				// Looked up on each call, so the icon follows whichever MDI child of the bar
				// manager's main form is active at paint time.
				get{return Impl.BarManager.MainForm.ActiveMdiChild.Icon;}
			}

			public override Size MinimumSize
			{
				get
				{
					// Adds 2 pixels on each side of the small icon; a 16x16 small icon gives
					// 20x20.
					return SystemInformation.SmallIconSize + new Size(4, 4);
				}
			}
		
			public override void DrawContent(Graphics graphics)
			{
				Rectangle r = ClientRectangle;
				// Centres the icon in the client area: a 24-pixel-wide area with a 16-pixel icon
				// is shifted right by (24 - 16) / 2 = 4.
				r.Offset((r.Width - SystemInformation.SmallIconSize.Width) / 2, (r.Height - SystemInformation.SmallIconSize.Height) / 2);
				r.Size = SystemInformation.SmallIconSize;
				graphics.DrawIcon(Image, r);
			}
		}
	}
	
	internal abstract class WinXPMDIBarItem : WinXPBarItemControl, IUIInfrastructureSupport
	{
		/// <summary>
		/// Set to true only for the length of a mouse handler below and reset in its finally block,
		/// so CanControlUIChain is false at every other time.
		/// </summary>
		bool canControlUIChain = false;
		public WinXPMDIBarItem(IBarItem item) : base(item)
		{
		}		

		protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore()
		{
			return new WinXPMDIBarItemCore(this);
		}
		protected abstract Image Image
		{
			get; 
		}

		public override bool CanControlUIChain
		{
			get
			{
				return canControlUIChain;
			}
		}

		public override void OnMouseDown(Point p)
		{
			try
			{
				canControlUIChain = true;
				// Captures input on press so the release still reaches this button after the
				// pointer leaves it.
				InputCapture = true;
				base.OnMouseDown (p);
			}
			finally
			{
				canControlUIChain = false;
			}
		}
		
		public override void OnMouseEnter()
		{
			try
			{
				canControlUIChain = true;
				base.OnMouseEnter();
			}
			finally
			{
				canControlUIChain = false;
			}
		}

		public override void OnMouseMove(Point p)
		{
			try
			{
				canControlUIChain = true;
				base.OnMouseMove (p);
			}
			finally
			{
				canControlUIChain = false;
			}
		}

		public override void OnMouseUp(Point p)
		{
			try
			{
				canControlUIChain = true;
				base.OnMouseUp (p);
			}
			finally
			{
				canControlUIChain = false;
			}
		}

		internal class WinXPMDIBarItemCore : WinXPBarItemControl.WinXPBarItemControlCore
		{
			public WinXPMDIBarItemCore(WinXPBarItemControl impl) : base(impl)
			{
			}

			protected new WinXPMDIBarItem Impl
			{
				get
				{
					return (WinXPMDIBarItem)base.Impl;
				}
			}

			public override Size MinimumSize
			{
				get
				{
					// One extra pixel per axis leaves room for the offset of 1 that DrawContent
					// applies.
					return Impl.Image.Size + new Size(1, 1);
				}
			}
		
			public override void DrawContent(Graphics graphics)
			{
				Rectangle r = ClientRectangle;
				r.Offset(1, 1);
				r.Size = Impl.Image.Size;
				// While pressed with the pointer over it, the image is drawn with pure black
				// remapped to white.
				if(IsPressed && IsMouseOver)
				{
					ImageAttributes ia = new ImageAttributes();
					ColorMap cm = new ColorMap();
					cm.OldColor = Color.Black;
					cm.NewColor = Color.White;
					ia.SetRemapTable(new ColorMap[]{cm});
					graphics.DrawImage(Impl.Image, r, 0,0, r.Width, r.Height, GraphicsUnit.Pixel, ia);
					ia.Dispose();
				}
				else
					graphics.DrawImage(Impl.Image, r);
			}

			/// <summary>
			/// Outlines an image-sized rectangle with the cover pen, then fills the area inside it,
			/// shifted by 1 pixel, with FocusRectBrush.
			/// </summary>
			public override void DrawFocusRect(Graphics graphics)
			{
				Rectangle r = Impl.ClientRectangle;
				r.Size = Impl.Image.Size;

				graphics.DrawRectangle(WinXPSkin.Pens.BarItemFocusCoverBorder, r);
				r.Width -= 1;
				r.Height -= 1;
				r.X += 1;
				r.Y += 1;

				graphics.FillRectangle(FocusRectBrush, r);
			}
		}
	}

	internal class WinXPMDICloseBarItem : WinXPMDIBarItem
	{
		public WinXPMDICloseBarItem(IBarItem item) : base(item)
		{
		}

		protected override Image Image
		{
			get
			{
				return WinXPSkin.Images.MDIClose;
			}
		}
	}

	internal class WinXPMDIMinimizeBarItem : WinXPMDIBarItem
	{
		public WinXPMDIMinimizeBarItem(IBarItem item) : base(item)
		{
		}

		protected override Image Image
		{
			get
			{
				return WinXPSkin.Images.MDIMinimize;
			}
		}
	}

	internal class WinXPMDIRestoreBarItem : WinXPMDIBarItem
	{
		public WinXPMDIRestoreBarItem(IBarItem item) : base(item)
		{
		}

		protected override Image Image
		{
			get
			{
				return WinXPSkin.Images.MDIRestore;
			}
		}
	}
}
