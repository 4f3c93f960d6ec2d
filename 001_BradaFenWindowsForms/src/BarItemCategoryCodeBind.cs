using System.Windows.Forms;
using System.ComponentModel;


namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// IBarItemCategory codebind class
	/// </summary>
	public class BarItemCategoryCodeBind: BarItemCodeBind, IBarItemCategory
	{
		#region Constructors & Destructors

		/// <summary>
		/// Create an instance of the class
		/// </summary>
		public BarItemCategoryCodeBind()		
		{
		}
		#endregion

		#region IBarItemCategory wrappered properties

		/// <summary>
		/// Binded item
		/// </summary>
		[Browsable(false)]
		public new IBarItemCategory BindedItem
		{
			// Typed view of the bound item. The cast throws if the bound item is not an
			// IBarItemCategory.
			get{return (IBarItemCategory)base.BindedItem;}		
		}

		/// <summary>
		/// Returns collection of all items in current category
		/// </summary>
		[Browsable(false)]		
		public IBarItemCollection BarItems
		{
			get{return BindedItem.BarItems;}
		}

		/// <summary>
		/// Gets or sets Shortcut
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override Shortcut Shortcut
		{
			// These overrides only forward to the base class. They exist to change designer
			// attributes: Browsable(false) hides the property from the property grid for
			// categories.
			get{return base.Shortcut;}
			set{base.Shortcut = value;}
		}

		/// <summary>
		/// Gets or sets Disabled
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override bool Disabled
		{
			// Hidden from the designer, but still serialized because of the Visible serialization
			// attribute.
			get{return base.Disabled;}
			set{base.Disabled = value;}
		}

		/// <summary>
		/// Gets or sets value indicates if binded control always displays text
		/// in toolbar
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override bool AlwaysShowText
		{
			get{return base.AlwaysShowText;}
			set{base.AlwaysShowText = value;}
		}

		/// <summary>
		/// Gets or sets wheter the item is customizable.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public override bool Customizable
		{
			get{return base.Customizable;}
			set{base.Customizable = value;}
		}

		/// <summary>
		/// Gets or sets index of visible image (both large and normal)
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override int ImageIndex
		{
			// Hidden like the other overrides. Reads and writes still go straight to the bound
			// item.
			get{return base.ImageIndex;}
			set{base.ImageIndex = value;}
		}			
		#endregion
	}
}
