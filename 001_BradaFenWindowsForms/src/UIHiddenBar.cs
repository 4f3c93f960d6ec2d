/*
 * A bar that sets UIVisible to false right after the base pre-initialization step.
 */
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms {
	public class UIHiddenBar : Bar {

		protected override void PreCoreInit() {
			base.PreCoreInit();
			this.UIVisible = false;
		}
		
	}
}
