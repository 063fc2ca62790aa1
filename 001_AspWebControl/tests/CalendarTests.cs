/*
 * Builds Calendar controls with various property settings, renders each through Render into a
 * fresh Page, and checks the markup by substring or by Box, which reads a sub-input's value by id
 * suffix. Post-back is simulated by calling LoadPostData with a NameValueCollection, then
 * rendering again to see the stored state. The last test writes the rendered markup and
 * Calendar.js into a temporary HTML file, drives it in headless Chromium and reads the outcome
 * back from a data-result attribute in the dumped DOM.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Web.UI;
using Xunit;

namespace AspWebControl.Tests
{
	public class CalendarTests
	{
		// Renders the control inside a page, as the page's own rendering does.
		static string Render(Calendar calendar)
		{
			var page = new Page();
			// The fixed ID "Cal" is what every assertion relies on: the hidden field or select
			// gets id and name "Cal", and the sub-boxes get "Cal_" plus a part name.
			calendar.ID = "Cal";
			// Adding the control to a Page sets calendar.Page, which the resource test later reads
			// for its ClientScript.
			page.Controls.Add(calendar);
			var writer = new StringWriter();
			calendar.RenderControl(new HtmlTextWriter(writer));
			return writer.ToString();
		}

		static string Box(string html, string part)
		{
			// [^>]* keeps the match inside one tag, so id must come before value there; e.g.
			// id="Cal_year" … value="2026" yields "2026", and a missing box such as hour in date
			// mode yields null.
			var found = System.Text.RegularExpressions.Regex.Match(html, "id=\"Cal_" + part + "\"[^>]*value=\"([^\"]*)\"");
			return found.Success ? found.Groups[1].Value : null;
		}

		[Fact]
		public void DateModeRendersBoxesFromValue()
		{
			var html = Render(new Calendar { Value = "2026-09-01" });
			// Month and day come out without leading zeros: "09" and "01" render as "9" and "1".
			Assert.Equal(new[] { "2026", "9", "1" }, new[] { Box(html, "year"), Box(html, "month"), Box(html, "day") });
			Assert.Null(Box(html, "hour"));
			Assert.Contains("<input type=hidden value=\"2026-09-01\" id=\"Cal\" name=\"Cal\">", html);
			Assert.DoesNotContain("width:", html);

			// With no Value the boxes are filled from today's date.
			html = Render(new Calendar());
			Assert.Equal(DateTime.Now.Year.ToString(), Box(html, "year"));
			Assert.Equal(DateTime.Now.Day.ToString(), Box(html, "day"));

			html = Render(new Calendar { Value = "no date" });
			// An unparsable Value leaves all three boxes empty instead of falling back to today.
			Assert.Equal(new[] { "", "", "" }, new[] { Box(html, "year"), Box(html, "month"), Box(html, "day") });
		}

		[Fact]
		public void AllModeAddsTimeBoxesAndWidensFrame()
		{
			var html = Render(new Calendar { CalendarMode = Calendar.DatePickerMode.All, Value = "2026-09-01 08:05" });
			// Time parts also lose leading zeros: "08:05" gives hour "8" and minute "5".
			Assert.Equal(new[] { "2026", "8", "5" }, new[] { Box(html, "year"), Box(html, "hour"), Box(html, "minute") });
			Assert.Contains("width:" + Calendar._DATETIMEPICKER_WIDTH + ";", html);
		}

		[Fact]
		public void TimeModeSelectsStoredHourAndFiveMinuteStep()
		{
			var html = Render(new Calendar { CalendarMode = Calendar.DatePickerMode.Time, Value = "2026-09-01 09:35" });
			Assert.Contains("<select id=\"Cal\" name=\"Cal\"", html);
			Assert.Contains("<option value=\"9\" selected>9</option>", html);
			// Minute options carry a leading colon in both value and text, in five-minute steps.
			Assert.Contains("<option value=\":35\" selected>:35</option>", html);
			Assert.DoesNotContain("Cal_year", html);
		}

		[Fact]
		public void DisplayReadOnlyAndResourceChangeTheMarkup()
		{
			Assert.Contains("display:none", Render(new Calendar { Display = false }));
			Assert.Contains("display:none", Render(new Calendar { Display = false, CalendarMode = Calendar.DatePickerMode.Time }));

			var html = Render(new Calendar { ReadOnly = true, CalendarMode = Calendar.DatePickerMode.All });
			// Split yields one piece more than the number of separators found, so the "- 1" counts
			// occurrences: six disabled inputs and images together in All mode.
			Assert.Equal(6, html.Split(new[] { "<input disabled", "<img disabled" }, StringSplitOptions.None).Length - 1);
			Assert.Equal(2, Render(new Calendar { ReadOnly = true, CalendarMode = Calendar.DatePickerMode.Time }).Split(new[] { "<select disabled" }, StringSplitOptions.None).Length - 1);

			var calendar = new Calendar { CalendarResource = "/res/" };
			html = Render(calendar);
			Assert.Contains("src=\"/res/Calendar.gif\"", html);
			var scripts = calendar.Page.ClientScript;
			Assert.True(scripts.IsStartupScriptRegistered("DatePickerScript"));
		}

		[Fact]
		public void PostedFieldBecomesValue()
		{
			var calendar = new Calendar { Value = "2026-09-01" };
			Render(calendar);
			// The posted "Cal" field sets Value while "Cal_year" is ignored, and LoadPostData
			// still returns false.
			Assert.False(calendar.LoadPostData("Cal", new NameValueCollection { { "Cal", "2026-10-01" }, { "Cal_year", "1999" } }));
			Assert.Equal("2026-10-01", calendar.Value);

			var time = new Calendar { CalendarMode = Calendar.DatePickerMode.Time };
			Render(time);
			// In Time mode the "Cal" key carries the hour and "Cal_Minute" the minute.
			time.LoadPostData("Cal", new NameValueCollection { { "Cal", "14" }, { "Cal_Minute", ":25" } });
			var html = Render(time);
			Assert.Contains("<option value=\"14\" selected>", html);
			Assert.Contains("<option value=\":25\" selected>", html);
			time.LoadPostData("Cal", new NameValueCollection { { "Cal", "9" }, { "Cal_Minute", "" } });
			Assert.Contains("<option value=\"9\" selected>", Render(time));
		}

		[Fact]
		public void DesignerShowsValueAndImage()
		{
			var designer = new CalendarDesigner();
			designer.Initialize(new Calendar { Value = "2026-09-01", CalendarResource = "/res/" });
			var html = designer.GetDesignTimeHtml();
			Assert.Contains("value=\"2026-09-01\"", html);
			Assert.Contains("src=\"/res/Calendar.gif\"", html);
		}

		[Fact]
		public void BrowserPostsTypedAndPickedDays()
		{
			var page = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".html");
			// The script sets the day box to 7 and fires change, sends keypresses 'a' (expected
			// blocked) and '5' (expected allowed), opens the picker by its image, clicks the
			// second title link and the fifteenth date cell, which the expected result shows
			// landing on 2026-10-15 with the frame hidden.
			File.WriteAllText(page, "<html><body>" + Render(new Calendar { CalendarMode = Calendar.DatePickerMode.All, Value = "2026-09-01 08:30" })
				+ "<script>var _DatePickerCssPath='';</script><script src='" + new Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Calendar.js")) + "'></script>"
				+ "<iframe id=iFrmCalendar style='display:none'></iframe><script>"
				+ "var r = [], day = document.getElementById('Cal_day'), field = document.getElementById('Cal');"
				+ "day.value = '7'; day.dispatchEvent(new Event('change')); r.push(field.value);"
				+ "['a', '5'].forEach(function (k) { var e = new KeyboardEvent('keypress', { key: k, keyCode: k.charCodeAt(0), charCode: k.charCodeAt(0), cancelable: true }); day.dispatchEvent(e); r.push(e.defaultPrevented); });"
				+ "document.querySelector('.DPimg').click();"
				+ "var grid = document.getElementById('iFrmCalendar').contentWindow.document;"
				+ "grid.querySelectorAll('.DPTitle a')[1].click(); grid.querySelectorAll('.DPDate')[14].click();"
				+ "r.push(field.value, document.getElementById('iFrmCalendar').style.display);"
				+ "document.body.setAttribute('data-result', r.join('|'));</script></body></html>");
			// --dump-dom makes Chromium print the serialized DOM after the page's scripts have
			// run, which is how data-result reaches stdout.
			var start = new System.Diagnostics.ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --no-first-run --disable-background-networking --disable-component-update --disable-sync --allow-file-access-from-files --dump-dom " + new Uri(page))
			{ UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
			var browser = System.Diagnostics.Process.Start(start);
			// Draining stderr in the background keeps a full error pipe from stalling the browser
			// while stdout is read to the end.
			browser.StandardError.ReadToEndAsync();
			var dom = browser.StandardOutput.ReadToEnd();
			browser.WaitForExit();
			File.Delete(page);
			Assert.Contains("data-result=\"2026-09-07 08:30|true|false|2026-10-15 08:30|none\"", dom);
		}
	}
}
