// The client function that the code-behind of the Admin pages attaches. Each page that calls it
// links this file.

// The help page of a form in its own window.
function DisplayHelp(url, modal, productMode) {
  window.open(url, 'Help', 'width=800,height=600,scrollbars=1,resizable=1');
}
