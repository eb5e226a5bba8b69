// WebSuite's client-side script (DESIGN.md, "Client script"): the functions that the server code
// calls from its pages, in the three classes that the pages need: A navigation, B the page's own
// messages and confirms, C data that the server reads back. Each page of the site includes it.

// ---- A. Navigation ----

// The site's root address: this file lies in _JSScript/ under it. Pages of every folder open the
// pages that the server names from the root (Home.aspx, FileAttach/FileAttach.aspx, ...).
var gs_NavSiteRoot = document.currentScript ? document.currentScript.src.replace(/_JSScript\/WebSuite\.js.*$/i, '') : '';

// The main window (wbFrmMain) loads its pages into its content frame f1 (inside pnliFrame), marks
// the chosen header button or tab, shows the title, and keeps in Hidden1 the call that reopens the
// page: the logout writes Hidden1 to <USER>_MY_LAST_VISITED_PAGE and the next login runs it.
// A null or empty address only marks the entry. Content pages call these as parent.pageLoad...
var go_NavMainMarked = [];
function fp_MainLoad(pCall, pURL, pStrip, pTitle, pID) {
    var lFrame = document.getElementById('f1');
    if (typeof pURL == 'string' && pURL != '') {
        if (!lFrame) {
            location.href = gs_NavSiteRoot + 'wbFrmMain.aspx?pageLink=' + encodeURIComponent(pURL) + '&currentTabStrip=' + encodeURIComponent(pStrip || '') +
                '&pageTitle=' + encodeURIComponent(pTitle || '') + '&currentBtn=&currentTabButton=' + encodeURIComponent(pID || '');
            return;
        }
        lFrame.src = pURL;
        var lArgs = [pURL, pStrip, pTitle, pID].map(function (a) { return a == null ? 'null' : "'" + String(a).replace(/\\/g, '\\\\').replace(/'/g, "\\'") + "'"; });
        if (document.getElementById('Hidden1')) document.getElementById('Hidden1').value = pCall + '(' + lArgs.join(',') + ');';
    }
    if (typeof pStrip != 'string' && typeof pID != 'string') return;
    go_NavMainMarked.forEach(function (e) { e.className = e.className.replace(/\s*\bselected\b/g, ''); });
    go_NavMainMarked = [];
    // A strip ts_X belongs to the header button btnX.
    [typeof pStrip == 'string' ? 'btn' + pStrip.substr(3) : '', pID].forEach(function (id) {
        var e = id ? document.getElementById(id) : null;
        if (e) { e.className += ' selected'; go_NavMainMarked.push(e); }
    });
    if (typeof pTitle == 'string' && pTitle != '' && lFrame) document.title = pTitle;
}
function pageLoad(pURL, pStrip, pTitle, pButton) { fp_MainLoad('pageLoad', pURL, pStrip, pTitle, pButton); }
function pageLoadfromTabs(pURL, pStrip, pTitle, pTab) { fp_MainLoad('pageLoadfromTabs', pURL, pStrip, pTitle, pTab); }

// The main window's overlay: a page (address from the root) over the content, or hidden again.
function showHideoverlay(pURL, pShow) {
    var lDiv = document.getElementById('divOverlay');
    if (String(pShow) == 'true') {
        document.getElementById('ifrmOverlay').src = pURL;
        lDiv.style.display = 'block';
    } else {
        lDiv.style.display = 'none';
    }
    return false;
}
// The forced password change (login sends wbFrmMain.aspx?EnforcePasswordChange=True) opens in the
// overlay; its Close calls parent.ClosePasswordDialog().
function ClosePasswordDialog() { showHideoverlay('', 'false'); }
window.addEventListener('load', function () {
    if (document.getElementById('divOverlay') && /[?&]EnforcePasswordChange=True/i.test(location.search))
        showHideoverlay('ApplicationSettings/changePwd.aspx?PasswordExpired=true', 'true');
});

// Close of a page: the overlay's page hides the overlay; a page in the main window's frames leaves
// for the main window's home page; a window of its own (true = a popup) closes, or else opens the
// main window.
function LogoutNavigator(pIsPopup) {
    if (window.frameElement && window.frameElement.id == 'ifrmOverlay') parent.showHideoverlay('', 'false');
    else if (top !== window && top.pageLoad) top.pageLoad('Home.aspx', 'ts_home', 'Home', 'btnhome');
    else if (pIsPopup == true || window.opener) window.close();
    else location.href = gs_NavSiteRoot + 'wbFrmMain.aspx';
}

// Project Center's details view: a tab's page opens in the view's inner frame.
function openProjectcenter(pURL, pButton) {
    document.getElementById('ifrmProjectCenter').src = pURL;
    var lOld = document.querySelectorAll('.selected');
    for (var i = 0; i < lOld.length; i++) lOld[i].className = lOld[i].className.replace(/\s*\bselected\b/g, '');
    if (document.getElementById(pButton)) document.getElementById(pButton).className += ' selected';
}
// The tab's number (1 overview, 2 time and expenses, ...) kept in the page's txtpnl box. The tabs
// call it after openProjectcenter; without it their links post back and lose the frame.
function setTextValue(pNumber) { if (document.getElementById('txtpnl')) document.getElementById('txtpnl').value = pNumber; }

// Popup windows.
function fp_NavOpenWindow(pURL, pName, pFeatures) {
    var lWnd = window.open(pURL, pName, pFeatures || 'status=0,toolbar=0,scrollbars=1,resizable=1,width=960,height=700');
    if (lWnd) lWnd.focus();
    return false;
}
function OpenCustomizedPage(pURL, pName, pFeatures) { fp_NavOpenWindow(pURL, pName, pFeatures); }
function OpenBatchScreen(pURL, pName, pWidth, pHeight, pScroll) {
    fp_NavOpenWindow(pURL, pName, 'status=0,toolbar=0,resizable=1,width=' + pWidth + ',height=' + pHeight + ',scrollbars=' + pScroll);
}
function OpenTEELDetailsScreen(pURL) { fp_NavOpenWindow(pURL, 'TEELDetails'); }
function OpenPageFrmBudget(pURL, pName) { fp_NavOpenWindow(pURL, pName); }
function OpenPageFrmEstimate(pURL, pName) { fp_NavOpenWindow(pURL, pName); }
function FindScreen() { fp_NavOpenWindow(gs_NavSiteRoot + 'Wbfrm_Find.aspx?requestedBy=EL', 'Find'); }
function PrintTEReport(pSource, pReport) {
    return fp_NavOpenWindow(gs_NavSiteRoot + 'TimeExpense/' + (pReport == 'TC2' ? 'wbfrmPrintTC2.aspx' : 'wbfrmPrintTC.aspx') + '?Source=' + pSource, 'PrintTC');
}
// From the expense log the report opens; from the report, its version with memos.
function PrintELReport(pSource) {
    return fp_NavOpenWindow(gs_NavSiteRoot + 'TimeExpense/' + (/wbfrmPrintEL\.aspx$/i.test(location.pathname) ? 'wbfrmPrintEL2.aspx' : 'wbfrmPrintEL.aspx') + '?Source=' + pSource, 'PrintEL');
}
// The template box holds Folder\File; the template page writes the chosen one back into it.
function openInvoiceTemplate(pTextBox) {
    var lPath = document.getElementById(pTextBox).value, i = lPath.lastIndexOf('\\');
    fp_NavOpenWindow(gs_NavSiteRoot + 'Billing/InvoiceTemplate.aspx?pTextBox=' + encodeURIComponent(pTextBox) + '&pInvoiceFolder=' + encodeURIComponent(lPath.substring(0, i < 0 ? 0 : i)) +
        '&pInvoiceFile=' + encodeURIComponent(lPath.substring(i + 1)), 'InvoiceTemplate', 'status=0,toolbar=0,scrollbars=1,resizable=1,width=1000,height=795');
}
// A project's budget / estimate: cumulative when the page shows the Main project's links (no list).
function projectToBuget(pProjectID) {
    var lList = document.getElementById('cmbBudget');
    fp_NavOpenWindow(gs_NavSiteRoot + 'Budget/Budget.aspx?ProjectToBudget=true&budProjectID=' + encodeURIComponent(pProjectID) + '&budgetVal=' + encodeURIComponent(lList ? lList.value : '') + '&pType=' + (lList ? 'NonMain' : 'Main'), 'Budget');
}
function projectToEstimate(pProjectID) {
    var lList = document.getElementById('ddlEstimate');
    fp_NavOpenWindow(gs_NavSiteRoot + 'Estimate/Estimate.aspx?ProjectToEstimate=true&estProjectID=' + encodeURIComponent(pProjectID) + '&estimateVal=' + encodeURIComponent(lList ? lList.value : '') + '&pType=' + (lList ? 'NonMain' : 'Main'), 'Estimate');
}
// Assign the budget or estimate shown on the page to projects.
function goToAssign() {
    var lBudget = document.getElementById('ddBudgetId');
    fp_NavOpenWindow(gs_NavSiteRoot + 'Project/Assign.aspx?VWBY=' + (lBudget ? 'Budget' : 'Estimate') + '&SchdlID=' + encodeURIComponent((lBudget || document.getElementById('ddEstimateId')).value),
        'Assign', 'status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');
}
// Files and workflow of a record; on the simple time card the record is the entry of the day cell
// that had the focus last (its TEID box beside the hours box H).
var go_NavLastDayCell = null;
document.addEventListener('focusin', function (e) { if (/_H\d_/.test(e.target.id || '')) go_NavLastDayCell = e.target; });
function fp_NavFocusedEntryID() {
    var lBox = go_NavLastDayCell ? document.getElementById(go_NavLastDayCell.id.replace(/_H(\d)_/, '_TEID$1_')) : null;
    return lBox ? lBox.value : '';
}
function openFileAttachment(pType, pID) {
    if (pID === undefined) pID = fp_NavFocusedEntryID();
    if (!pID) { gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.', 'MID'); return; }
    fp_NavOpenWindow(gs_NavSiteRoot + 'FileAttach/FileAttach.aspx?ID=' + encodeURIComponent(pID) + '&Type=' + pType, 'FileAttach');
}
function openWorkflow(pType) {
    var lID = fp_NavFocusedEntryID();
    if (!lID) { gf_DisplayUpdateAddMessage('Please select an entry first.', 'MID'); return; }
    fp_NavOpenWindow(gs_NavSiteRoot + 'Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=' + encodeURIComponent(lID), 'Workflow', 'status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');
}

// In-page panels and history frames: the named panel shows, the others of its set hide.
function fp_NavShowPanel(pShow, pPanels) {
    for (var i = 0; i < pPanels.length; i++) {
        var e = pPanels[i] ? document.getElementById(pPanels[i]) : null;
        if (e) e.style.display = pPanels[i] == pShow ? 'block' : 'none';
    }
}
function showGeneralPanel(pGeneral, pAccounts, pDetails, pBilling) { fp_NavShowPanel(pGeneral, [pGeneral, pAccounts, pDetails, pBilling]); }
function showAccountPanel(pGeneral, pAccounts, pDetails, pBilling) { fp_NavShowPanel(pAccounts, [pGeneral, pAccounts, pDetails, pBilling]); }
function showOtherPanel(pGeneral, pAccounts, pDetails, pBilling) { fp_NavShowPanel(pDetails, [pGeneral, pAccounts, pDetails, pBilling]); }
function showBillingPanel(pGeneral, pAccounts, pDetails, pBilling) { fp_NavShowPanel(pBilling, [pGeneral, pAccounts, pDetails, pBilling]); }
function fp_NavOpenHistory(pPanel, pFrame, pURL) {
    if (document.getElementById(pPanel)) document.getElementById(pPanel).style.display = 'block';
    document.getElementById(pFrame).src = pURL;
    document.getElementById(pFrame).style.display = 'block';
}
function openClientHistory(pURL) {
    fp_NavShowPanel('', ['ClientGeneral', 'ClientAccounts', 'ClientDetails', 'ClientBilling']);
    fp_NavOpenHistory('ClientHistory', 'ifClientHistory', pURL);
}
function openVendorHistory(pURL) { fp_NavOpenHistory('VendorHistory', 'ifVendorHistory', pURL); }
function openProjectHistory(pURL) { fp_NavOpenHistory('pnlHistory', 'ifProjectHistory', pURL); }

// ---- B. Messages and confirms ----

// The page's own message.
function BRINOMEXShowModalAlert(pTitle, pMessage) { alert(pMessage); }
function BQEShowModalAlert(pTitle, pMessage) { alert(pMessage); }
// A status message at the top, middle (default) or bottom of the page; it goes after a few seconds
// or on a click.
function gf_DisplayUpdateAddMessage(pMessage, pPosition) {
    var lDiv = document.createElement('div');
    lDiv.className = 'UpdateAddMessage';
    lDiv.style.cssText = 'position:fixed;left:30%;width:40%;padding:10px;text-align:center;white-space:pre-line;background:#ffffe0;border:1px solid #808080;z-index:1000;' +
        (pPosition == 'TOP' ? 'top:10px;' : pPosition == 'BOT' ? 'bottom:10px;' : 'top:40%;');
    lDiv.appendChild(document.createTextNode(pMessage));
    lDiv.onclick = function () { if (lDiv.parentNode) lDiv.parentNode.removeChild(lDiv); };
    (document.body || document.documentElement).appendChild(lDiv);
    lDiv.timer = setTimeout(lDiv.onclick, 5000);
    return lDiv;
}
// New messages: a notice whose opacity (percent) and time (seconds) are the user's settings.
var go_MsgAlert = null;
function gf_displayMessageAlert(pCount, pLastMessageID, pOutSideFolder) {
    go_MsgAlert = gf_DisplayUpdateAddMessage('You have ' + pCount + ' unread message(s).', 'BOT');
}
function setPreferencesForMessageDiv(pOpacity, pSeconds) {
    if (!go_MsgAlert) return;
    go_MsgAlert.style.opacity = pOpacity / 100;
    clearTimeout(go_MsgAlert.timer);
    go_MsgAlert.timer = setTimeout(go_MsgAlert.onclick, pSeconds * 1000);
}
function showSecurityAlert(pModule) { alert('You do not have permission to access ' + pModule + '.'); }
function showMessageOnBilledEntries(pAction) { alert('This entry has already been billed and cannot be ' + (pAction == 'delete' ? 'deleted.' : 'edited.')); }
function WorkFlowAlert() { alert('Please select a request to view its workflow.'); }
function NotPermittedTE() { alert('You do not have permission to create time entries.'); }
function displayPCMessage() { gf_DisplayUpdateAddMessage('Cloning the project. Please wait...', 'MID'); }
// Due memorized invoices, once per login on the home page.
function fCheckMemorizedInvoices() {
    var x = new XMLHttpRequest();
    x.open('GET', gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=GETMEMORIZEDINVOICES');
    x.onload = function () {
        var n = parseInt(x.responseText, 10);
        if (n > 0) alert('You have ' + n + ' memorized invoice(s) due for processing.');
    };
    x.send();
}

// Confirms. A row's delete ticks the row's box, which the server's delete requires.
function gfConfirm(pCheckBoxID) {
    var lBox = document.getElementById(pCheckBoxID), lWas = lBox ? lBox.checked : false;
    if (lBox) lBox.checked = true;
    if (confirm('Are you sure you want to delete the selected row(s)?')) return true;
    if (lBox) lBox.checked = lWas;
    return false;
}
// The To-Do delete: the page's method fp_DeleteTask deletes the task, then its row goes.
function getRow(pLink, pTaskID) {
    if (!confirm('Are you sure you want to delete this task?')) return false;
    var x = new XMLHttpRequest();
    x.open('POST', location.pathname + '/fp_DeleteTask');
    x.setRequestHeader('Content-Type', 'application/json; charset=utf-8');
    x.onload = function () {
        if (x.status != 200) { alert('The task could not be deleted.'); return; }
        var lRow = pLink;
        while (lRow && lRow.tagName != 'TR') lRow = lRow.parentNode;
        if (lRow) lRow.parentNode.removeChild(lRow);
    };
    x.send(JSON.stringify({ args: pTaskID }));
    return false;
}
function DeletePaymentRecord(pDelete) { return confirm(pDelete ? 'Are you sure you want to delete this payment?' : 'Are you sure you want to void this payment?'); }
function DeletePaymentCM(pDelete) { return confirm(pDelete ? 'Are you sure you want to delete this credit payment?' : 'Are you sure you want to void this credit payment?'); }
function PTORejectMessageConfirm() { return confirm('Are you sure you want to reject the selected PTO request(s)?'); }
function resetConfirm() { return confirm('Are you sure you want to reset the report security?'); }
// The vendor bill's OK: the server adds the ticked items only when the answer field reads True.
function chkUnbilledRI(pVendorLabel) {
    document.getElementById('HiddenFieldUnReceivedPOs').value = confirm('Do you want to add the selected received items to the ' + pVendorLabel + ' Bill?') ? 'True' : 'False';
    return true;
}
function chkUnbilledTEConfirm() {
    document.getElementById('HiddenFieldUnbilledTE').value = confirm('Do you want to add the selected time and expense entries to the bill?') ? 'True' : 'False';
    return true;
}
// Mark printed: the server also saves a PDF copy when Hdn_ConvertToPdfFlag reads true.
function JS_showMsgToConvertToPdf(pLink) {
    document.getElementById('Hdn_ConvertToPdfFlag').value = confirm('Do you want to save a PDF copy of the posted invoice(s) on the server?') ? 'true' : 'false';
}
// Reject / unsubmit: the OK link asks first.
function AttachMsgOnSave(pLinkID, pAction) {
    document.getElementById(pLinkID).onclick = function () { return confirm('Are you sure you want to ' + (pAction == 'reject' ? 'Reject' : 'UnSubmit') + ' the Entries?'); };
}
// Project save notes (the save goes on): a phase's percent sets its contract amount from its main
// project's (not for hourly contracts), and a changed client moves the project's purchase orders.
function DoConfirm(pPhaseBox, pPercentBox, pContractType) {
    var lPhase = document.getElementById(pPhaseBox), lPercent = document.getElementById(pPercentBox), lType = document.getElementById(pContractType);
    if (lPhase && lPhase.checked && lPercent && parseFloat(lPercent.value) > 0 && lType && !/^Hourly( Not to Exceed)?$/i.test(lType.value))
        alert('The contract amount of this phase will be ' + lPercent.value + '% of the contract amount of its main project.');
}
function confirmPOClientUpdate() {
    var lClient = document.getElementById('txtClientAjax'), lPrevious = document.getElementById('hdnPrevClient');
    if (lClient && lPrevious && lPrevious.value != '' && lClient.value != lPrevious.value)
        alert('The purchase orders of this project will be moved from client ' + lPrevious.value + ' to ' + lClient.value + '.');
}

// ---- C. Data that the server reads back ----
