/*
 * Draws the MDI controls shown on a menu bar when a child form is maximized: a bar that paints the
 * active child's icon, and an abstract bar item that paints a fixed image with pressed and raised
 * frames. Three concrete items supply the minimize, restore and close images. The abstract item
 * turns on CanControlUIChain only while one of its mouse handlers runs its base handler, so the
 * base code sees the flag as true only during mouse input.
 */
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
	internal class Win2KMDISysBar : Win2KMenuSubBarControl, IUIInfrastructureSupport
	{
		public Win2KMDISysBar(IBar bar) : base(bar)
		{
		}

		protected override Win2KBarItemControl.Win2KBarItemControlCore CreateCore()
		{
			return new Win2KMDISysBarCore (this);
		}

		#region Win2KMDISysBarCore
		internal class Win2KMDISysBarCore : Win2KMenuSubBarControlCore
		{
			public Win2KMDISysBarCore(Win2KMDISysBar impl) : base(impl)
			{
			}

			/// <summary>
			/// Read from the main form's active MDI child at every access, so the icon follows
			/// whichever child is active when painting happens.
			/// </summary>
			protected Icon Image
			{
				get
				{
					return Impl.BarManager.MainForm.ActiveMdiChild.Icon;
				}
			}

			public override Size MinimumSize
			{
				get
				{
					// With a 16x16 small icon this gives 20x20, leaving a 2-pixel margin on each
					// side.
					return SystemInformation.SmallIconSize + new Size(4, 4);
				}
			}

			public override void DrawContent(System.Drawing.Graphics graphics)
			{
				// Centres a small-icon-sized square in the client area: a 20x20 client with a
				// 16x16 icon is offset by (2, 2).
				Rectangle icon_rectangle = ClientRectangle;
				//move it
				icon_rectangle.Offset(
					(icon_rectangle.Width - SystemInformation.SmallIconSize.Width)/2,
					(icon_rectangle.Height - SystemInformation.SmallIconSize.Height)/2);

				icon_rectangle.Size = SystemInformation.SmallIconSize;
				graphics.DrawIcon (Image, icon_rectangle);
			}
		}
		#endregion
	}

	internal abstract class Win2KMDIBarItem : Win2KBarItemControl, IUIInfrastructureSupport
	{
		public Win2KMDIBarItem(IBarItem item) : base(item)
		{
		}

		protected override Win2KBarItemControlCore CreateCore()
		{
			return new Win2KMDIBarItemCore(this);
		}

		protected abstract Image Image{get;}

		/// <summary>
		/// Kept false except inside the mouse handlers below; the finally blocks reset it even if
		/// the base handler throws.
		/// </summary>
		private bool canControlUIChain = false;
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
				this.canControlUIChain = true;
				// Mouse down also captures input, so later mouse events keep coming to this item.
				InputCapture = true;
				base.OnMouseDown (p);
			}
			finally
			{
				this.canControlUIChain = false;
			}
		}

		public override void OnMouseEnter()
		{
			try
			{
				this.canControlUIChain = true;
				base.OnMouseEnter ();
			}
			finally
			{
				this.canControlUIChain = false;
			}
		}

		public override void OnMouseMove(Point p)
		{
			try
			{
				this.canControlUIChain = true;
				base.OnMouseMove (p);
			}
			finally
			{
				this.canControlUIChain = false;
			}
		}

		public override void OnMouseUp(Point p)
		{
			try
			{
				this.canControlUIChain = true;
				base.OnMouseUp (p);
			}
			finally
			{
				this.canControlUIChain = false;
			}
		}

		internal class Win2KMDIBarItemCore : Win2KBarItemControlCore
		{
			public Win2KMDIBarItemCore(Win2KBarItemControl impl) : base (impl)
			{
			}

			protected Win2KMDIBarItem Impl
			{
				get
				{
					return (Win2KMDIBarItem)base.Impl;
				}
			}

			public override Size MinimumSize
			{
				get
				{
					// The image plus a 2-pixel border on each side; DrawContent places the image
					// at (2, 2) to match.
					return Impl.Image.Size + new Size (4, 4);
				}
			}

			public override void DrawContent(Graphics graphics)
			{
				Rectangle img_rectangle = ClientRectangle;
				img_rectangle.Offset (2, 2);
				img_rectangle.Size = Impl.Image.Size;
				// Shifts the image by one pixel while it is held down under the cursor, so it
				// looks pushed in.
				if(this.IsPressed && this.IsMouseOver)
					img_rectangle.Offset (1, 1);
				graphics.DrawImage (Impl.Image, img_rectangle);
			}

			public override void DrawFocusRect(Graphics graphics)
			{
				// The frame spans the image plus 3 pixels, so a 16x16 image gets a 19x19 frame
				// from the client origin.
				Rectangle r = new Rectangle(Point.Empty, Impl.Image.Size);
				r.Size += new Size(3, 3);
				// Pressed with ReflectPressed draws a sunken frame only while the cursor is over
				// the item, and no frame otherwise; any other state draws a raised frame.
				if (this.ReflectPressed && IsPressed)
				{
					if (IsMouseOver)
						Win2KSkin.DrawRect3DRect(graphics, r, SystemPens.ControlDark, SystemPens.ControlLightLight);
				}
				else
					Win2KSkin.DrawRect3DRect(graphics, r, SystemPens.ControlLightLight, SystemPens.ControlDark);
			}
		}
	}

	internal class Win2KMDIMinimizeBarItem : Win2KMDIBarItem
	{
		public Win2KMDIMinimizeBarItem (IBarItem item) : base (item)
		{
		}

		protected override Image Image
		{
			get
			{
				return Win2KSkin.Images.MDIMinimize;
			}
		}
	}
	internal class Win2KMDIRestoreBarItem : Win2KMDIBarItem
	{
		public Win2KMDIRestoreBarItem (IBarItem item) : base (item)
		{
		}

		protected override Image Image
		{
			get
			{
				return Win2KSkin.Images.MDIRestore;
			}
		}
	}
	internal class Win2KMDICloseBarItem : Win2KMDIBarItem
	{
		public Win2KMDICloseBarItem (IBarItem item) : base (item)
		{
		}

		protected override Image Image
		{
			get
			{
				return Win2KSkin.Images.MDIClose;
			}
		}
	}
}
