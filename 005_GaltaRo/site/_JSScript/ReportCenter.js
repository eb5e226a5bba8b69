// The Report Center's client-side script: the functions that its own
// pages' server code calls, of the classes that the pages need (navigation, the page's own
// messages, data that the server reads back). Each page that calls one includes it.

// The Report Center's root (where this file's folder sits).
var gsR_Root = (function () {
    var lo_Scripts = document.getElementsByTagName('script');
    for (var i = lo_Scripts.length - 1; i >= 0; i--) {
        if (/_JSScript\/ReportCenter\.js/i.test(lo_Scripts[i].src)) return lo_Scripts[i].src.replace(/_JSScript\/ReportCenter\.js.*$/i, '');
    }
    return '/ReportCenter/';
})();

function fR_El(psID) { return document.getElementById(psID); }

// ---- Navigation ----
// Close: a pop-up closes; the Report Center in the main window's content area goes back to WebSuite's
// home page there; on its own, the window opens WebSuite's main window.
function LogoutNavigator(pbPopup) {
    if (pbPopup === true || pbPopup === 'true' || (window.opener && !window.opener.closed)) { window.close(); return; }
    if (window.parent !== window && typeof window.parent.pageLoad == 'function') { window.parent.pageLoad('Home.aspx'); return; }
    window.location.href = gsR_Root + '../wbFrmMain.aspx';
}

// The viewed report e-mailed in the format picked in the list (0 PDF, 1 Excel, 2 Word): the mail
// window takes the report that the viewer keeps in the session.
function OpenEmail(psList, psReportName, psFileName, psReportFileName) {
    var lo = fR_El(psList);
    if (!lo || lo.value === '') return;
    var lo_Window = window.open(gsR_Root + 'ReportCenter/frmGlobalEmail.aspx?EmailType=' + encodeURIComponent(lo.value) + '&EasyName=' + encodeURIComponent(psReportName) +
        '&FileName=' + encodeURIComponent(psFileName) + '&FullFileName=' + encodeURIComponent(psReportFileName), 'GlobalEmail',
        'status=0,top=300,left=250,toolbar=0,height=450,width=563,scrollbars=0,resizable=0');
    if (lo_Window) lo_Window.focus();
    lo.selectedIndex = -1;
}

function PrintReport() {
    window.print();
}

// ---- Panels ----
// Tabs: the tab button's panel shows, the panels that the page's other showPanel calls name hide,
// and the box named third takes the focus.
function showPanel(psPanel, psButton, psFocus) {
    var lo = document.querySelectorAll('[onclick*="showPanel("]');
    for (var i = 0; i < lo.length; i++) {
        var m = /showPanel\(\s*'(\w+)'/.exec(lo[i].getAttribute('onclick')), lo_Panel = m && fR_El(m[1]);
        if (lo_Panel) lo_Panel.style.display = m[1] == psPanel ? 'block' : 'none';
    }
    var e = psFocus ? fR_El(psFocus) : null;
    if (e && e.offsetParent) e.focus();
}
// A page with tabs opens on the tab whose number its txtpnl field holds, else on its first.
window.addEventListener('load', function () {
    var lo = document.querySelectorAll('[onclick*="txtpnl\').value="]'), lf = fR_El('txtpnl'), loWant = lo[0];
    for (var i = 0; i < lo.length; i++) {
        if (lf && lf.value && new RegExp("txtpnl'\\)\\.value=" + lf.value + '\\b').test(lo[i].getAttribute('onclick'))) loWant = lo[i];
    }
    if (loWant) loWant.onclick();
});
// The memorized report's private box shows again after the postback that loaded the report.
function fp_makeIsPrivateVisible() {
    var e = fR_El('chkPrivateMEMReport');
    if (e) (e.parentNode.tagName == 'SPAN' ? e.parentNode : e).style.display = 'inline';
}

// ---- The page's own messages ----
function BRINOMEXShowModalAlert(psTitle, psMessage) {
    alert(psMessage);
}

// A short note at the top, middle or bottom of the page that goes away by itself.
function gf_DisplayUpdateAddMessage(psMessage, psPosition) {
    var lo = document.createElement('div');
    lo.textContent = psMessage;
    lo.style.cssText = 'position:fixed;left:30%;width:40%;z-index:1000;padding:8px;text-align:center;background:#e9f7fe;border:1px solid #b6d7e8;' +
        (psPosition == 'TOP' ? 'top:10px' : (psPosition == 'BOT' ? 'bottom:10px' : 'top:45%'));
    document.body.appendChild(lo);
    setTimeout(function () { lo.parentNode.removeChild(lo); }, 3000);
}

// The mail window after the mail went out.
function CheckAfterSend(poWindow) {
    alert('The e-mail has been sent.');
    poWindow.close();
}

// ---- Data that the server reads back ----
// The mail's attachment boxes that the user unticks, kept as their IDs joined by "*".
function StoreState(psBox) {
    var lo_State = fR_El('DynamicCheckBoxState'), lo = fR_El(psBox);
    var la = lo_State.value == '' ? [] : lo_State.value.split('*');
    var li = la.indexOf(psBox);
    if (!lo.checked && li < 0) la.push(psBox);
    if (lo.checked && li >= 0) la.splice(li, 1);
    lo_State.value = la.join('*');
}

// The opener posts itself back so that it shows what the pop-up changed.
function RefreshOpener() {
    if (typeof __doPostBack == 'function') __doPostBack('cmdRefresh_Click', '');
    else document.forms[0].submit();
}

// The folder pop-up: the picked path into the opener's box.
function updateWin(psValue, psBox) {
    var lo_Opener = window.opener;
    if (lo_Opener && !lo_Opener.closed && lo_Opener.document.getElementById(psBox)) lo_Opener.document.getElementById(psBox).value = psValue;
    window.close();
}

// The report filters' full list (ListHandler.ashx): a picked row's ID goes into the box.
function GetFullList(psQuery, psDiv, psBox, pbPost) {
    var lo_Request = new XMLHttpRequest(), la;
    lo_Request.open('GET', gsR_Root + 'ListHandler.ashx?' + psQuery, false);
    lo_Request.send();
    try { la = JSON.parse(lo_Request.responseText); } catch (e) { la = []; }
    var lo_Box = fR_El(psBox), lo_Div = fR_El(psDiv);
    if (!lo_Div) {
        lo_Div = document.createElement('div');
        lo_Div.id = psDiv;
        document.body.appendChild(lo_Div);
    }
    var lr = lo_Box.getBoundingClientRect();
    lo_Div.style.cssText = 'position:absolute;z-index:1000;background:#fff;border:1px solid #888;max-height:320px;overflow:auto;font-size:12px;' +
        'left:' + (lr.left + window.pageXOffset) + 'px;top:' + (lr.bottom + window.pageYOffset) + 'px';
    lo_Div.innerHTML = '';
    var lo_Table = document.createElement('table');
    lo_Div.appendChild(lo_Table);
    for (var i = 1; i < la.length; i++) {
        var lo_Row = lo_Table.insertRow(-1);
        lo_Row.insertCell(-1).textContent = la[i].ID;
        lo_Row.insertCell(-1).textContent = la[i].Name == null ? '' : la[i].Name;
        lo_Row.style.cursor = 'pointer';
        lo_Row.onclick = (function (psID) {
            return function () {
                lo_Div.style.display = 'none';
                lo_Box.value = psID;
                if (pbPost === true || pbPost === 'true') __doPostBack(lo_Box.name, '');
            };
        })(la[i].ID);
    }
    if (la.length < 2) lo_Div.textContent = 'No items';
}
