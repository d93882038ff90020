// Type-ahead of the slip pages: a text box offers the rows AOAjax.ashx answers (the employee's
// projects, the project's phases and job codes, the expense types) and keeps the chosen row's id
// in the hidden field the page's code reads.
function teTypeAhead(textId, hiddenId, table, keyOf) {
  var box = document.getElementById(textId), hidden = document.getElementById(hiddenId);
  if (!box || !hidden) return;
  var list = document.createElement('datalist'), ids = {};
  list.id = textId + '_list';
  document.body.appendChild(list);
  box.setAttribute('list', list.id);
  box.setAttribute('autocomplete', 'off');
  box.addEventListener('focus', function () {
    // A list keyed by the row chosen before it (a project's phases, a phase's job codes) waits for that choice.
    var key = keyOf ? keyOf() : '';
    if (keyOf && !key) { list.innerHTML = ''; ids = {}; return; }
    var xhr = new XMLHttpRequest();
    xhr.open('GET', '../AOAjax.ashx?CustomCall=typeAhead&tableName=' + table + '&ID=' + encodeURIComponent(key));
    xhr.onload = function () {
      list.innerHTML = ''; ids = {};
      var rows = xhr.responseText ? JSON.parse(xhr.responseText).Value : [];
      for (var i = 0; i < rows.length; i++) {
        // Rows are {text, value: "id |. ..."} or {ID: "name |. id"}.
        var label, id;
        if (rows[i].text !== undefined) { label = rows[i].text; id = String(rows[i].value).split('|.')[0]; }
        else { var parts = String(rows[i].ID).split('|.'); label = parts[0]; id = parts[1]; }
        label = String(label).trim(); ids[label] = String(id).trim();
        var option = document.createElement('option'); option.value = label; list.appendChild(option);
      }
    };
    xhr.send();
  });
  box.addEventListener('change', function () { hidden.value = ids[box.value.trim()] || ''; });
}
// The same for a list the page already holds (a hidden drop-down list of employees).
function teLocalList(textId, hiddenId, selectId) {
  var box = document.getElementById(textId), hidden = document.getElementById(hiddenId), select = document.getElementById(selectId);
  if (!box || !hidden || !select) return;
  box.addEventListener('change', function () {
    hidden.value = '';
    for (var i = 0; i < select.options.length; i++)
      if (select.options[i].text == box.value.trim()) hidden.value = select.options[i].value;
  });
}
function teValueOf(id) { return function () { var f = document.getElementById(id); return f ? f.value.split('|.')[0].trim() : ''; }; }
