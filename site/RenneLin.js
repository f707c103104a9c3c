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
// masters2
function chkEmptyTxt(id) { if (document.getElementById(id).value.replace(/\s/g, '') != '') return true; alert('Please enter the ID to clone from.'); return false; }
function showPanel(show, ids) { for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).style.display = ids[i] == show ? 'block' : 'none'; return false; }
function showGeneralPanel(g, a, d) { return showPanel(g, [g, a, d]); }
function showOtherPanel(g, a, d) { return showPanel(d, [g, a, d]); }
function showAccountPanel(g, a, d) { return showPanel(a, [g, a, d]); }
function anyChecked(grid) { var c = document.getElementsByTagName('input'); for (var i = 0; i < c.length; i++) if (c[i].type == 'checkbox' && c[i].name.indexOf(grid + '$') == 0 && c[i].checked) return true; return false; }
function chkUnbilledTE() { document.getElementById('HiddenFieldUnbilledTE').value = anyChecked('grdFrmTE') ? 'True' : 'False'; return true; }
function chkUnbilledRI() { document.getElementById('HiddenFieldUnReceivedPOs').value = anyChecked('gridPORecv') ? 'True' : 'False'; return true; }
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
