// startup
function OpenCustomizedPage(url, name, features) { var w = window.open(url, name, features); w.focus(); }
function updateWin(path, box) { window.opener.document.getElementById(box).value = path; }
function pageLoad(link, tab, title, btn) {
    if (link) document.getElementById('f1').src = link;
    document.getElementById('Hidden1').value = "pageLoad('" + link + "','" + tab + "','" + title + "','" + btn + "');";
}
function pageLoadfromTabs(link, tab, title, btn) { if (link) pageLoad(link, tab, title, btn); }
function LogoutNavigator(popup) { if (popup) window.close(); else location.href = '/Home.aspx'; }
// settings
function showManagementExpPages(link, url) { document.getElementById('objiframe').src = '../' + url; }
function showAccExplorerPages(link, url) { document.getElementById('objiframe').src = url; }
function showBillingPages(link, url) { document.getElementById('objiframe').src = url; }
function showListExplorerPages(link, url) { document.getElementById('objiframe').src = '../' + url; }
function showTEPages(link, url) { document.getElementById('objiframe').src = url; }
function OpenTabbedPage(page, name, tab) { window.event.preventDefault(); location.href = page + '?tabname=' + tab; }
function setCustomLabel(table, field, caption, mask, type) {
    var f = document.forms[0];
    f.lblTableName.value = table; f.lblFieldName.value = field; f.txtcaption.value = caption; f.txtMask.value = mask; f.cmbDataType.value = type;
    f.txtcaption.disabled = f.txtMask.disabled = f.cmbMask.disabled = f.cmbDataType.disabled = f.cmdUpdate.disabled = (field == '');
    f.cmdDelete.disabled = false;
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
// masters2
function chkEmptyTxt(id) { if (document.getElementById(id).value.replace(/\s/g, '') != '') return true; alert('Please enter the ID to clone from.'); return false; }
function showPanel(show, ids) { for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).style.display = ids[i] == show ? 'block' : 'none'; return false; }
function showGeneralPanel(g, a, d) { return showPanel(g, [g, a, d]); }
function showOtherPanel(g, a, d) { return showPanel(d, [g, a, d]); }
function showAccountPanel(g, a, d) { return showPanel(a, [g, a, d]); }
function anyChecked(grid) { var c = document.getElementsByTagName('input'); for (var i = 0; i < c.length; i++) if (c[i].type == 'checkbox' && c[i].name.indexOf(grid + '$') == 0 && c[i].checked) return true; return false; }
function chkUnbilledTE() { document.getElementById('HiddenFieldUnbilledTE').value = anyChecked('grdFrmTE') ? 'True' : 'False'; return true; }
function chkUnbilledRI() { document.getElementById('HiddenFieldUnReceivedPOs').value = anyChecked('gridPORecv') ? 'True' : 'False'; return true; }
// timeexpense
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
        return false;
    },
    stop: function () {
        if (this.since) { this.ms += new Date() - this.since; this.since = null; clearInterval(this.tick); this.show(); }
        return false;
    },
    show: function () {
        var ms = this.ms + (this.since ? new Date() - this.since : 0), s = Math.floor(ms / 1000);
        document.getElementById('time').value = [Math.floor(s / 3600), Math.floor(s / 60) % 60, s % 60].map(function (n) { return ('0' + n).slice(-2); }).join(':');
        document.getElementById('txtTime').value = (ms / 3600000).toFixed(2);
    }
};
// masters3
function formValidation() {
    if (document.getElementById('txtEmployee').value && document.getElementById('txtProject').value) return true;
    alert('Please enter the employee and the project.'); return false;
}
function ShowEstimateScreenOnSave() { document.getElementById('HiddenShowEstimate').value = confirm('Open the new estimate?') ? 1 : 0; }
// billing
function chkAmountOnChange(row, mode) {
    var p = row + (mode == 'edit' ? '_txtEdit' : '_txtNew'), u = document.getElementById(p + 'Units').value, r = document.getElementById(p + 'Rate').value;
    if (u != '' && r != '') document.getElementById(p + 'Amount').value = (parseFloat(u) * parseFloat(r)).toFixed(2);
}
// expense
var currentRow = '', currentDay = -1, currentEntryID = '';
function SimpleELOnFocus(el) {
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
// masters1
function PrintMe() { window.print(); }
// Report prints
function PrintTEReport(view, page) { return true; }
function PrintELReport(view) { return true; }
