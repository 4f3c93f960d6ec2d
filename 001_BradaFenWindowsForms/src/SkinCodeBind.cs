using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// ISkin codebind class
	/// </summary>
	public class SkinCodeBind: CoolBarsItemCodeBind
	{
		#region Constructors & Destructors

		/// <summary>
		/// Create an instance of the class
		/// </summary>
		public SkinCodeBind()		
		{
		}
		#endregion
	}
}
