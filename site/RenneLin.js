// startup
function OpenCustomizedPage(url, name, features) { var w = window.open(url, name, features); w.focus(); }
function updateWin(path, box) { window.opener.document.getElementById(box).value = path; }
function pageLoad(link, tab, title, btn) {
    if (link) document.getElementById('f1').src = link;
    document.getElementById('Hidden1').value = "pageLoad('" + link + "','" + tab + "','" + title + "','" + btn + "');";
}
function pageLoadfromTabs(link, tab, title, btn) { if (link) pageLoad(link, tab, title, btn); }
function LogoutNavigator(popup) { if (popup) window.close(); else location.href = '/Home.aspx'; }
