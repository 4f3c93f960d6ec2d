/*
 * Predefined bar item whose click opens the manager's customize form centered over the main form.
 * Its fixed Guid and name give it the same identity every time it is constructed.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	public class CustomizeBarItem : BarItem
    {
        public static readonly Guid predefinedGuid = new Guid("F026C9A4-BB2B-45b7-85DD-EA8607D44646");

        protected internal CustomizeBarItem()
        {
            CoolBarsItem.Guid = predefinedGuid;
            Label = CoolBarsCore.GetString("Customize");
            Name = "__DefaultCustomize";
            Shortcut = Shortcut.AltF10;

            Click += new EventHandler(DoCustomize);
        }

        protected virtual void DoCustomize(object sender, EventArgs e)
        {
            // The disable flag is ignored in design mode, so customization can always be opened
            // from the designer.
            if (!InDesignMode && BarManager.DisableCustomization)
                return;

            Form customizeForm = BarManager.CustomizeForm;
            if (!customizeForm.IsHandleCreated)
                customizeForm.CreateControl();

            customizeForm.Owner = BarManager.MainForm;
            Point formLocation = customizeForm.Owner.DesktopLocation;
            // Centers the form on its owner. For example, an owner at (100,50) sized 800x600 and a
            // form sized 400x300 give an offset of (200,150) and a location of (300,200).
            formLocation.Offset((customizeForm.Owner.Width - customizeForm.Width) / 2,
                (customizeForm.Owner.Height - customizeForm.Height) / 2);
            customizeForm.DesktopLocation = formLocation;
            customizeForm.Visible = true;
        }

        /// <summary>
        /// Re-reads the label after the base restore on every step, so the localized text replaces
        /// whatever label the restore left.
        /// </summary>
        protected override void RestoreFromCoolBarsItemSnapshot(object _snapshot, SnapshotRestoreStep step)
        {
            base.RestoreFromCoolBarsItemSnapshot(_snapshot, step);
            Label = CoolBarsCore.GetString("Customize");
        }
	}
}
