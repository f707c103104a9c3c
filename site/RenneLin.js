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
