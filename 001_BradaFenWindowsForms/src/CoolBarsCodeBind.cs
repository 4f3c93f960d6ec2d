/*
 * Concrete component over CoolBarsCodeBindBase that adds no behavior and only passes the optional
 * container to the base constructor.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	public class CoolBarsCodeBind: CoolBarsCodeBindBase
	{
		public CoolBarsCodeBind()
		{
		}

		public CoolBarsCodeBind(IContainer container) : base(container)
		{
		}
	}
}
