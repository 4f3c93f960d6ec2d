/*
 * Serializable holder that captures the manager's state once, at construction. The manager must
 * implement ICoolBarsSerializable and return a CoolBarsItemSnapshot, otherwise the casts throw.
 */
using System;

namespace BradaFen.Windows.Forms
{
	[Serializable]
	internal class CoolBarsSnapshot
	{
		public CoolBarsSnapshot(IBarManager manager)
		{
			barManagerSnapshot = (CoolBarsItemSnapshot)((ICoolBarsSerializable)manager).MakeSnapshot();
		}

		CoolBarsItemSnapshot barManagerSnapshot;
		public CoolBarsItemSnapshot BarManagerSnapshot
		{
			get { return barManagerSnapshot; }
		}
	}
}
