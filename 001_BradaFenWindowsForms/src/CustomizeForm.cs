using System;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// The customize dialog, one per manager. The bars are in customize mode while it shows; closing
	/// it hides it.
	/// </summary>
	internal class CustomizeForm : Form
	{
		private static CustomizeForm defaultForm = null;
		private IBarManager manager;

		public static Form GetDefaultForm(IBarManager manager)
		{
			if(defaultForm == null || defaultForm.IsDisposed)
				defaultForm = new CustomizeForm(manager);
			return defaultForm;
		}

		private CustomizeForm(IBarManager manager)
		{
			this.manager = manager;
			Text = CoolBarsCore.GetString("Customize");
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			ClientSize = new Size(320, 240);
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged(e);
			CoolBarsCore.SetCustomizeMode(Visible);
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

		/// <summary>The bar listing the commands to drag onto bars.</summary>
		internal class CommandsBar : Bar
		{
			protected override object MakeCoolBarsItemSnapshot()
			{
				return null;
			}
		}
	}
}
