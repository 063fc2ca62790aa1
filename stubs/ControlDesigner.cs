// Stand-in for System.Web.UI.Design.ControlDesigner (System.Design), whose constructor Mono
// leaves unimplemented: only what CalendarDesigner uses, so its design-time HTML can be made here.
using System.ComponentModel;

namespace System.Web.UI.Design
{
	public class ControlDesigner
	{
		public virtual void Initialize(IComponent component)
		{
		}

		public virtual string GetDesignTimeHtml()
		{
			return "";
		}
	}
}
