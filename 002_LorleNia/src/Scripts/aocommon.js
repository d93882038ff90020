// The client functions that the code-behind of several Report Center pages registers. Each page
// that calls one links this file.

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

// A search window has found its records: the list that opened it shows the found set.
function fp_SetRecordCount(count) {
  if (window.opener && !window.opener.closed) { window.opener.__doPostBack('', ''); }
  window.close();
}
