/*
 * Pairs a form with a background and foreground colour, which default to the system window colour
 * and black. Equality and hashing look only at the form, so two settings for the same form compare
 * equal whatever their colours.
 */
using System;
using System .Collections ;
using System .Windows.Forms ;
using System.Drawing ;
using C1 .Win .C1FlexGrid ;
using C1 .Win .C1FlexGrid .Util ;
using System .Runtime .CompilerServices ;
using System .Runtime .InteropServices ;
using WaterCost .Ixtator;
using WaterCost.Ixtator.Struct;


namespace WaterCost.Ixtator
{
	/// <summary>
	///窗体颜色设置
	/// </summary>
	public class FormAndSetting
	{
		public FormAndSetting( BaseForm fm )
		{
			this.form = fm ;
		}

		public FormAndSetting( FormAndSetting setting )
		{
			this.form = setting.form ;
			this.BackColor = setting.BackColor ;
			this.ForeColor = setting.ForeColor ;
		}

		public override bool Equals(object obj)
		{
			if( obj == null ) return false ;
			if( this.form == null ) return  false ;
			if( !(obj is FormAndSetting) ) return false ;
			// Colours are ignored here, matching GetHashCode, which also hashes only the form.
			return ((FormAndSetting)obj).form.Equals( this.form ) ;
		}

		public override int GetHashCode()
		{
			// A missing form hashes to 0, and Equals returns false in that case.
			return this.form == null ? 0 : this.form.GetHashCode ();
		}

		public BaseForm form ;
		public Color BackColor = SystemColors.Window ;
		public Color ForeColor = Color.Black ;
	}

	public class NamedCellStyle
	{
		private Hashtable	_CellStyles = new Hashtable();
		public CellStyle	CellStyle;
	}
}
