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
