/*
 * A fixed-size dialog that displays a single bound item on a temporary bar built around a new
 * UIHiddenBar. The constructor subscribes to the binding's BindingDisposed event, wraps the bound
 * item in a DummyBar, and has the wrapped prototype create the bar control. It then parents that
 * control into panelHolder, sets the title and sizes the form. LayoutControls runs again whenever
 * the bar control resizes. Dispose unhooks the binding handler and disposes the DummyBar, which in
 * turn disposes its prototype.
 */
namespace BradaFen.Windows.Forms
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	internal class ContextEditor : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label;
		private System.Windows.Forms.Panel panelHolder;

		/// <summary>
		/// When the bound item's binding goes away the dialog closes itself; Dispose then removes
		/// this handler from the binding.
		/// </summary>
		private void OnBindingDisposed(object sender, System.EventArgs e)
		{
			Dispose();
		}

		#region Private Declarations
		private System.ComponentModel.Container components = null;
		private BarCodeBind bar = null;
		private BarControl barControl = null;
		private DummyBar dummyBar = null;
		private System.EventHandler bindingDisposedHandler = null;
		#endregion

		public ContextEditor (BarCodeBind bar)
		{
			InitializeComponent();
			this.bar = bar;
			// The delegate is stored in a field so Dispose can unsubscribe the exact same
			// instance.
			this.bar.BindingDisposed += this.bindingDisposedHandler = new System.EventHandler (this.OnBindingDisposed);

			dummyBar = new DummyBar (bar);
			barControl = (BarControl)((Bar)dummyBar.Prototype).CreateControlEx (dummyBar);
			barControl.Parent = this.panelHolder;
			barControl.Location = new System.Drawing.Point (2, 2);
			barControl.LayoutItems ();

			// The title falls back from Label to Name to an empty string; for example, a null
			// Label and the Name "File" give "File : " followed by the BarHolder text.
			Text = (bar.Label == null ? (bar.Name == null ? "" : bar.Name) : bar.Label) + " : " + CoolBarsCore.GetString ("BarHolder");

			barControl.Visible = true;
			LayoutControls ();

			barControl.SizeChanged += new EventHandler (this.OnBarSizeChanged);
		}

		private void OnBarSizeChanged (object sender, EventArgs e)
		{
			LayoutControls ();
		}

		private void LayoutControls ()
		{
			// The target client height is the bar height, plus 6 for the panel border, plus the
			// label height, plus 20 of spacing; a bar of 24 and a label of 32 give 82.
			int h = 
				barControl.Height + 6 + 
				label.Height + 
				16 + 4;

			if ((ClientRectangle.Height) != h)
			{
				// Adjusting Height by the difference keeps the caption and border size; a client
				// height of 87 against a target of 82 shrinks the form by 5.
				Height -= ClientRectangle.Height - h;
				panelHolder.Height = barControl.Height + 6;
				label.Top = panelHolder.Bottom + 4;
			}
		}

		/// <summary>
		/// This constructor leaves bar null, so OnMove returns at once and no layout pass runs.
		/// </summary>
		public ContextEditor ()
		{
			InitializeComponent();
		}

		protected override void Dispose (bool disposing)
		{
			if (disposing)
			{
				if (bindingDisposedHandler != null && bar != null)
				{
					bar.BindingDisposed -= bindingDisposedHandler;
					bindingDisposedHandler = null;
				}
				if (dummyBar != null)
				{
					dummyBar.Dispose ();
					dummyBar = null;
				}
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent ()
		{
			this.label = new System.Windows.Forms.Label ();
			this.panelHolder = new System.Windows.Forms.Panel ();
			this.SuspendLayout ();

			this.label.Location = new System.Drawing.Point (8, 48);
			this.label.Size = new System.Drawing.Size (240, 32);
			this.label.TabIndex = 1;
			this.label.Text = CoolBarsCore.GetString ("MSG1");

			this.panelHolder.BackColor = System.Drawing.SystemColors.Window;
			this.panelHolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panelHolder.Location = new System.Drawing.Point (8, 8);
			this.panelHolder.Size = new System.Drawing.Size (240, 32);
			this.panelHolder.TabIndex = 2;

			this.AutoScaleBaseSize = new System.Drawing.Size (5, 13);
			this.ClientSize = new System.Drawing.Size (258, 87);

			this.Controls.AddRange (new System.Windows.Forms.Control[]
				{this.panelHolder,
				this.label});

			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;

			this.HelpButton = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;

			this.Text = CoolBarsCore.GetString ("BarHolder");
			this.Move += new EventHandler(this.OnMove);

			this.ResumeLayout (false);
		}

		#region Private Methods
		private void OnMove(object sender, EventArgs e)
		{
			if (bar == null)
				return;

			// InputFocus is cleared and then reassigned the same handler each time the dialog
			// moves.
			IInputHandler prev = bar.BarManager.InputFocus;
			bar.BarManager.InputFocus = null;
			bar.BarManager.InputFocus = prev;
		}
		#endregion

		#region Nested class DummyBar

		private class DummyBar : MutantBar
		{
			public DummyBar (BarCodeBind item) : base (new UIHiddenBar ())
			{
				// The wrapper bar cannot be moved, uses the default menu-bar behavior, and holds
				// only the bound item.
				this.Prototype.Moveable = false;
				this.Prototype.Behavior = BarManager.DefaultMenuBarBehavior;
				this.BarItems.Add (item.BindedItem);
			}

			public override bool Customizable
			{
				// Customizable always reports false, and the setter ignores any value.
				get{ return false; }
				set
				{
				}
			}

			protected override void Dispose (bool disposing)
			{
				if (disposing)
				{
					((Component)Prototype).Dispose ();
				}
				base.Dispose (disposing);
			}
		}


		#endregion Nested class DummyBar
	}

}
