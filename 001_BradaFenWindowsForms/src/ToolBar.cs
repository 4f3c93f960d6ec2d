/*
 * A bar that takes BarManager.DefaultToolBarBehavior as its behavior once the base Bar setup has
 * run.
 */
using System.Windows.Forms;

namespace BradaFen.Windows.Forms {
    public class ToolBar : Bar {
        
        //--------------------------------------------------------------------------
        public ToolBar() : base() {
            Behavior = BarManager.DefaultToolBarBehavior;
        }

    }
   
}
