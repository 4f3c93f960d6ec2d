/*
 * A bar that takes BarManager.DefaultMenuBarBehavior as its behavior once the base Bar setup has
 * run.
 */
using System.Windows.Forms;

namespace BradaFen.Windows.Forms {
    public class MenuBar : Bar {
        
        //--------------------------------------------------------------------------
        public MenuBar() : base() {
            Behavior = BarManager.DefaultMenuBarBehavior;
        }
    }
}
