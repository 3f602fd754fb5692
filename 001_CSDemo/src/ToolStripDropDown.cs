/*
 * A ToolStripDropDown subclass, hidden from designers, whose CreateParams adds one extra window
 * style bit to the base style.
 */
using System.ComponentModel;
using System.Windows.Forms;
namespace CSDemo
{
	///<summary>
	///隐藏ToolStripDropDown的类
	///</summary>
	[DesignTimeVisible(false)]
	public class ToolStripDropDown: System.Windows.Forms.ToolStripDropDown
	{
		protected override System.Windows.Forms.CreateParams CreateParams
		{
			get
			{
				System.Windows.Forms.CreateParams Params = base.CreateParams;
				Params.ExStyle |= 0x02000000;
				return Params;
			}
		}
	}
}
