// The repeat-rule editor of Book/AddBookOccur.aspx and RecurrentEventEdit.aspx: shows the rule JSON
// ({"repeat":"weekly","interval":1,"days":[1,3],"count":5,"until":"2030-12-31"}) as form fields in
// #rec_editor, and before the save writes them back to the hidden field and a description to "tip".
function recEditor(fieldId, rule, until, en) {
    var t = en ? ['No repeat', 'Daily', 'Weekly', 'Monthly', 'Yearly', 'Every', 'Sun,Mon,Tue,Wed,Thu,Fri,Sat', 'No end', 'Times', 'Until']
        : ['不重复', '每天', '每周', '每月', '每年', '间隔', '日,一,二,三,四,五,六', '无结束', '次数', '截止'];
    var names = ['none', 'daily', 'weekly', 'monthly', 'annual'], days = t[6].split(','), h = '';
    if (rule.repeat == 'exception') return;
    h += '<select id="rec_repeat">';
    for (var i = 0; i < names.length; i++) h += '<option value="' + names[i] + '"' + (rule.repeat == names[i] ? ' selected' : '') + '>' + t[i] + '</option>';
    h += '</select> ' + t[5] + ' <input id="rec_interval" size="2" value="' + (rule.interval || 1) + '" /><br />';
    for (i = 0; i < 7; i++) h += '<label><input type="checkbox" id="rec_day' + i + '"' + ((rule.days || []).indexOf(i) >= 0 ? ' checked' : '') + ' />' + days[i] + '</label> ';
    h += '<br /><label><input type="radio" name="rec_end" id="rec_never"' + (rule.count || rule.until ? '' : ' checked') + ' />' + t[7] + '</label> ';
    h += '<label><input type="radio" name="rec_end" id="rec_bycount"' + (rule.count ? ' checked' : '') + ' />' + t[8] + '</label> <input id="rec_count" size="3" value="' + (rule.count || 10) + '" /> ';
    h += '<label><input type="radio" name="rec_end" id="rec_byuntil"' + (rule.until ? ' checked' : '') + ' />' + t[9] + '</label> <input id="rec_until" size="10" value="' + (rule.until || until) + '" />';
    document.getElementById('rec_editor').innerHTML = h;
    window.recSave = function () {
        var g = function (id) { return document.getElementById(id); };
        var o = { repeat: g('rec_repeat').value, interval: parseInt(g('rec_interval').value, 10) || 1, days: [] };
        var tip = o.repeat == 'none' ? t[0] : t[names.indexOf(o.repeat)] + (o.interval > 1 ? ' ' + t[5] + ' ' + o.interval : '');
        for (var i = 0; i < 7; i++) if (o.repeat == 'weekly' && g('rec_day' + i).checked) { o.days.push(i); tip += ' ' + days[i]; }
        if (o.repeat != 'none' && g('rec_bycount').checked) { o.count = parseInt(g('rec_count').value, 10); tip += ' ' + t[8] + ' ' + o.count; }
        if (o.repeat != 'none' && g('rec_byuntil').checked) { o.until = g('rec_until').value; tip += ' ' + t[9] + ' ' + o.until; }
        g(fieldId).value = JSON.stringify(o);
        document.getElementsByName('tip')[0].value = tip;
        return true;
    };
}
