// Client side of AspWebControl.Calendar: keeps the hidden field that posts under the control's
// UniqueID in step with its boxes, and shows a one-month grid in the shared iframe iFrmCalendar.
var _dpFrame = null, _dpYear = 0, _dpMonth = 0;

function dp_pad(n) { return (n < 10 ? "0" : "") + n; }

function dp_event() { var e = window.event; return e ? (e.target || e.srcElement) : null; }

// The boxes of one control, found by the suffix of their ids, and its hidden field.
function dp_parts(frame) {
	var parts = {}, inputs = frame.getElementsByTagName("input");
	for (var i = 0; i < inputs.length; i++) {
		var m = /_(year|month|day|hour|minute)$/.exec(inputs[i].id);
		if (m) parts[m[1]] = inputs[i];
		else if (inputs[i].type == "hidden") parts.value = inputs[i];
	}
	return parts;
}

// Writes yyyy-MM-dd, and " HH:mm" when the time boxes are drawn, into the hidden field.
function dp_update(frame) {
	var p = dp_parts(frame), v = "";
	if (p.year.value != "" && p.month.value != "" && p.day.value != "") {
		v = p.year.value + "-" + dp_pad(+p.month.value) + "-" + dp_pad(+p.day.value);
		if (p.hour) v += " " + dp_pad(+p.hour.value) + ":" + dp_pad(+p.minute.value);
	}
	p.value.value = v;
}

function dp_focus(part) { var el = dp_event(); if (el) el.select(); return true; }

function dp_keyDown(part) { return true; }

function dp_change() { var el = dp_event(); if (el) dp_update(el.parentNode); }

function dp_blur() { dp_change(); }

function KeyFilter(type) {
	var e = window.event, c = e.which || e.keyCode;
	if (type == "number") return c < 32 || (c >= 48 && c <= 57);
	return true;
}

// Opens the grid beside the image at the month in the boxes (this month when they hold none),
// or closes it when it is already open for this control.
function GetCalendar(img, id) {
	var cal = document.getElementById("iFrmCalendar");
	if (cal.style.display != "none" && _dpFrame == img.parentNode) { cal.style.display = "none"; return; }
	_dpFrame = img.parentNode;
	var p = dp_parts(_dpFrame), now = new Date();
	var y = parseInt(p.year.value, 10), m = parseInt(p.month.value, 10);
	if (!(y > 0 && m >= 1 && m <= 12)) { y = now.getFullYear(); m = now.getMonth() + 1; }
	var r = img.getBoundingClientRect();
	cal.style.position = "absolute";
	cal.style.left = (r.left + window.pageXOffset) + "px";
	cal.style.top = (r.bottom + window.pageYOffset) + "px";
	cal.style.display = "";
	cal.className = "DPCalendar";
	dp_show(y, m);
}

function dp_show(y, m) {
	if (m < 1) { y--; m = 12; } else if (m > 12) { y++; m = 1; }
	_dpYear = y; _dpMonth = m;
	var first = new Date(y, m - 1, 1).getDay(), days = new Date(y, m, 0).getDate();
	var h = "<html><head><link rel='stylesheet' type='text/css' href='" + _DatePickerCssPath + "'></head><body class='DPBody'>"
		+ "<table class='DPGrid'><tr class='DPTitle'><td><a href='#' onclick='parent.dp_show(" + y + "," + (m - 1) + ");return false;'>&lt;</a></td>"
		+ "<td colspan='5'>" + y + "-" + dp_pad(m) + "</td>"
		+ "<td><a href='#' onclick='parent.dp_show(" + y + "," + (m + 1) + ");return false;'>&gt;</a></td></tr>"
		+ "<tr class='DPWeek'><td>\u65e5</td><td>\u4e00</td><td>\u4e8c</td><td>\u4e09</td><td>\u56db</td><td>\u4e94</td><td>\u516d</td></tr><tr>";
	for (var i = 0; i < first; i++) h += "<td></td>";
	for (var d = 1; d <= days; d++) {
		h += "<td><a href='#' class='DPDate' onclick='parent.dp_pick(" + d + ");return false;'>" + d + "</a></td>";
		if ((first + d) % 7 == 0 && d < days) h += "</tr><tr>";
	}
	h += "</tr></table></body></html>";
	var doc = document.getElementById("iFrmCalendar").contentWindow.document;
	doc.open(); doc.write(h); doc.close();
}

// Fills the boxes with the picked day of the shown month, updates the field and closes the grid.
function dp_pick(d) {
	var p = dp_parts(_dpFrame);
	p.year.value = _dpYear; p.month.value = _dpMonth; p.day.value = d;
	dp_update(_dpFrame);
	document.getElementById("iFrmCalendar").style.display = "none";
}
