/*
 * Provides an ASP.NET date/time picker control and the preview shown for it in the designer.
 * Calendar keeps its settings and current value in ViewState, writes raw HTML in Render and reads
 * the posted value back in LoadPostData, so the field name Render posts under must match what
 * LoadPostData reads. In Date and All modes it emits separate year, month and day text boxes (plus
 * hour and minute in All mode), a hidden field holding the whole value, and a client script and
 * stylesheet loaded from CalendarResource. In Time mode it emits an hour select and a minute
 * select instead. CalendarDesigner draws a plain text box and icon.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;

namespace AspWebControl
{
    /// <summary>
    /// The designer attribute ties this control to CalendarDesigner below for its design-time
    /// preview.
    /// </summary>
    [ToolboxData("<{0}:Calendar runat=server></{0}:Calendar>")]
    [DefaultProperty("Text"), 
     DesignerAttribute(typeof(AspWebControl.CalendarDesigner))]
	public class Calendar : System.Web.UI.Control, IPostBackDataHandler
	{
        private string text;
        /// <summary>
        /// Used only as the span width in All mode and written into the style without a unit; being
        /// public and static, a change affects every instance.
        /// </summary>
        public static string _DATETIMEPICKER_WIDTH = "156";

        /// <summary>
        /// 日历控件的分类
        /// </summary>
        public enum DatePickerMode
		{
			/// <summary>
			/// 日期类型
			/// </summary>
			Date=1,
			/// <summary>
			/// 时间类型
			/// </summary>
			Time=2,
			/// <summary>
			/// 组合类型
			/// </summary>
			All=3
		}

		[
		Bindable(true),
        DefaultValue(""),
        Category("Appearance")
		]
        public string Text
        {
            // Kept in a plain field rather than ViewState, so it does not survive a postback.
            get { return this.text; }
            set { this.text = value; }
        }

		
		/// <summary>
		/// 当控件的提交数据发生变化时触发该事件
		/// </summary>
        public virtual void RaisePostDataChangedEvent()
        {
            
        }

        /// <summary>
        /// 加载控件的页面数据
        /// </summary>
        /// <param name="postDataKey">控件的键</param>
        /// <param name="values">提交控件所属窗体的数据</param>
        /// <returns>始终返回false</returns>
        public virtual bool LoadPostData(string postDataKey, NameValueCollection values)
        {
            // Returns false even when the posted value differs, so RaisePostDataChangedEvent is
            // never requested; a missing field yields null, which the Value getter then sees as
            // unset. In Time mode a chosen hour is joined with the minute select's ":mm" (":00"
            // when blank), so the value parses as a time.
            string pPostedValue = values[this.UniqueID];
            string pMinute = values[this.UniqueID + "_Minute"];
            // Example: hour "14" with minute ":05" gives "14:05", and hour "9" with a blank minute
            // gives "9:00"; a blank hour leaves the value empty, so Render shows blank parts.
            if (this.CalendarMode == DatePickerMode.Time && pPostedValue != null && pPostedValue != "")
                pPostedValue += (pMinute == null || pMinute == "") ? ":00" : pMinute;
            this.Value = pPostedValue;
			return false;
        }

        /// <summary>
        /// 在该方法中进行控件的初始化工作
        /// </summary>
        protected override void CreateChildControls()
		{
			// The keyed registration means several calendars on one page add the stylesheet link
			// only once.
			Page.RegisterClientScriptBlock("CalendarCss","<link rel=\"stylesheet\" type=\"text/css\" href=\""+this.CalendarResource+"Calendar.css\">");
		}
		

		/// <summary>
		/// 在该方法中进行控件的重绘制
		/// </summary>
		/// <param name="output">编写HTML文件的字符串</param>
		protected override void Render(HtmlTextWriter output)
        {
			System.Text.StringBuilder	sb		= new System.Text.StringBuilder();
			DatePickerMode				pMode	=	this.CalendarMode;
			string						year	=	"";
			string						month	=	"";
			string						day		=	"";
			string						hour	=	"";
			string						minute	=	"";
			// The Value getter falls back to today's date when nothing is stored, so the parts are
			// usually filled; only an explicitly empty value leaves them blank.
			if(this.Value!="")
			{
			try
			{
				// A value that DateTime.Parse rejects falls into the catch and renders empty parts
				// instead of throwing. A time-only value such as "14:05" parses onto today's date,
				// giving hour "14" and minute "5".
				DateTime pTime = DateTime.Parse(this.Value);
				// The parts are unpadded, so March gives "3"; the Time-mode selects compare
				// against equally unpadded numbers.
				year	=	pTime.Year.ToString();
				month	=	pTime.Month.ToString();
				day		=	pTime.Day.ToString();
				hour	=	pTime.Hour.ToString();
				minute	=	pTime.Minute.ToString();
			}
			catch
			{
				year	=	"";
				month	=	"";
				day		=	"";
				hour	=	"";
				minute	=	"";
			}
			}
			string			Id = "";
			// The modes are tested as bits. All (3) contains both Date (1) and Time (2), so All
			// takes this branch and also adds the hour and minute boxes. Time alone falls to the
			// else branch.
			if ((pMode&DatePickerMode.Date)==DatePickerMode.Date)
			{
				Id = this.UniqueID+"DateTimePicker";
				// Because of the key, the path variables, the script include and the shared
				// iFrmCalendar frame appear once per page, however many calendars the page holds.
				Page.RegisterStartupScript("DatePickerScript", 
					"<script language=\"javascript\">var _DatePickerCssPath='"+CalendarResource+"Calendar.css';\n" +
					"var _DatePickerImagePath='"+CalendarResource+"';</script>\n" +
					"<script language=\"javascript\" src=\""+CalendarResource+"Calendar.js\"></script>" +
					"<IFRAME id=iFrmCalendar name=iFrmCalendar style='display:none'></IFRAME>");

				sb.Append("<span class=DPFrame id=\""+Id+"\" style=\"");
				if ((pMode & DatePickerMode.Time) == DatePickerMode.Time) sb.Append("width:"+_DATETIMEPICKER_WIDTH+";");
				// This produces either ";" or "; display:none;" after any width.
				sb.Append((this.Display ? "" : " display:none") + ";");
				sb.Append("\">\n");
				sb.Append("<input" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "_year\" name=\"" + this.UniqueID + "_year\" class=DPYear type=text value=\"" + year + "\" size=4 maxlength=4 onfocus=\"return dp_focus('year');\"  onkeypress=\"return KeyFilter('number');\" onkeydown=\"return dp_keyDown('year');\" onchange=\"dp_change();\" onblur=\"dp_blur();\">\n");
				sb.Append("<span class='DPSpan'>-</span>");
				sb.Append("<input" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "_month\" name=\"" + this.UniqueID + "_month\" class=DPMonth type=text value=\"" + month + "\" size=2 maxlength=2 onfocus=\"return dp_focus('month');\"  onkeypress=\"return KeyFilter('number');\" onkeydown=\"return dp_keyDown('month');\" onchange=\"dp_change();\" onblur=\"dp_blur();\">\n");
				sb.Append("<span class='DPSpan'>-</span>");
				sb.Append("<input" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "_day\" name=\"" + this.UniqueID + "_day\" class=DPDay type=text value=\"" + day + "\" size=2 maxlength=2 onfocus=\"return dp_focus('day');\"  onkeypress=\"return KeyFilter('number');\" onkeydown=\"return dp_keyDown('day');\" onchange=\"dp_change();\" onblur=\"dp_blur();\">\n");
				if((pMode & DatePickerMode.Time) == DatePickerMode.Time)
				{
					sb.Append("<span class='DPSpan'> </span>");
					sb.Append("<input" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "_hour\" name=\"" + this.UniqueID + "_hour\" class=DPMonth type=text value=\"" + hour + "\" size=2 maxlength=2 onfocus=\"return dp_focus('hour');\"  onkeypress=\"return KeyFilter('number');\" onkeydown=\"return dp_keyDown('hour');\" onchange=\"dp_change();\" onblur=\"dp_blur();\">\n");
					sb.Append("<span class='DPSpan'>:</span>");
					sb.Append("<input" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "_minute\" name=\"" + this.UniqueID + "_minute\" class=DPMonth type=text value=\"" + minute + "\" size=2 maxlength=2 onfocus=\"return dp_focus('minute');\"  onkeypress=\"return KeyFilter('number');\" onkeydown=\"return dp_keyDown('minute');\" onchange=\"dp_change();\" onblur=\"dp_blur();\">\n");
				}
				sb.Append("<span class=DPSep></span>\n");
				sb.Append("<img" + (this.ReadOnly ? " disabled" : "") + " class=\"DPimg\" src=\"" + CalendarResource + "Calendar.gif\" onclick=\"GetCalendar(this,'" + this.ClientID + "'); return false;\" title=\"点击选择日期\">\n");
				// LoadPostData reads back only this hidden field, named exactly UniqueID. The part
				// boxes post under suffixed names that nothing here reads. Naming this field
				// UniqueID is also how the page routes the posted data to this control.
				sb.Append("<input type=hidden value=\""+HttpUtility.HtmlEncode(this.Value)+"\" id=\"" + this.UniqueID + "\" name=\"" + this.UniqueID + "\">\n</span>\n");
			}
			else  if((pMode & DatePickerMode.Time)==DatePickerMode.Time)
			{
				sb.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\"");
				sb.Append(" style=\"" + (this.Display ? "" : "display:none") + ";");
				sb.Append("\">");
				// In Time mode the hour select itself posts under UniqueID and the minute select
				// under its own suffixed name; LoadPostData joins the two.
				sb.Append("<tr><td><select" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "\" name=\"" + this.UniqueID + "\" style=\"width:50px;\">");
				// Index -1 adds a blank first option so an empty value has something to show; the
				// hours 0 to 23 follow.
				for (int i = -1; i < 24; i++)
					if (i == -1)
						sb.Append("<option value=\"\">&nbsp;</option>");
					else
					{
						sb.Append("<option value=\"" + i + "\"");
						// This compares against the unpadded hour string, so "9" selects option 9.
						if (hour == i.ToString()) sb.Append(" selected");
						sb.Append(">" + i + "</option>");
					}
				sb.Append("</select>&nbsp;");
				sb.Append("<select" + (this.ReadOnly ? " disabled" : "") + " id=\"" + this.UniqueID + "_Minute\" name=\"" + this.UniqueID + "_Minute\" style=\"width:50px;\">");
				for (int i = -1; i < 12; i++)
					if (i == -1)
						sb.Append("<option value=\"\">&nbsp;</option>");
					else
					{
						// There are twelve steps of five minutes. For example, i=1 gives t=5, with
						// label and value ":05", selected when the parsed minute is "5". A minute
						// that is not a multiple of five, such as 7, selects nothing, so the
						// browser shows the blank first option.
						int t=i*5;
						string text = (t<10)? "0"+t.ToString() : t.ToString();
						sb.Append("<option value=\":" + text + "\"");
						if (minute == t.ToString()) sb.Append(" selected");
						sb.Append(">:" + text + "</option>");
					}
				sb.Append("</select>");
				sb.Append("</td></tr></table>");
			}
			output.Write(sb.ToString());
        }
		
        #region 控件属性

		/// <summary>
		/// 设置或获取引用的资源(图片,样式表文件,及Javascript脚本文件)的路径
		/// </summary>
		[
		Category("Calendar"),
		Browsable(true),
		Description("设置或获取日历控件引用的资源(图片,样式表文件,及Javascript脚本文件)的路径,以反斜杠结束")
		]
		public string CalendarResource
		{
			get
			{
				// This falls back to a relative folder. The value is prefixed directly onto file
				// names, so it must end with a separator: "CalendarResource/" + "Calendar.css"
				// gives "CalendarResource/Calendar.css".
				if(ViewState["CalendarResource"] != null)
					return ViewState["CalendarResource"].ToString();
				else
					return "CalendarResource/";
			}
			set
			{
				ViewState["CalendarResource"]=value;
			}
		}

		/// <summary>
		/// 设置或获取日历控件的值
		/// </summary>
		[
		Category("Calendar"),
		Browsable(true),
		Description("设置或获取日历控件的值")
		]
		public string Value
		{
			get
			{
				// With nothing stored, this returns today's date as year-month-day without zero
				// padding, so an unset control renders, and appears in the designer, as today.
				if(ViewState["VALUE"] != null)
					return ViewState["VALUE"].ToString();
				else
					return (DateTime.Now.Year +"-"+DateTime.Now.Month+"-"+DateTime.Now.Day);
			}
			set
			{
				ViewState["VALUE"]=value;
			}
		}
        
		/// <summary>
		/// 设置或获取日历控件的显示样式
		/// </summary>
		[
		Category("Calendar"),
		Browsable(true),
		Description("设置或获取日历控件的显示样式")
		]
		public DatePickerMode CalendarMode
		{
			get
			{
				// Defaults to Date. The stored value is the boxed enum and is cast straight back.
				if (ViewState["CalendarMode"]==null) return DatePickerMode.Date; else return (DatePickerMode)ViewState["CalendarMode"];
			}
			set 
			{
				ViewState["CalendarMode"]=value;
			}
		}
			
		/// <summary>
		/// 设置或获取日历控件是否显示
		/// </summary>
		[
		Category("Calendar"),
		Browsable(true),
		Description("设置或获取日历控件是否显示")
		]
		public bool Display
		{
			get
			{
				// Stored as a bool and read back through its text form; defaults to shown.
				if (ViewState["_Display"]!=null) return bool.Parse(ViewState["_Display"].ToString()); else return true;
			}
			set 
			{
				ViewState["_Display"]=value;
			}
		}
		
		/// <summary>
		/// 设置或获取日历控件的只读属性
		/// </summary>
		[
		Category("Calendar"),
		Browsable(true),
		Description("设置或获取日历控件的只读属性")
		]
		public bool ReadOnly
		{
			get
			{
				// Defaults to editable. When true, Render adds "disabled" to every visible field
				// and the icon, but not to the hidden value field.
				if (ViewState["ReadOnly"]!=null) return bool.Parse(ViewState["ReadOnly"].ToString()); else return false;
			}
			set 
			{
				ViewState["ReadOnly"]=value;
			}
		}
		#endregion
	}

	public class CalendarDesigner : ControlDesigner
	{
		/// <summary>
		/// Set in Initialize, and GetDesignTimeHtml reads it, so the preview needs Initialize to
		/// have run first.
		/// </summary>
		Calendar _Calendar;

		/// <summary>
		/// 构造函数
		/// </summary>
		public CalendarDesigner()
		{
		}

		/// <summary>
		/// 初始化
		/// </summary>
		/// <param name="component">组件</param>
		public override void Initialize(IComponent component)
		{
			// The cast throws if this designer is attached to anything other than a Calendar.
			_Calendar = (Calendar)component;
			base.Initialize(component);
		}

		/// <summary>
		/// 获取设计时的HTML
		/// </summary>
		/// <returns>返回设计时呈现的HTML字符串</returns>
		public override string GetDesignTimeHtml()
		{
			System.IO.StringWriter sw = new System.IO.StringWriter();
			System.Web.UI.HtmlTextWriter writer=new HtmlTextWriter(sw);

			// Builds a fixed preview whatever CalendarMode is: a 100-pixel text box showing Value,
			// followed by the icon from CalendarResource. Neither the client script nor the
			// stylesheet is loaded here.
			Table _Table = new Table();

			_Table.CellPadding = 0;
			_Table.CellSpacing = 0;

			TableRow _TableRow = new TableRow();


			TableCell _TableCell = new TableCell();
			

			TextBox _TextBox = new TextBox();
			_TextBox.Width = new Unit(100);
			_TextBox.Text = _Calendar.Value;
			_TableCell.Controls.Add(_TextBox);
			
			Image _Image= new Image();
			_Image.ImageUrl = _Calendar.CalendarResource+"Calendar.gif";
			_Image.ImageAlign = ImageAlign.Top;
			_Image.BorderWidth = new Unit(0);
			_TableCell.Controls.Add(_Image);

			_TableCell.Wrap = false;
	
			_TableRow.Cells.Add(_TableCell);	
			_Table.Rows.Add(_TableRow);
			// Rendering into the StringWriter collects the markup that is returned below.
			_Table.RenderControl(writer);
			
			return sw.ToString();
		}
	}
}
