// Cookies, MD5 (load SCRIPT/md5.js first) and the plain editor's text insertion.
function GetCookie(name) {
  var m = document.cookie.match(new RegExp("(^|; )" + name + "=([^;]*)"));
  return m ? m[2] : null;
}
function SetCookie(name, value, days) {
  var expires = days ? "; expires=" + new Date(new Date().getTime() + days * 86400000).toUTCString() : "";
  document.cookie = name + "=" + value + expires;
}
function MD5(text) {
  return md5(text);
}
var activeText;
function GetActiveText(id) {
  activeText = document.getElementById(id);
}
function InsertText(text) {
  if (!activeText) return;
  var start = activeText.selectionStart, end = activeText.selectionEnd, value = activeText.value;
  if (start == null) start = end = value.length;
  activeText.value = value.substring(0, start) + text + value.substring(end);
  activeText.focus();
}
