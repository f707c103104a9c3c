// Pop-up pages, the main window's frame and logout
function OpenCustomizedPage(url, name, features) { var w = window.open(url, name, features); w.focus(); }
function updateWin(path, box) { window.opener.document.getElementById(box).value = path; }
function pageLoad(link, tab, title, btn) {
    if (link) document.getElementById('f1').src = link;
    document.getElementById('Hidden1').value = "pageLoad('" + link + "','" + tab + "','" + title + "','" + btn + "');";
}
function pageLoadfromTabs(link, tab, title, btn) { if (link) pageLoad(link, tab, title, btn); }
function LogoutNavigator(popup) { if (popup) window.close(); else location.href = '/Home.aspx'; }
// Navigators, custom labels and messages
function showManagementExpPages(link, url) { document.getElementById('objiframe').src = '../' + url; }
function showAccExplorerPages(link, url) { document.getElementById('objiframe').src = url; }
function showBillingPages(link, url) { document.getElementById('objiframe').src = url; }
function showListExplorerPages(link, url) { document.getElementById('objiframe').src = '../' + url; }
function showTEPages(link, url) { document.getElementById('objiframe').src = url; }
function OpenTabbedPage(page, name, tab) { window.event.preventDefault(); location.href = page + '?tabname=' + tab; }
function setCustomLabel(table, field, caption, mask, type) {
    var f = document.forms[0];
    f.lblTableName.value = table; f.lblFieldName.value = field; f.txtcaption.value = caption; f.txtMask.value = mask; f.cmbDataType.value = type;
    f.txtcaption.disabled = f.txtMask.disabled = f.cmbMask.disabled = f.cmbDataType.disabled = document.getElementById('cmdUpdate').disabled = (field == '');
    document.getElementById('cmdDelete').disabled = false;
}
function fillCustomLabels(values, names, tree) { var v = values.split('||'), n = names.split('||'); setCustomLabel(n[0], n[1], v[0] || '', v[1] || '', v[2] || 'String'); }
function clearControls(table, node) { setCustomLabel(table, '', '', '', 'String'); }
function chkIsGlobal(op) {
    var f = document.forms[0], field = f.lblFieldName.value, table = f.lblTableName.value;
    var global = ['State Label', 'Zip Label', 'State', 'Zip', 'Phone', 'Fax', 'FedID Label', 'SSN Label', 'CoTaxID'];
    f.hidoprstatus.value = global.indexOf(field) >= 0 ? '1' : field != '' ? '0' : table == 'Custom Label' ? '2' : '3';
    return op == 'update' ? field != '' : confirm('Reset the labels of ' + (field || table) + '?');
}
function chkBlankInvMsg(msg) {
    var h = document.getElementById('HiddenField1');
    h.value = document.getElementById('txtMsgOnInvoice').value != '' ? '' : confirm(msg) ? 'True' : 'False';
}
function gf_DisplayUpdateAddMessage(msg) { alert(msg.replace(/<br>/gi, '\n')); }
function btn_onmouseover(img, src) { img.src = src; }
// Clone checks, tab panels and the vendor bill's imports
function chkEmptyTxt(id) { if (document.getElementById(id).value.replace(/\s/g, '') != '') return true; alert('Please enter the ID to clone from.'); return false; }
function showPanel(show, ids) { if (typeof ids == 'string') ids = [].map.call(document.getElementById(show).parentNode.children, function (p) { return p.id; }); for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).style.display = ids[i] == show ? 'block' : 'none'; return false; }
function showGeneralPanel(g, a, d) { return showPanel(g, [g, a, d]); }
function showOtherPanel(g, a, d) { return showPanel(d, [g, a, d]); }
function showAccountPanel(g, a, d) { return showPanel(a, [g, a, d]); }
function anyChecked(grid) { var c = document.getElementsByTagName('input'); for (var i = 0; i < c.length; i++) if (c[i].type == 'checkbox' && c[i].name.indexOf(grid + '$') == 0 && c[i].checked) return true; return false; }
function chkUnbilledTE() { document.getElementById('HiddenFieldUnbilledTE').value = anyChecked('grdFrmTE') ? 'True' : 'False'; return true; }
function chkUnbilledRI() { document.getElementById('HiddenFieldUnReceivedPOs').value = anyChecked('gridPORecv') ? 'True' : 'False'; return true; }
// Date stepping, delete confirmation, select-all boxes and the timer's stopwatch
function DisableSave() { return true; }
function ChangeDate2(day, month, year, step) {
    var d = document.getElementById(day), m = document.getElementById(month), y = document.getElementById(year);
    var t = step == 'today' ? new Date() : new Date(y.value, m.value - 1, +d.value + (step == 'next' ? 1 : -1));
    d.value = t.getDate(); m.value = t.getMonth() + 1; y.value = t.getFullYear();
}
function gfConfirm(chk) {
    if (!confirm('Are you sure you want to delete this record?')) return false;
    document.getElementById(chk).checked = true; return true;
}
function selectAllChk(header, name, grid, col) {
    var boxes = document.getElementById(grid).getElementsByTagName('input'), on = document.getElementById(header).checked;
    for (var i = 0; i < boxes.length; i++) if (boxes[i].id.indexOf(name) >= 0) boxes[i].checked = on;
}
var stopWatch = {
    since: null, ms: 0, tick: null,
    start: function () {
        if (this.since) return false;
        this.since = new Date();
        var s = document.getElementById('txtStartTime'), h = this.since.getHours();
        if (!s.value) s.value = (h % 12 || 12) + ':' + ('0' + this.since.getMinutes()).slice(-2) + ':' + ('0' + this.since.getSeconds()).slice(-2) + (h < 12 ? ' AM' : ' PM');
        this.tick = setInterval(function () { stopWatch.show(); }, 1000);
        this.keep(); return false;
    },
    stop: function () {
        if (this.since) { this.ms += new Date() - this.since; this.since = null; clearInterval(this.tick); this.show(); this.keep(); }
        return false;
    },
    // The page posts back (project box, Log, New): the watch is kept in the window's session storage and taken up again on load, unless the page came back cleared.
    keep: function () { sessionStorage.setItem('stopWatch', JSON.stringify({ since: this.since && +this.since, ms: this.ms })); },
    resume: function () {
        var t = document.getElementById('time'), s = JSON.parse(sessionStorage.getItem('stopWatch') || 'null');
        if (!t || !s || t.value == '00:00:00') { sessionStorage.removeItem('stopWatch'); return; }
        this.ms = s.ms;
        if (s.since) { this.since = new Date(s.since); this.tick = setInterval(function () { stopWatch.show(); }, 1000); this.show(); }
    },
    show: function () {
        var ms = this.ms + (this.since ? new Date() - this.since : 0), s = Math.floor(ms / 1000);
        document.getElementById('time').value = [Math.floor(s / 3600), Math.floor(s / 60) % 60, s % 60].map(function (n) { return ('0' + n).slice(-2); }).join(':');
        document.getElementById('txtTime').value = (ms / 3600000).toFixed(2);
    }
};
window.addEventListener('load', function () { stopWatch.resume(); });
// Hours allocation and the budget's conversion to an estimate
function formValidation() {
    if (document.getElementById('txtEmployee').value && document.getElementById('txtProject').value) return true;
    alert('Please enter the employee and the project.'); return false;
}
function ShowEstimateScreenOnSave() { document.getElementById('HiddenShowEstimate').value = confirm('Open the new estimate?') ? 1 : 0; }
// A manual invoice line's amount
function chkAmountOnChange(row, mode) {
    var p = row + (mode == 'edit' ? '_txtEdit' : '_txtNew'), u = document.getElementById(p + 'Units').value, r = document.getElementById(p + 'Rate').value;
    if (u != '' && r != '') document.getElementById(p + 'Amount').value = (parseFloat(u) * parseFloat(r)).toFixed(2);
}
// Expense log, reviewer memo, time off and mail
var currentRow = '', currentDay = -1, currentEntryID = '', currentProjectCell = '', currentProjectValue = '', currentActivityCell = '', currentExpenseCell = '';
function setCurrentCells(el) { var row = el.id.replace(/[^_]*$/, ''); currentProjectCell = row + 'txtProjectID'; currentProjectValue = document.getElementById(currentProjectCell).value; currentActivityCell = row + 'txtActivityID'; currentExpenseCell = row + 'txtExpID'; }
function SimpleELOnFocus(el) {
    setCurrentCells(el);
    var m = /^(.*_)[HA](\d)$/.exec(el.id), g = function (n) { return document.getElementById(currentRow + n + currentDay); };
    if (!m) return;
    currentRow = m[1]; currentDay = m[2]; currentEntryID = g('ELID').value;
    var o = g('hdnELMoreOptions').value.split('|'), ids = ['chkReimb', 'chkPaid', 'chkELXtra', 'chkApproved', 'chkBillable'];
    for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).checked = o[i] == (i == 3 ? '2' : '-1');
    document.getElementById('txtMemo').value = g('ELMemo').value;
    document.getElementById('cmdAttachFiles').style.visibility = document.getElementById('lnkAttachFiles').style.visibility = currentEntryID ? 'visible' : 'hidden';
}
function txtMemoOnChangeEL(el) { if (currentDay >= 0) document.getElementById(currentRow + 'ELMemo' + currentDay).value = el.value; }
function chkMoreOptionsOnChangeEL(el) {
    if (currentDay < 0) return;
    var h = document.getElementById(currentRow + 'hdnELMoreOptions' + currentDay), o = h.value.split('|');
    var f = function (id) { return document.getElementById(id).checked ? '-1' : '0'; };
    var approval = document.getElementById('chkApproved').checked ? '2' : (o[3] == '2' || !o[3] ? '0' : o[3]);
    h.value = [f('chkReimb'), f('chkPaid'), f('chkELXtra'), approval, f('chkBillable'), o[5] || 'N'].join('|');
}
function openFileAttachment(type) { if (currentEntryID) window.open('../FileAttach/FileAttach.aspx?ID=' + currentEntryID + '&Type=' + type, 'FileAttach', 'status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1,width=630'); }
function ShowHideUnitCost(mode) { document.getElementById('txtShowAmount').value = mode == 'amount' ? -1 : 0; return true; }
function SimpleTEOnFocus22(link, allow) {
    var row = link.id.replace(/LnkMemo$/, '');
    document.getElementById('txtMemo').value = link.title;
    document.getElementById('txtMemo').readOnly = !allow;
    document.getElementById('TxtBxID_Hidden').value = document.getElementById(row + 'TeEl_ID').value;
    document.getElementById('LblHidden_Type').value = document.getElementById(row + 'LBLType').innerHTML;
    return false;
}
function PTOvalidate() {
    var h = document.getElementById('txtTOPHours').value;
    if (h == '' || isNaN(h)) { alert('Please enter the value in Hours field.'); return false; }
    return true;
}
function PTORejectMessageConfirm() { document.getElementById('HiddenMessage').value = confirm('Would you like to give reason for rejection?') ? 1 : 0; return true; }
function CheckBeforeSend() { document.body.style.cursor = 'wait'; }
function CheckAfterSend(w) { w.close(); }
function StoreState(id) {
    var h = document.getElementById('DynamicCheckBoxState'), ids = h.value ? h.value.split('*') : [];
    if (document.getElementById(id).checked) ids = ids.filter(function (x) { return x != id; }); else ids.push(id);
    h.value = ids.join('*');
}
function RefreshOpener() { document.forms[0].submit(); }
// Find results
function PrintMe() { window.print(); }
// Key filters, checks, totals and the time card's fields
function keyIn(e, re) { var c = e.which || e.keyCode; return c < 32 || re.test(String.fromCharCode(c)); }
function NumericOnly(e) { return keyIn(e, /[0-9.-]/); }
function AlphaNumericOnly(e) { return keyIn(e, /[\w\s.,*?-]/); }
function myAlphaNumericOnly(e) { return AlphaNumericOnly(e); }
function AlphaNumericMemoOnly(e) { return keyIn(e, /[\w\s.,;:!?'"()\/&%$@+*=#-]/); }
function checkPhoneFax(e) { return keyIn(e, /[0-9 ()+.-]/); }
function NumericPhoneOnly(e) { return keyIn(e, /[0-9 ()\-.:]/); }
function AphabetsOnly(e) { return keyIn(e, /[A-Za-z ()\-.:]/); }
function AlphaNumericPhoneOnly(e) { return keyIn(e, /[A-Za-z0-9 ()\-.:]/); }
function MinTimeFormat(e) { return keyIn(e, /[0-9:.]/); }
function dFilter(e, el, mask, key) {
    var s = el.value.replace(/[^A-Za-z0-9]/g, ''), out = '', j = 0;
    for (var i = 0; s && i < mask.length && j < s.length; i++) out += /[9?&]/.test(mask.charAt(i)) ? s.charAt(j++) : mask.charAt(i);
    if (s) el.value = out;
    return true;
}
function btn_onmouseout(img, src) { img.src = src; }
function showSecurityAlert(name) { alert('You do not have permission to use ' + name + '.\nPlease contact your System Administrator.'); }
function CleanString(el) { el.value = el.value.replace(/^\s+|\s+$/g, ''); }
function Focused(el) { el.select(); }
function checklength(el, n) { if (el.value.length > n) el.value = el.value.substr(0, n); }
var textLimit = checklength;
function IsNumeric2(el) { if (!isNaN(el.value)) return true; alert('Please enter a numeric value.'); el.value = ''; return false; }
function IsValidNo(el) { if (/^\d*$/.test(el.value)) return true; alert('Please enter a whole number.'); el.value = ''; return false; }
function CheckNumeric(el) { return IsNumeric2(el); }
function validateNumbers(el) { return IsNumeric2(el); }
function markupValid(el) { return IsNumeric2(el); }
function validate(id) { return IsNumeric2(document.getElementById(id)); }
function CheckDecimalChar(id) { return IsNumeric2(document.getElementById(id)); }
function CheckOverFlow(el) { return IsNumeric2(el); }
function OnReceivedUnits_Changed(el) { if (IsNumeric2(el) && el.value == '') el.value = 0; }
function textPercentComplete(el) { if (IsNumeric2(el) && +el.value > 100) { alert('Percent complete cannot be more than 100.'); el.value = 100; } }
function RatesEdited(id) {
    var t = document.getElementById(id), d = document.getElementById('txtDecPlaces');
    if (IsNumeric2(t) && t.value != '') t.value = parseFloat(t.value).toFixed(d && d.value ? d.value : 2);
}
function validateDates2(day, month, year) {
    var d = document.getElementById(day), n = new Date(document.getElementById(year).value, document.getElementById(month).value, 0).getDate();
    if (+d.value > n) d.value = n;
}
function calDate() { validateDates2('ddDay', 'ddMonth', 'ddYear'); }
function validateEmail(el, open) {
    var v = el.value.replace(/\s/g, '');
    if (v == '') return;
    if (!/^([^@,;]+@[^@,;]+\.[^@,;]+[,;]?)+$/.test(v)) alert('Please enter a valid e-mail address.');
    else if (open) location.href = 'mailto:' + v;
}
function ValidateUrl(el, open) {
    var v = el.value.replace(/\s/g, '');
    if (v == '') return;
    if (!/^[^.]+\.[^.]+/.test(v)) alert('Please enter a valid web address.');
    else if (open) window.open(/^\w+:\/\//.test(v) ? v : 'http://' + v);
}
function chkHrs() {
    if (document.getElementById('ichkShowAHrs').checked || document.getElementById('ichkShowBHrs').checked) return true;
    alert('At least one of the hour types must be shown.'); return false;
}
function leaveVal(id) {
    var ids = ['ddVacationTime', 'ddSickTime', 'ddHolidayTime', 'ddCompTime'], v = document.getElementById(id).value;
    for (var i = 0; i < ids.length; i++) if (ids[i] != id && document.getElementById(ids[i]).value == v) { alert('This activity is already used for another kind of leave.'); return false; }
    return true;
}
function VacVal() { return leaveVal('ddVacationTime'); }
function SickVal() { return leaveVal('ddSickTime'); }
function HoliVal() { return leaveVal('ddHolidayTime'); }
function CompVal() { return leaveVal('ddCompTime'); }
function SetDefaltValue(v) { if (v.replace(/[0:.\s]/g, '') == '') document.getElementById('txtMinTIncVal').value = '0:15'; }
function FillMask() { var m = document.getElementById('cmbMask'); document.getElementById('txtMask').value = m.selectedIndex > 0 ? m.value : ''; }
function MaskItems(e) { if ((e.target || e.srcElement).id == 'cmbMask') FillMask(); return true; }
function GetTreeVwNodeId(e) { return true; }
function blankToZero(ids) { for (var i = 0; i < ids.length; i++) { var t = document.getElementById(ids[i]); if (t && t.value == '') t.value = 0; } }
function amount() { blankToZero(['txtHrs', 'txtRate', 'TxtCostRate']); }
function totalcost() { blankToZero(['txtUnit', 'txtCost', 'txtMU', 'txtTax1', 'txtTax2', 'txtTax3']); }
function calcAmount() {
    var u = parseFloat(document.getElementById('txtUnits').value), r = parseFloat(document.getElementById('txtrate').value);
    if (!isNaN(u) && !isNaN(r)) document.getElementById('txtAmount').value = (u * r).toFixed(2);
}
function UnchkXtraForNonBillablItms(service) { if (!document.getElementById('chkBillable').checked) document.getElementById('chkXtra').checked = false; }
function Disable(n, id) { document.getElementById(id).disabled = window.event.target.value != ''; }
function Change(el, id) { document.getElementById(id).selectedIndex = 0; }
function checkStatus(id) { document.getElementById(id).value = 'True'; }
function getValue() { document.getElementById('txtCloneID').value = document.getElementById('txtCloneCode').value + ':' + document.getElementById('txtClonePhase').value; }
function getValue2() { getValue(); }
function CheckMe() { for (var i = 1; i <= 5; i++) document.getElementById('ckb_' + i).checked = document.getElementById('txt_keyword' + i).value != ''; }
function CheckMe_ddl() { document.getElementById('chk_optall_1').checked = true; }
function FindRow() {
    var s = document.getElementById('txtFind').value.toLowerCase(), g = document.getElementById('gridAvailableItems'), rows = g ? g.rows : [];
    for (var i = 1; i < rows.length; i++) rows[i].style.backgroundColor = '';
    for (i = 1; s && i < rows.length; i++) if (rows[i].innerText.toLowerCase().indexOf(s) >= 0) { rows[i].style.backgroundColor = 'yellow'; rows[i].scrollIntoView(); return; }
}
function EnableRB() { document.getElementById('cmbEmp').disabled = !document.getElementById('rbSubmitTo').checked; }
function chkWebUser(id) {
    var c = document.getElementById(id), a = document.getElementById('itxtNoOfAssignedUsers'), v = document.getElementById('itxtNoOfAvailableLicense');
    if (c.checked && +v.value <= 0) { c.checked = false; alert('No web user licence is available.'); return; }
    a.value = +a.value + (c.checked ? 1 : -1); v.value = +v.value - (c.checked ? 1 : -1);
}
function insertTimeStamp(id, pattern) { var t = document.getElementById(id); t.value += (t.value ? '\n' : '') + new Date().toLocaleString() + ' '; t.focus(); }
var invNoWas = '';
function txtBoxFocused(id) { invNoWas = document.getElementById(id).value; }
function txtIsValidInvNo(id) { var t = document.getElementById(id); if (t.value.replace(/\s/g, '') == '') { alert('Please enter an invoice number.'); t.value = invNoWas; } }
function ShowToolTip(id, e) { var t = document.getElementById(id); t.title = t.value; }
function HideToolTip() { }
var topDayHours = 0;
// The weekdays from the time off's From date to its To date (-1 when To is before From), as the server counts them;
// rendered: of the dates the page was rendered with, for which the server wrote the hours.
function topWeekdays(rendered) {
    var g = function (s) { var v = function (n) { var e = document.getElementById('ddTimeOff' + n + s), o = [].filter.call(e.options, function (o) { return o.defaultSelected; })[0]; return rendered && o ? o.value : e.value; }; return new Date(v('Year'), v('Month') - 1, v('Day')); };
    var day = g('From'), to = g('To'), n = 0;
    if (to < day) return -1;
    for (; day <= to; day.setDate(day.getDate() + 1)) if (day.getDay() % 6) n++;
    return n;
}
function getTOPHours(id) {
    var t = document.getElementById(id), days = topWeekdays(false), was = topWeekdays(true);
    if (!topDayHours) topDayHours = (was > 0 && +t.defaultValue / was) || 8;
    if (days >= 0) t.value = days * topDayHours;
}
function onClickBhrs() { document.getElementById('txtBhrs').style.visibility = document.getElementById('chkBhrs').checked ? 'visible' : 'hidden'; }
function calculatetime() {
    var t = function (id) { var m = /(\d+):(\d+)\s*(AM|PM)/.exec(document.getElementById(id).value); return (m[1] % 12 + (m[3] == 'PM' ? 12 : 0)) * 60 + +m[2]; };
    var h = ((t('ddStopTime') - t('ddStartTime') + 1440) % 1440 / 60).toFixed(2), a = document.getElementById('txtaHours'), b = document.getElementById('txtTEHours');
    if (a) a.value = h;
    if (b) b.value = h;
}
function ChangeAHrs() { var b = document.getElementById('txtTEHours'); if (b && b.value == '') b.value = document.getElementById('txtaHours').value; }
function ChangeBHrs() { var a = document.getElementById('txtaHours'); if (a && a.value == '') a.value = document.getElementById('txtTEHours').value; }
function keyGridPressed(grid, id, e) {
    var m = /^(.*_ctl)(\d+)(_.*)$/.exec(id), k = e.keyCode;
    if (!m || (k != 38 && k != 40)) return;
    var n = +m[2] + (k == 40 ? 1 : -1), c = document.getElementById(m[1] + (n < 10 ? '0' : '') + n + m[3]);
    if (c) c.focus();
}
function rowTotal(el, col) {
    var row = el.id.replace(/[HA]\d$/, ''), r = el.parentNode.parentNode, s = 0;
    for (var i = 0; i < 7; i++) s += parseFloat(document.getElementById(row + col + i).value) || 0;
    r.cells[r.cells.length - 1].innerHTML = s.toFixed(2);
}
function SimpleTEOnFocus(el) {
    setCurrentCells(el);
    var m = /^(.*_)H(\d)$/.exec(el.id), g = function (n) { return document.getElementById(currentRow + n + currentDay); };
    if (!m) return;
    currentRow = m[1]; currentDay = m[2];
    var o = g('hdnSTCMoreOptions').value.split(','), ids = ['chkBillable', 'chkOT', 'chkXtra'];
    for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).checked = o[i] == '-1';
    document.getElementById('txtMemo').value = g('TEMemo').value;
}
function SimpleTEOnBlur(el) { rowTotal(el, 'H'); }
function SimpleTEHrsOnKeyUp(el, e) { rowTotal(el, 'H'); }
function SimpleELOnBlur(el) { rowTotal(el, document.getElementById('optUnits').checked ? 'H' : 'A'); }
function SimpleELUnitsOnKeyUp(el, e) { SimpleELOnBlur(el); }
function BQOnBlur(el) { if (el.value != el.defaultValue) document.getElementById('txtBufferState').value = 1; }
function txtMemoOnChange(el) { if (currentDay >= 0) document.getElementById(currentRow + 'TEMemo' + currentDay).value = el.value; }
function txtMemoOnFocus(el) { el.readOnly = currentDay < 0; }
function txtMemoOnBlur(el) { if (currentDay >= 0) document.getElementById('txtBufferState').value = 1; }
function chkOnClickSTCMoreOptions() {
    if (currentDay < 0) return;
    var f = function (id) { return document.getElementById(id).checked ? '-1' : '0'; };
    document.getElementById(currentRow + 'hdnSTCMoreOptions' + currentDay).value = [f('chkBillable'), f('chkOT'), f('chkXtra')].join(',');
}
function CalcColumnTotals(grid, max) {
    for (var d = 0; d < 7; d++) {
        var s = 0, boxes = document.getElementById(grid).getElementsByTagName('input');
        for (var i = 0; i < boxes.length; i++) if (new RegExp('_H' + d + '$').test(boxes[i].id)) s += parseFloat(boxes[i].value) || 0;
        if (s > max) return confirm('The hours of one day come to ' + s + ', more than ' + max + '. Save anyway?');
    }
    return true;
}
// Type-ahead lists and page openers
var taList = null, taFill = null, currentTab = '';
function typeAhead(box, e, list, url, fill) {
    var l = document.getElementById(list), k = e.keyCode, typed = box.value, r = new XMLHttpRequest();
    if (taList && taList != l) hideListbox(taList.id);
    taList = l; taFill = fill || function (p) { box.value = p[0]; };
    if (k == 38 || k == 40) { l.selectedIndex = Math.max(0, Math.min(l.options.length - 1, l.selectedIndex + k - 39)); return; }
    if (k == 9 || k == 13 || k == 16) return;
    l.selectedIndex = -1;
    if (typed.replace(/\s/g, '') == '') { l.style.visibility = 'hidden'; return; }
    r.open('GET', url + '&ids=' + encodeURIComponent(typed));
    r.onload = function () {
        if (box.value != typed) return;
        var a = r.responseText ? JSON.parse(r.responseText) : [], b = box.getBoundingClientRect();
        l.options.length = 0;
        for (var i = 0; i < a.length; i++) l.options.add(new Option(a[i].ID));
        l.style.position = 'absolute'; l.style.left = b.left + pageXOffset + 'px'; l.style.top = b.bottom + pageYOffset + 'px';
        l.style.visibility = a.length ? 'visible' : 'hidden';
        l.onmousedown = function (ev) { if (ev.target.tagName == 'OPTION') { ev.preventDefault(); l.selectedIndex = ev.target.index; hideListbox(list); } };
    };
    r.send();
}
function hideListbox(list) {
    var l = document.getElementById(list);
    if (l == taList && l.selectedIndex >= 0) taFill(l.options[l.selectedIndex].text.split(' |. '));
    l.selectedIndex = -1; l.style.visibility = 'hidden';
}
var hideListboxAC = hideListbox, hideListboxBR = hideListbox, hideListboxBudg = hideListbox, hideListboxClient = hideListbox, hideListboxFS = hideListbox, hideListboxGen = hideListbox, hideTimerListbox = hideListbox;
function gf_HideListBox(list, box, page, separator) { var b = document.getElementById(box); hideListbox(list); b.value = b.value.split(separator)[0]; }
function engine(page, table) { return '/ServerEngines/' + page + '.aspx?SnName=' + table; }
function GetItems(box, e, table) { typeAhead(box, e, 'lstMatch', table == 'FilterComboTableAjax' ? '/ServerEnginesRpt/getProjects.aspx?SnName=' + table : engine('getProjects', table)); }
function GetItemsTE(box, viewBy, e) {
    var g = function (id) { return document.getElementById(id); }, id = box.id.replace(/^.*_/, ''), v = g(viewBy).value;
    var p = g('txtEmpProj2') ? 'TcSV' : g('gridELSimple') ? 'ELST' : 'TcST', name = g(id == 'txtProjectID' ? box.id.replace(/ID$/, 'Name') : 'txtProjectName');
    if (id == 'txtActivity' || id == 'txtActivityID') typeAhead(box, e, 'lstMatch', engine('ActEngine', p + 'ActivityTableAJAX'));
    else if (id == 'txtExpID') typeAhead(box, e, 'lstMatch', engine('ExpEngine', 'ExpenseTableAJAX'));
    else if (id == 'txtProjectName') typeAhead(box, e, 'lstMatch', engine('getProjects', p + 'ProjectNameTableAJAX'), function (q) { box.value = q[0]; g(box.id.replace(/Name$/, 'ID')).value = q[1]; });
    else if (id == 'txtProjectID' || (id == 'txtEmpProj' ? v == 'Project' : id == 'txtEmpProj2' && v != 'Project'))
        typeAhead(box, e, 'lstMatch', engine('getProjects', p + 'ProjectTableAJAX') + (g('chkMatchByName').checked ? '&matchbyname=True' : ''), function (q) { box.value = q[0]; name.value = q[1]; });
    else typeAhead(box, e, 'lstMatch', engine('ExpEngine', p + (id == 'txtEmpProj2' ? 'EmpVen' : v != 'Vendor' ? 'Employee' : p == 'TcST' ? 'EmpVen' : 'Vendor') + 'TableAJAX'));
}
function GetItemsTimer(box, e) { typeAhead(box, e, 'lstMatch', box.id == 'txtActivity' ? engine('ActEngine', 'TimerActivityTableAJAX') : box.id == 'txtempProj' ? engine('getProjects', 'TimerProjectTableAJAX') : engine('ExpEngine', 'TimerEmpVenTableAJAX')); }
function GetItemsPC(box, e, table) {
    var group = document.getElementById(box.id == 'txtEmployee' ? 'txtIsEmpGroup' : 'txtIsGroup');
    if (box.id != 'txtProject' && e.keyCode != 38 && e.keyCode != 40) group.value = '';
    box.onblur = function () { hideListbox('lstMatch'); };
    typeAhead(box, e, 'lstMatch', engine(table == 'ProjCtrl2Act' ? 'ActEngine' : table == 'ProjCtrl2Proj' ? 'getProjects' : 'ExpEngine', table), function (q) { box.value = q[0]; if (box.id != 'txtProject') group.value = q[2] || ''; });
}
function GetItemsBudget(box, list, e) { typeAhead(box, e, list, box.id == 'txtact' ? engine('ActEngine', 'BudgetActTableAJAX') : engine('ExpEngine', box.id == 'txtExp' ? 'BudgetExpTableAJAX' : 'BudgetEmployeeTableAJAX')); }
function GetItemsBR(box, viewBy, e) { typeAhead(box, e, 'lstMatch', engine('getProjects', 'BRTableAjax')); }
function GetItemsIR(box, list, e) {
    var tables = { lstMatch: 'Project', lbPM: 'Employee', lbClient: 'Client', lbInvNo: 'Invoice', lbPG: 'ProjGrp', lbCG: 'ClientGrp' }, l = document.getElementById(list);
    // the list is also what the refresh filters by: the picked entry is selected again once the list hides
    box.picked = -1;
    box.onblur = function () { hideListbox(list); l.selectedIndex = box.picked; };
    typeAhead(box, e, list, engine('getProjects', 'InvReview' + tables[list] + 'TableAJAX'), function (p) { box.value = p[0]; box.picked = l.selectedIndex; });
}
function GetItemsFS(box, kind, e) { typeAhead(box, e, 'lstMatch', kind == 'Act' ? engine('ActEngine', 'FeeSchActivityTable') : engine('ExpEngine', 'FeeSchSEmpTable')); }
function GetItemsAC(box, e) { typeAhead(box, e, 'lstMatch', engine('ActEngine', 'cActivityIDGroupTableAjax')); }
function GetItemsClient(box, e) {
    var tables = { txtcClientID: 'cClientTableAjax', txtcClientConID: 'cClientConTableAjax', txtcClientIDGr: 'cClientIDGroupTableAjax', txtcProjectID: 'cProjectTableAjax', txtcClientManager: 'cEmployeeTableAjax' };
    typeAhead(box, e, 'lstMatch', engine(box.id == 'txtcClientManager' ? 'ExpEngine' : 'getProjects', tables[box.id]));
}
function GetItemsEmpClone(box, e) { typeAhead(box, e, 'lstMatch', engine('ExpEngine', 'EmpCloneData')); }
function GetItemsVendClone(box, e) { typeAhead(box, e, 'lstMatch', engine('ExpEngine', 'VendCloneData')); }
function GetItemsProjClone(box, e) { typeAhead(box, e, 'lstMatch', engine('getProjects', 'ProjCloneData')); }
function GetItemsCL(e) { var c = String.fromCharCode(e.which); return e.which < 32 || '()&?9-:.'.indexOf(c) >= 0; }
function OpenPage(url, name) { window.open(url, name, 'status=0,toolbar=0,scrollbars=1,resizable=1,width=800,height=600'); }
var OpenPageFrmBudget = OpenPage;
function FindScreen() { OpenPage('../Wbfrm_Find.aspx?requestedBy=SV', 'Find'); }
function DisplayHelp(page, popup) { OpenPage(page, 'Help'); }
function gf_displayMessageAlert(count, id, outside) { if (confirm('You have ' + count + ' unread message(s). Read the newest?')) OpenPage((outside == 'True' ? '' : '../') + 'Message/MessageView.aspx?MessageID=' + id, 'Message'); }
function SetList(box, viewBy, skip) {
    var list = document.getElementById(viewBy); if (!list && skip === undefined) skip = viewBy; // SetList(box, skip) has no list
    window.open('../TimeExpense/frmList.aspx?reqtextbxName=' + box + (list ? '&ViewBy=' + list.selectedIndex : '') + '&SkipEmployeeControl=' + (skip || ''), 'List_Form', 'status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');
}
function returnValue(box) { return encodeURIComponent(document.getElementById(box).value); }
function returnPCVal() { return returnValue('txtProject') != ''; }
function setTextValue(tab) { currentTab = tab; }
function OpenURL(box, e) { if (e.keyCode != 13) return true; window.open(/^\w+:/.test(box.value) ? box.value : 'http://' + box.value); return false; }
function OpenDefaultEmailClient(box, e) { if (e.keyCode != 13) return true; location.href = 'mailto:' + box.value; return false; }
function displayDatePicker(box, below, format) {
    var t = document.getElementById(box), p = document.createElement('input');
    p.type = 'date';
    p.onchange = function () {
        var d = p.value.split('-');
        if (p.value) t.value = format.replace('YYYY', d[0]).replace(/MM?/, function (m) { return m.length == 2 ? d[1] : +d[1]; }).replace(/DD?/, function (m) { return m.length == 2 ? d[2] : +d[2]; });
    };
    p.onblur = function () { p.parentNode.removeChild(p); };
    t.parentNode.insertBefore(p, t.nextSibling);
    p.focus();
}
// Report prints
function PrintTEReport(view, page) { return true; }
function PrintELReport(view) { return true; }
