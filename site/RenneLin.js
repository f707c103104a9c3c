// masters2
function chkEmptyTxt(id) { if (document.getElementById(id).value.replace(/\s/g, '') != '') return true; alert('Please enter the ID to clone from.'); return false; }
function showPanel(show, ids) { for (var i = 0; i < ids.length; i++) document.getElementById(ids[i]).style.display = ids[i] == show ? 'block' : 'none'; return false; }
function showGeneralPanel(g, a, d) { return showPanel(g, [g, a, d]); }
function showOtherPanel(g, a, d) { return showPanel(d, [g, a, d]); }
function showAccountPanel(g, a, d) { return showPanel(a, [g, a, d]); }
function anyChecked(grid) { var c = document.getElementsByTagName('input'); for (var i = 0; i < c.length; i++) if (c[i].type == 'checkbox' && c[i].name.indexOf(grid + '$') == 0 && c[i].checked) return true; return false; }
function chkUnbilledTE() { document.getElementById('HiddenFieldUnbilledTE').value = anyChecked('grdFrmTE') ? 'True' : 'False'; return true; }
function chkUnbilledRI() { document.getElementById('HiddenFieldUnReceivedPOs').value = anyChecked('gridPORecv') ? 'True' : 'False'; return true; }
