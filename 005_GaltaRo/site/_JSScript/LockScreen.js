// The lock screen that a page's LockScreenAfterClick (WebSuite's BasePage, the Report Center's
// MoreReports) puts on a control: clicked, the control's postback goes on while the page under it
// is covered (skm_LockBackground) and the message shows (skm_LockPane), until the next page comes.
function skm_LockScreen(str) {
    var back = document.getElementById('skm_LockBackground'), pane = document.getElementById('skm_LockPane');
    if (back) {
        back.className = 'LockOn';
        back.style.cssText = 'position:fixed;left:0;top:0;width:100%;height:100%;background:#fff;opacity:0.7;z-index:1000';
    }
    if (pane) {
        pane.className = 'LockOn';
        pane.style.cssText = 'position:fixed;left:0;top:40%;width:100%;text-align:center;z-index:1001';
        document.getElementById('skm_LockPaneText').innerHTML = str;
    }
}
