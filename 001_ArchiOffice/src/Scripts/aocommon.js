// The client functions that the code-behind of several pages registers or attaches. Each page that
// calls one links this file.
var aoRoot = document.currentScript.src.replace(/Scripts\/[^\/]*$/, '');

// The user's right is missing for an action of a module.
function ShowSecurityMessage(action, module) {
  alert('You do not have the permission to ' + action + ' ' + module + '.');
}

// A save's message in the page's #divMessage (pos: where the page shows it, e.g. 'MID'); a
// message registered before the page's body is shown once the page is there.
function gf_DisplayUpdateAddMessage(msg, pos) {
  if (document.readyState == 'loading') {
    document.addEventListener('DOMContentLoaded', function () { gf_DisplayUpdateAddMessage(msg, pos); });
    return;
  }
  var div = document.getElementById('divMessage');
  if (div) div.innerHTML = msg; else alert(msg);
}

// The number of records of a paged grid, beside the grid.
function gf_SetGridTotalRecords(gridId, total, pageSize) {
  var grid = document.getElementById(gridId);
  if (!grid) return;
  var span = document.getElementById(gridId + '_TotalRecords');
  if (!span) {
    span = document.createElement('span');
    span.id = gridId + '_TotalRecords';
    grid.parentNode.insertBefore(span, grid.nextSibling);
  }
  span.innerHTML = total + ' record(s)';
}

// A search window has found its records: the list that opened it shows the found set.
function fp_SetRecordCount(count) {
  if (window.opener && !window.opener.closed) { window.opener.__doPostBack('', ''); }
  window.close();
}

// The help page of a form in its own window.
function DisplayHelp(url, modal, productMode) {
  window.open(url, 'Help', 'width=800,height=600,scrollbars=1,resizable=1');
}

// A box that validation() marked takes its own colour again when clicked.
function changeColor(box) {
  box.style.backgroundColor = '';
}

// A communication's number or address: its type's name while empty (the server saves that as empty,
// clear_default_text clears it on focus); a number is written in the preferences' phone format
// (phone_format, '#' a digit) unless phone_format_flag turns the format off.
function showformat(box, isFooter) {
  var row = box.parentNode;
  while (row && row.tagName != 'TR') row = row.parentNode;
  var type = row ? row.querySelector('select') : null;
  if (box.value.trim() == '') {
    if (type && type.selectedIndex >= 0) box.value = type.options[type.selectedIndex].text;
    return;
  }
  var format = document.getElementById('phone_format'), off = document.getElementById('phone_format_flag');
  if (!format || !format.value || (off && (off.value == '1' || off.value.toLowerCase() == 'true'))) return;
  var digits = box.value.replace(/\D/g, '');
  if (!/^[\d\s().+\-]+$/.test(box.value) || digits.length != format.value.split('#').length - 1) return;
  var i = 0;
  box.value = format.value.replace(/#/g, function () { return digits.charAt(i++); });
}

// The contact's address tabs (hdnTabName: name#name#...) in addressTabsDiv, the one in
// hdnSelectedTab ('#tN') marked; a tab opens with selectAddressTab('#tN'). isNew: after a new tab.
function InitialSetup(isNew) {
  var div = document.getElementById('addressTabsDiv'), names = document.getElementById('hdnTabName');
  if (!div || !names) return;
  var selected = document.getElementById('hdnSelectedTab').value || '#t1', html = '';
  var list = names.value ? names.value.split('#') : [];
  for (var i = 0; i < list.length; i++) {
    var tab = '#t' + (i + 1);
    html += '<a href="#" id="tab' + (i + 1) + '" onclick="selectAddressTab(\'' + tab + '\'); return false;"' +
      (tab == selected ? ' style="font-weight:bold"' : '') + '>' + list[i] + '</a> ';
  }
  div.innerHTML = html;
}

// A page of the settings in its own window. Called from an image button's click, which would
// also post the page back: that page, reloaded when the window saves, would post its old values again.
function OpenCustomizedPage(url, name, features) {
  if (window.event) window.event.preventDefault();
  window.open(url, name, features);
}

// A document (a receipt) at its path on the company's file share.
function fp_LaunchDoc(path) {
  if (path) window.open('file:///' + String(path).replace(/\\/g, '/'));
}

// Type-ahead: a text box offers the rows AOAjax.ashx answers (the employee's projects, the
// project's phases and job codes, ...) and keeps the chosen row's id in the hidden field the
// page's code reads (hiddenId: the field's id, or a function given the id).
function teTypeAhead(textId, hiddenId, table, keyOf) {
  var box = document.getElementById(textId);
  var pick = typeof hiddenId == 'function' ? hiddenId : function (id) {
    var hidden = document.getElementById(hiddenId);
    if (hidden) hidden.value = id;
  };
  if (!box) return;
  var list = document.createElement('datalist'), ids = {};
  list.id = textId + '_list';
  document.body.appendChild(list);
  box.setAttribute('list', list.id);
  box.setAttribute('autocomplete', 'off');
  box.aoLoad = function () {
    // A list that belongs to another field's choice (the project's phases) waits for that choice.
    var key = keyOf ? keyOf() : '';
    list.innerHTML = ''; ids = {};
    if (keyOf && !key) return;
    var xhr = new XMLHttpRequest();
    xhr.open('GET', aoRoot + 'AOAjax.ashx?CustomCall=typeAhead&tableName=' + table + '&ID=' + encodeURIComponent(key));
    xhr.onload = function () {
      var rows = xhr.status == 200 && xhr.responseText ? JSON.parse(xhr.responseText).Value : [];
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
  };
  box.addEventListener('focus', box.aoLoad);
  box.addEventListener('change', function () { pick(ids[box.value.trim()] || ''); });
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

// The slip lists (TEList, TEFilter): a row's radio picks the slip, its project and its phase, whose
// job codes a new job code is picked from; lf_showDialog shows one of the lists' dialogs.
function lf_pickSlip(id, project, phase) {
  document.getElementById('teselectedid').value = id;
  document.getElementById('hdnProjectID').value = project;
  document.getElementById('hdnPhaseID').value = phase;
}
function lf_showDialog(id) { document.getElementById(id).style.display = 'block'; }

// The slip lists' dialog (divChangePhJb) for the listed slips' new phase (1), job code (2) or both
// (0), picked from the selected slip's project; btnUpdatePhJb reads the choice in hdnoptionChose.
function lf_changePhaseJobCode(option) {
  document.getElementById('hdnoptionChose').value = option;
  document.getElementById('txtPhase').style.display = option == '2' ? 'none' : '';
  document.getElementById('txtjobCode').style.display = option == '1' ? 'none' : '';
  lf_showDialog('divChangePhJb');
  return false;
}

// The lists that AOAjax.ashx's typeAhead knows by no name of its own: it builds them from a table
// and its text and value columns (buildQuery).
var aoLists = {
  ProjectTeams_Members: { tableName: 'user_table', textFld: 'clc_user_name', valueFld: 'user_id' },
  ProjectTeams_Role: { tableName: 'value_lists_values WHERE vl_id = 4', textFld: 'description', valueFld: 'vl_values_id' }
};

// The type-ahead the code-behind attaches (onfocus/onkeyup): the list of tableName for the box,
// the chosen id in the box's hidden field (txt_project -> Hidden_project, a grid row's
// ..._txtMember_0 -> ..._HiddenMember_0); keyId names the field whose value the list is for (the
// employee, the project, the phase).
function GetItems(box, e, tableName, showAll, keyId) {
  if (box.aoLoad) return;
  var list = aoLists[tableName], table = tableName;
  if (list) table = encodeURIComponent(list.tableName) + '&buildQuery=true&textFld=' + list.textFld + '&valueFld=' + list.valueFld;
  teTypeAhead(box.id, box.id.replace(/txt(?!.*txt)/, 'Hidden'), table, keyId ? teValueOf(keyId) : null);
  box.aoLoad();
}

// A changed grid row is marked so the save writes it: the row's hdnRowChanged (rendered as
// grid_ctlNN_hdnRowChanged_N) and, where the page has it, hdngridUserUpdated.
function fpSetRowChangedState(el) {
  var r = el;
  while (r && r.tagName != 'TR') r = r.parentNode;
  var h = r ? r.querySelector('input[type=hidden][id*=hdnRowChanged]') : null;
  if (h) h.value = 'RowChanged';
  var u = document.getElementById('hdngridUserUpdated');
  if (u) u.value = 'True';
}

// The users pages' online user: its entries as gf_MakeOnlineUser takes them (e-mail^first name^last name^user type).
function fpSetOnlineUser() {
  var v = function (id) { return document.getElementById(id).value; };
  document.getElementById('hdnUserDetailsOnline').value = [v('txtEmail'), v('txtFirstName'), v('txtLastName'), v('ddUserType')].join('^');
  __doPostBack('MakeOnlineUser', '');
  return false;
}
