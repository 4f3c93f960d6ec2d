/*
 * A WinForms StatusBar that meets the IBarContainer contract without hosting bars: it reports the
 * default manager, an empty caption and an empty list, and its layout members do nothing.
 */
using System;
using System.Windows.Forms;
using System.Collections;

namespace BradaFen.Windows.Forms
{
	public class CoolStatusBar : StatusBar, IBarContainer
	{
		public IBarManager BarManager
		{
			get
			{
				return CoolBarsCore.DefaultManager;
			}
			// Assignments are ignored; the getter always returns the default manager.
			set
			{
			}
		}

		public Control Control
		{
			get
			{
				return this;
			}
		}

		System.Windows.Forms.Control IBarContainer.Parent
		{
			get
			{
				return base.Parent;
			}
			set
			{
				base.Parent = value;
			}
		}

		public string Caption
		{
			get
			{
				return "";
			}
		}

		private IList dummyList = null;

		public IList BarControls
		{
			get
			{
				// Created on first read and then reused.
				if(dummyList == null)
					dummyList = CreateDummyList();
				return dummyList;
			}
		}

		private IList CreateDummyList()
		{
			return new ArrayList();
		}

		public void LayoutBars()
		{
			//さすがにバーコンテナにはできないから、何もしない。

		}

		public void UpdateLayoutDomination(IBar dominant)
		{
		}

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

		public CoolStatusBar()
		{
		}

	}
}
