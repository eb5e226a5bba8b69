// WebSuite's client-side script: the functions that the server code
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

// Project Center's details view: a tab's page opens in the view's inner frame, in place of the
// view's own tabs.
function openProjectcenter(pURL, pButton) {
    fp_NavShowPanel('', fp_NavTabPanels());
    document.getElementById('ifrmProjectCenter').src = pURL;
    document.getElementById('ifrmProjectCenter').style.display = 'block';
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
// A button with a PostBackUrl whose page opens in a window of its own (Payments' and Credit Memo's
// row details): the form posts (a cross-page post) into the named window, whose opener is this page;
// the page's own postbacks afterwards go to the page itself again.
function fp_NavPostToWindow(pButton, pName) {
    var lForm = pButton.form, lAction = lForm.action;
    fp_NavOpenWindow('', pName);
    lForm.target = pName;
    setTimeout(function () { lForm.target = ''; lForm.action = lAction; }, 0);
}
function OpenCustomizedPage(pURL, pName, pFeatures) { fp_NavOpenWindow(pURL, pName, pFeatures); }
function OpenBatchScreen(pURL, pName, pWidth, pHeight, pScroll) {
    fp_NavOpenWindow(pURL, pName, 'status=0,toolbar=0,resizable=1,width=' + pWidth + ',height=' + pHeight + ',scrollbars=' + pScroll);
}
function OpenTEELDetailsScreen(pURL) { fp_NavOpenWindow(pURL, 'TEELDetails'); }
// Invoice Review's Memo (the page lies beside Invoice Review): the ticked invoice's two memos.
function ShowMemoIR() { fp_NavOpenWindow('IRMemo.aspx', 'IRMemo', 'status=0,top=200,left=250,toolbar=0,height=330,scrollbars=0,resizable=0,width=480'); }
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
function showGeneralPanel(pGeneral, pAccounts, pDetails, pBilling) {
    if (!pGeneral) fp_NavFormTab('General'); else fp_NavShowPanel(pGeneral, [pGeneral, pAccounts, pDetails, pBilling, 'ClientHistory']);
}
function showAccountPanel(pGeneral, pAccounts, pDetails, pBilling) {
    if (!pGeneral) fp_NavFormTab('Account'); else fp_NavShowPanel(pAccounts, [pGeneral, pAccounts, pDetails, pBilling, 'ClientHistory']);
}
function showOtherPanel(pGeneral, pAccounts, pDetails, pBilling) { fp_NavShowPanel(pDetails, [pGeneral, pAccounts, pDetails, pBilling, 'ClientHistory']); }
function showBillingPanel(pGeneral, pAccounts, pDetails, pBilling) { fp_NavShowPanel(pBilling, [pGeneral, pAccounts, pDetails, pBilling, 'ClientHistory']); }
// The employee and vendor forms name no panels: their tabs are Employee<Tab> or Vendor<Tab>.
function fp_NavFormTab(pTab) {
    var lsForm = document.getElementById('EmployeeGeneral') ? 'Employee' : 'Vendor';
    var la = ['General', 'Rate', 'Detail', 'Tax', 'Allowance', 'Performance', 'Account', 'History'];
    for (var i = 0; i < la.length; i++) la[i] = lsForm + la[i];
    fp_NavShowPanel(lsForm + pTab, la);
}
function showRateAllowancePanel() { fp_NavFormTab('Rate'); }
function showDetailPanel() { fp_NavFormTab('Detail'); }
function showTaxPanel() { fp_NavFormTab('Tax'); }
function showAllowancePanel() { fp_NavFormTab('Allowance'); }
function showPerformancePanel() { fp_NavFormTab('Performance'); }
// Tabs of the other pages: the tab button's panel shows, the panels of the page's other tab
// buttons (those that their showPanel calls name) hide, and the box named third takes the focus.
function fp_NavTabPanels() {
    var la = [], lo = document.querySelectorAll('[onclick*="showPanel("]');
    for (var i = 0; i < lo.length; i++) {
        var m = /showPanel\(\s*'(\w+)'/.exec(lo[i].getAttribute('onclick'));
        if (m) la.push(m[1]);
    }
    return la;
}
function showPanel(pPanel, pButton, pFocus) {
    fp_NavShowPanel(pPanel, fp_NavTabPanels());
    if (document.getElementById('ifrmProjectCenter')) document.getElementById('ifrmProjectCenter').style.display = 'none';
    var e = pFocus ? document.getElementById(pFocus) : null;
    if (e && e.offsetParent) e.focus();
}
// A page with tabs opens on the tab that its tab field (txtpnl or PanelToShow: the tab buttons
// write it, and the server after some saves) names, else on its first.
window.addEventListener('load', function () {
    var lo = document.querySelectorAll('[onclick*="setTextValue(\'"], [onclick*="PanelToShow\').value="], [onclick*="txtpnl\').value="]');
    var lf = document.getElementById('txtpnl') || document.getElementById('PanelToShow');
    var lsWant = lf && lf.value ? String(lf.value) : '1', loFirst = null, loWant = null;
    for (var i = 0; i < lo.length; i++) {
        var m = /(?:setTextValue\('|\.value=)(\d+)/.exec(lo[i].getAttribute('onclick'));
        if (!m) continue;
        if (m[1] == lsWant) loWant = lo[i];
        if (m[1] == '1') loFirst = lo[i];
    }
    if (loWant || loFirst) (loWant || loFirst).onclick();
});
// Project history: the retainers' view shows its own grid, the other views the history grid.
function displayGrid(psView) {
    if (document.getElementById('grdProjectHistory')) document.getElementById('grdProjectHistory').style.display = psView == 'retainer' ? 'none' : '';
    if (document.getElementById('gridRetainerHistory')) document.getElementById('gridRetainerHistory').style.display = psView == 'retainer' ? '' : 'none';
}
function fp_NavOpenHistory(pPanel, pFrame, pURL) {
    if (document.getElementById(pPanel)) document.getElementById(pPanel).style.display = 'block';
    document.getElementById(pFrame).src = pURL;
    document.getElementById(pFrame).style.display = 'block';
}
function openClientHistory(pURL) {
    fp_NavShowPanel('', ['ClientGeneral', 'ClientAccounts', 'ClientDetails', 'ClientBilling']);
    fp_NavOpenHistory('ClientHistory', 'ifClientHistory', pURL);
}
function openVendorHistory(pURL) { fp_NavFormTab('History'); fp_NavOpenHistory('VendorHistory', 'ifVendorHistory', pURL); }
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
    fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=GETMEMORIZEDINVOICES', null, function (psText) {
        var n = parseInt(psText, 10);
        if (n > 0) alert('You have ' + n + ' memorized invoice(s) due for processing.');
    });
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
// PTO reject: HiddenMessage 1 opens a message to the requesters once they are rejected.
function PTORejectMessageConfirm() {
    if (!confirm('Are you sure you want to reject the selected PTO request(s)?')) return false;
    document.getElementById('HiddenMessage').value = confirm('Do you want to send a message to the requester(s)?') ? 1 : 0;
    return true;
}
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
// Reject / unsubmit: the OK link asks first; for a purchase order or vendor bill HiddenShowReminder 1
// then opens a message to its submitter.
function AttachMsgOnSave(pLinkID, pAction) {
    document.getElementById(pLinkID).onclick = function () {
        if (!confirm('Are you sure you want to ' + (pAction == 'reject' ? 'Reject' : 'UnSubmit') + ' the Entries?')) return false;
        if (/[?&](pCalledFrmPO=PO|pCalledFrmVB=VB)(&|$)/.test(location.search))
            document.getElementById('HiddenShowReminder').value = confirm('Do you want to send a message to the submitter?') ? '1' : '0';
        return true;
    };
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

function fC_El(psID) { return document.getElementById(psID); }

// Asks the server: with pfDone the answer's text goes to pfDone later, without it the call waits and
// returns the text ('' when the request fails). psPost, when given, is posted as a form.
function fC_Ask(psUrl, psPost, pfDone) {
    var lo = new XMLHttpRequest();
    lo.open(psPost == null ? 'GET' : 'POST', psUrl, pfDone != null);
    if (psPost != null) lo.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    if (pfDone) lo.onload = function () { pfDone(lo.status == 200 ? lo.responseText : ''); };
    try { lo.send(psPost); } catch (e) { return ''; }
    if (!pfDone) return lo.status == 200 ? lo.responseText : '';
}

// Posts the page back as the control psTarget with the argument psArg, as ASP.NET's own links do.
function fC_PostBack(psTarget, psArg) {
    if (typeof __doPostBack == 'function') { __doPostBack(psTarget, psArg || ''); return; }
    var lo_Form = document.forms[0];
    fC_Field('__EVENTTARGET').value = psTarget;
    fC_Field('__EVENTARGUMENT').value = psArg || '';
    lo_Form.submit();
}

// The form's field of that name, made as a hidden field when the page has none (the server reads
// some of them from the posted form only).
function fC_Field(psName) {
    var lo = document.getElementsByName(psName)[0];
    if (!lo) {
        lo = document.createElement('input');
        lo.type = 'hidden'; lo.name = psName; lo.id = psName;
        document.forms[0].appendChild(lo);
    }
    return lo;
}

// The control psID in the same row (naming container) as po, found by its posted name.
function fC_Sibling(po, psID) {
    return po && po.name ? document.getElementsByName(po.name.replace(/[^$]*$/, psID))[0] : null;
}

function fC_Changed(po) {
    po.dispatchEvent(new Event('change', { bubbles: true }));
}

// A list box under poBox (the named div, made when the page has none), emptied.
function fC_ListBox(psDiv, poBox) {
    var lo = fC_El(psDiv);
    if (!lo) {
        lo = document.createElement('div');
        lo.id = psDiv;
        document.body.appendChild(lo);
    }
    lo.style.cssText = 'position:absolute;z-index:1000;background:#fff;border:1px solid #888;max-height:320px;overflow:auto;font-size:12px;' +
        'left:' + lo.style.left + ';top:' + lo.style.top;
    if (poBox) {
        var lr = poBox.getBoundingClientRect();
        lo.style.left = (lr.left + window.pageXOffset) + 'px';
        lo.style.top = (lr.bottom + window.pageYOffset) + 'px';
    }
    lo.innerHTML = '';
    return lo;
}

function fC_Row(poTable, pa_Cells, psTag) {
    var lo_Row = poTable.insertRow(-1);
    for (var i = 0; i < pa_Cells.length; i++) {
        var lo_Cell = document.createElement(psTag || 'td');
        lo_Cell.textContent = pa_Cells[i];
        lo_Cell.style.padding = '1px 6px';
        lo_Row.appendChild(lo_Cell);
    }
    return lo_Row;
}

// Puts a picked value in its box; then posts the page back (pbPost) or tells the box's own
// handlers that it changed.
function fC_Picked(poBox, psValue, pbPost) {
    poBox.value = psValue;
    if (pbPost === true || pbPost === 'true') fC_PostBack(poBox.name, '');
    else fC_Changed(poBox);
}

// ---- Rows ticked in a list for its batch change (hidSelectedRow: each ID after a Chr(254)) ----
function SaveSelectedIds(psControl, psID, e, pbHover) {
    e = e || window.event;
    if (pbHover && !(e && e.ctrlKey)) return;
    var lo_Hidden = fC_El('hidSelectedRow');
    if (!lo_Hidden) return;
    var lo = fC_El(psControl), lo_Row = lo;
    while (lo_Row && lo_Row.tagName != 'TR') lo_Row = lo_Row.parentNode;
    var la_IDs = lo_Hidden.value == '' ? [] : lo_Hidden.value.substring(1).split('\u00fe');
    var li = la_IDs.indexOf(psID);
    var lbBox = lo && lo.type == 'checkbox';
    var lbOn = lbBox ? lo.checked : (pbHover || li < 0);
    if (lbOn && li < 0) la_IDs.push(psID);
    if (!lbOn && li >= 0) la_IDs.splice(li, 1);
    lo_Hidden.value = la_IDs.length ? '\u00fe' + la_IDs.join('\u00fe') : '';
    if (lo_Row && !lbBox) lo_Row.style.backgroundColor = lbOn ? '#c8dcf5' : '';
}

// The one match list serves the control that asks for it last: it opens beside that control. (A
// class D helper in the list of calls; ten full-list pickers call it before GetFullList.)
var goC_ListOwner = null;
function SwapListMatch(poControl) {
    goC_ListOwner = poControl;
}

// ---- The full list (ListHandler.ashx): a pick goes into the box, column piColumn of the row into
// the hidden field psHidden ----
function GetFullList(psQuery, psDiv, psBox, pbPost, psHidden, piColumn) {
    goC_ListOwner = goC_ListOwner || fC_El(psBox);
    fC_ListPage(gs_NavSiteRoot + 'ListHandler.ashx?' + psQuery, psDiv, psBox, pbPost, psHidden, piColumn);
}

function fC_ListPage(psUrl, psDiv, psBox, pbPost, psHidden, piColumn) {
    var la;
    try { la = JSON.parse(fC_Ask(psUrl)); } catch (e) { la = []; }
    var lo_Box = fC_El(psBox), lo_Div = fC_ListBox(psDiv, goC_ListOwner);
    goC_ListOwner = null;
    var lo_Close = document.createElement('a');
    lo_Close.href = '#'; lo_Close.textContent = 'Close';
    lo_Close.onclick = function () { lo_Div.style.display = 'none'; return false; };
    lo_Div.appendChild(lo_Close);
    if (la.length < 2) { lo_Div.appendChild(document.createTextNode(' No items')); return; }
    var lo_Table = document.createElement('table');
    lo_Div.appendChild(lo_Table);
    var la_Keys = Object.keys(la[1]);
    fC_Row(lo_Table, la_Keys, 'th');
    for (var i = 1; i < la.length; i++) {
        var la_Values = la_Keys.map(function (k) { return la[i][k]; });
        var lo_Row = fC_Row(lo_Table, la_Values);
        lo_Row.style.cursor = 'pointer';
        lo_Row.onclick = (function (pa) {
            return function () {
                lo_Div.style.display = 'none';
                if (psHidden && fC_El(psHidden)) fC_El(psHidden).value = pa[piColumn] == null ? '' : pa[piColumn];
                if (lo_Box) fC_Picked(lo_Box, pa[0], pbPost);
            };
        })(la_Values);
    }
    // PageData: "pages,current"; the handler hands out the other pages of the same list.
    var la_Pages = String(la[0].PageData || '1,1').split(',');
    for (var p = 1; p <= Number(la_Pages[0]) && la_Pages[0] > 1; p++) {
        var lo_Page = document.createElement('a');
        lo_Page.href = '#'; lo_Page.textContent = ' ' + p;
        if (p == la_Pages[1]) lo_Page.style.fontWeight = 'bold';
        lo_Page.onclick = (function (pi) {
            return function () { fC_ListPage(gs_NavSiteRoot + 'ListHandler.ashx?PageNumber=' + pi, psDiv, psBox, pbPost, psHidden, piColumn); return false; };
        })(p);
        lo_Div.appendChild(lo_Page);
    }
}

// ---- Type-ahead on the engines (TimeExpense/Script/*_Engine.aspx): the matches of the session's list
// psSnName; a pick puts the ID in the box and part piPart of the item ("ID |. Name |. ...") in psHidden ----
function GetItemsGeneral(poBox, e, psEngine, psSnName, pbPost, p6, p7, psHidden, piPart) {
    e = e || window.event;
    // Left with a value typed, the box posts back as a pick does (hideListbox).
    poBox.bC_Post = pbPost === true || pbPost === 'true';
    var lo_Div = fC_El('divTypeAhead');
    if (e && (e.keyCode == 9 || e.keyCode == 13 || e.keyCode == 27 || poBox.value.trim() == '')) {
        if (lo_Div) lo_Div.style.display = 'none';
        return;
    }
    var lsTyped = poBox.value;
    fC_Ask(psEngine + 'ids=' + encodeURIComponent(lsTyped) + '&SnName=' + encodeURIComponent(psSnName), null, function (psText) {
        if (poBox.value != lsTyped) return;
        var la;
        try { la = JSON.parse(psText); } catch (x) { la = []; }
        lo_Div = fC_ListBox('divTypeAhead', poBox);
        if (la.length == 0) { lo_Div.style.display = 'none'; return; }
        var lo_Table = document.createElement('table');
        lo_Div.appendChild(lo_Table);
        la.forEach(function (po_Item) {
            var lo_Row = fC_Row(lo_Table, [po_Item.ID]);
            lo_Row.style.cursor = 'pointer';
            lo_Row.onmousedown = function () {
                var la_Parts = String(po_Item.ID).split(' |. ');
                lo_Div.style.display = 'none';
                if (psHidden && fC_El(psHidden)) fC_El(psHidden).value = la_Parts[piPart] == null ? '' : la_Parts[piPart].trim();
                // A purchase order's or vendor bill's item: its kind (the third part) ticks the Service box for a Service.
                if (fC_El('chkdServiceOrExp') && /^(Service|Expense)$/.test((la_Parts[2] || '').trim())) fC_El('chkdServiceOrExp').checked = la_Parts[2].trim() == 'Service';
                fC_Picked(poBox, la_Parts[0].trim(), pbPost);
            };
        });
    });
}

// ---- Pop-ups and the pages that opened them ----
// The opener posts itself back so that it shows what the pop-up changed.
function RefreshOpener() {
    fC_PostBack('cmdRefresh_Click', '');
}

// The invoice template pop-up wrote the box: the template is asked about on the box's focus.
function GetCallingObject(psBox) {
    var lo = fC_El('Hdn_CheckTemplateChange');
    if (lo) lo.value = 'true';
}

function js_CheckTemplateChange(poBox, psProjectID, psType) {
    fC_El('Hdn_CheckTemplateChange').value = 'false';
    if (!confirm('Would you like to use the template ' + poBox.value + ' for the ' + psType + ' of ' + psProjectID + ' from now on?')) return;
    fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=UPDATEINVOICETEMPLATE&pIsInvStandardJointOrManual=' + encodeURIComponent(psType) +
        '&pNewInvTemplate=' + encodeURIComponent(poBox.value) + '&pProjectID=' + encodeURIComponent(psProjectID));
}

// The list and folder pop-ups: the picked value into the opener's box (psBox, or psRequestBox
// where the list names it), the cell piIndex of the picked row into the opener's psHidden, and
// the opener posted back when pbSubmit.
function updateWin(psValue, psBox, psViewBy, psRequestBox, poLink, pUnused, pbSubmit, psHidden, piIndex) {
    var lo_Opener = window.opener;
    if (!lo_Opener || lo_Opener.closed) { window.close(); return; }
    var lo_Box = lo_Opener.document.getElementById(String(psRequestBox || psBox).trim());
    if (psHidden && poLink && lo_Opener.document.getElementById(psHidden)) {
        var lo_Row = poLink;
        while (lo_Row && lo_Row.tagName != 'TR') lo_Row = lo_Row.parentNode;
        if (lo_Row && lo_Row.cells[piIndex]) lo_Opener.document.getElementById(psHidden).value = lo_Row.cells[piIndex].textContent.trim();
    }
    if (lo_Box) {
        lo_Box.value = psValue;
        if (pbSubmit === true || pbSubmit === 'true') lo_Opener.fC_PostBack(lo_Box.name, '');
        else lo_Opener.fC_Changed(lo_Box);
    }
    window.close();
}

// ---- Answers that the server reads back ----
// Security profiles: whether the users of the changed profile (or template) take the change too.
function UpdateEmployeeSecurity(psOperation, psText) {
    var lsQuestion = (psOperation == 'SAVE_EMPLOYEE' || psOperation == 'UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE') ? psText :
        'Would you like to update the security of the users who have the `' + psText + '` profile assigned too?';
    var lbYes = lsQuestion != '' && confirm(lsQuestion);
    fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=UPDATEEMPLOYEESECURITY', 'pOperation=' + encodeURIComponent(psOperation) +
        '&yesNo=' + (lbYes ? 'YES' : 'NO') + '&txtTemplate=' + encodeURIComponent(psText) + '&txtEmployee=' + encodeURIComponent(psText));
}

// Billing Review: frees the entries that another session of the user kept, then opens the page again.
function UnlockTEELWithWait() {
    document.body.style.cursor = 'wait';
    fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=RESETCURRENTBRIDSESSION');
    window.location.href = window.location.href;
}

// To-Do: the hours typed in the task's time entry boxes are saved as a time entry before the task
// (pbOnly: the entry alone); the task's save goes on only when the entry was saved or none was asked.
function OpenTEDialog(pbOnly) {
    var lo_Hours = fC_El('txtHoursTE');
    if (!lo_Hours) return true;
    if (lo_Hours.value.trim() == '') {
        if (pbOnly) { alert('Please enter the hours of the time entry.'); return false; }
        return true;
    }
    if (!confirm('Would you like to save a time entry of ' + lo_Hours.value + ' hours for this task?')) return !pbOnly;
    var lsAnswer = fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=FP_SAVETODO_TE' +
        ['pTEdate=txtDateTE', 'pEmployeeID=txtEmployeeTE', 'pActivityID=txtActivityTE', 'paHours=txtHoursTE', 'pProjectID=txtProjectTE', 'pDescription=txtDescTE', 'pMemo=txtMemoTE']
            .map(function (s) { var la = s.split('='); return '&' + la[0] + '=' + encodeURIComponent(fC_El(la[1]) ? fC_El(la[1]).value : ''); }).join(''));
    if (lsAnswer != 'true') { alert(lsAnswer || 'The time entry could not be saved.'); return false; }
    lo_Hours.value = '';
    return true;
}

// Custom Labels: the picked field (table caption||field) and its label settings
// (caption||mask||type||size||UI type||list), whose boxes the page opens for editing.
function fillCustomLabels(psSettings, psField, psTree) {
    var la_Field = psField.split('||'), la = psSettings.split('||');
    document.getElementsByName('lblTableName')[0].value = la_Field[0];
    document.getElementsByName('lblFieldName')[0].value = la_Field[1];
    var la_Boxes = ['txtcaption', 'txtMask', 'cmbDataType', 'txtSize', 'cmbUIType', 'cmbCustomList', 'cmbMask'];
    for (var i = 0; i < la_Boxes.length; i++) {
        var lo = fC_El(la_Boxes[i]);
        if (!lo) continue;
        if (i < 6) lo.value = la[i] || '';
        lo.disabled = false;
    }
}

function GetTreeVwNodeId(e) {
    return true;
}

// The fields that several tables share (state, zip, phone, fax, ...) may change in all of them.
function chkIsGlobal(psOperation) {
    var lsField = document.getElementsByName('lblFieldName')[0].value;
    var lbAll = lsField != '' && !/^(Other|Custom)/i.test(lsField) &&
        confirm('Would you like to ' + (psOperation == 'reset' ? 'reset' : 'update') + ' the ' + lsField + ' label of all the tables that have it?');
    fC_El('hidoprstatus').value = lbAll ? '1' : '0';
    return true;
}

// Global Settings: ticking auto-approval may approve the entries already made too.
function chkTEAutoConfirmation(psType) {
    var lo = window.event ? window.event.target : null;
    fC_El('HiddenTETab').value = (lo && lo.checked && confirm('Would you like to approve the existing unapproved ' + (psType == 'TIME' ? 'time' : 'expense') + ' entries too?')) ? '1' : '0';
    return true;
}

function chkBlankInvMsg(psMessage) {
    fC_El('HiddenField1').value = confirm(psMessage) ? 'True' : 'False';
}

// Employee and vendor save: the web user mark and the fee schedules that follow the cost rate.
function GiveConfirmation(psMayUpdate) {
    var lo_Rate = fC_El('txtEmpCR'), lo_Previous = fC_El('hdnPreviousCostRateValue');
    var lbRateChanged = lo_Rate && lo_Previous && lo_Previous.value != '' && lo_Previous.value != lo_Rate.value.trim();
    if (fC_El('hdnConfirmStatus')) fC_El('hdnConfirmStatus').value = (lbRateChanged && fC_El('hdnFSDirectMulti').value == 'true' && psMayUpdate == 'true' &&
        confirm('The cost rate changed. Would you like to update the fee schedules that use it?')) ? 'true' : 'false';
    if (fC_El('hdnRemoveUser') && fC_El('chkWebUser')) fC_El('hdnRemoveUser').value = fC_El('chkWebUser').checked ? 'false' : 'true';
    return true;
}

function ConfirmUnmarkingWebUser() {
    var lo_Box = fC_El('chkWebUser'), lo = fC_El('hdnConfirmUnmarkingWebUser');
    if (lo_Box && lo) lo.value = lo_Box.checked ? 'false' : (lo_Box.defaultChecked && confirm('Would you like to remove the web user access of this employee?') ? 'true' : '');
    return true;
}

function getFeeScheduleDetail() {
    var lo_Rate = fC_El('txtEmpCR'), lo_Previous = fC_El('hdnPreviousCostRateValue');
    if (lo_Previous && lo_Previous.value == '') lo_Previous.value = lo_Rate.defaultValue.trim();
    fC_El('hdnFSDirectMulti').value = fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=GETFEESCHEDULEDETAIL&employeeID=' + encodeURIComponent(fC_El('txtEmpID').value)) == 'true' ? 'true' : 'false';
}

// Project edit: changes of a main project that its phases may take too.
function chkProAddrsss(poBox, piField, psMessage) {
    fC_El('hdnMainProjAddress').value = confirm(psMessage) ? 'True' : 'False';
    return true;
}

var gsC_PreviousStatus = null;
function fp_getPrvPrjPhaseStatus(poStatus) {
    if (gsC_PreviousStatus == null) gsC_PreviousStatus = poStatus.value;
}

function fillProPhaseStatus(poBox) {
    var lsField = poBox.id == 'cmbStatus' ? 'hdnPrjPhasesStatusChange' : (poBox.id == 'txtContractAmt' ? 'hdnContractAmountPhaseChanged' : 'hdnPrjPhasesCustomInvoicenoChange');
    var lsWhat = poBox.id == 'cmbStatus' ? 'status' : (poBox.id == 'txtContractAmt' ? 'contract amount' : 'invoice number settings');
    fC_El(lsField).value = confirm('Would you like the ' + lsWhat + ' of this project to be applied to all its phases?') ? 'True' : 'False';
}

function chkProPhaseStatus() {
    var lo = fC_El('cmbStatus'), lo_Flag = fC_El('hdnPrjPhasesStatusChange');
    if (lo && lo_Flag && lo_Flag.value == '' && gsC_PreviousStatus != null && lo.value != gsC_PreviousStatus) fillProPhaseStatus(lo);
}

// The project's history: the changed field and its earlier value (Client is the first of the
// trail's slots: Client, ProjectManager, PONumber, SFS, EFS, Term, ProjectDueDate).
function trackProjectchange(psField) {
    var la_Slots = ['Client', 'ProjectManager', 'PONumber', 'SFS', 'EFS', 'Term', 'ProjectDueDate'];
    var la_Boxes = { Client: 'txtClientAjax' };
    var lo_Fields = fC_El('hdnProjectChangeTrackFields'), lo_Values = fC_El('hdnProjectChangeTrackPrevValues');
    var la_Fields = (lo_Fields.value == '' || lo_Fields.value == 'False') ? [] : lo_Fields.value.split('\u00fe');
    if (la_Fields.indexOf(psField) >= 0) return;
    la_Fields.push(psField);
    var la_Values = lo_Values.value == '' ? la_Slots.map(function () { return ''; }) : lo_Values.value.split('\u00fe');
    la_Values[la_Slots.indexOf(psField)] = fC_El(la_Boxes[psField]).defaultValue;
    lo_Fields.value = la_Fields.join('\u00fe');
    lo_Values.value = la_Values.join('\u00fe');
}

function contractAmt() {
    if (fC_El('hdnContractAmountChanged')) fC_El('hdnContractAmountChanged').value = 'True';
}

// Purchase order: making a PO with received items inactive asks first (1 yes, 2 no, 0 active again).
function MsgInCaseChangedToInactivePO(psLabel) {
    var lo = fC_El('ChkIsActive');
    fC_Field('HiddenInActivePO').value = lo.checked ? '0' : (confirm('This ' + psLabel + ' has received items. Would you like to make it inactive?') ? '1' : '2');
}

function ShowBudgetScreenOnSave() {
    fC_Field('HiddenShowBudget').value = confirm('Would you like to open the new budget?') ? '1' : '0';
}

// Find: the search takes a keyword line only when its box is ticked; typing a keyword ticks it.
// Picking a field in the list searches that field (Field, not All Fields).
function CheckMe() {
    for (var i = 1; i <= 5; i++) {
        if (fC_El('txt_keyword' + i).value != '') fC_El('ckb_' + i).checked = true;
    }
}
function CheckMe_ddl() { fC_El('chk_optall_1').checked = true; }

// ---- The simple time card and expense log: the focused day cell's memo and options ----
var goC_Cell = null, gbC_CellLocked = false;
function fC_CellPart(psPart) {
    var la = goC_Cell ? goC_Cell.name.match(/[HA](\d+)$/) : null;
    return la ? fC_Sibling(goC_Cell, psPart + la[1]) : null;
}

function SimpleTEOnFocus(poCell, psFlag) {
    goC_Cell = /\$H\d+$/.test(poCell.name) ? poCell : null;
    gbC_CellLocked = !!psFlag;
    var lo_Memo = fC_CellPart('TEMemo'), lo_Options = fC_CellPart('hdnSTCMoreOptions');
    if (lo_Memo && fC_El('txtMemo')) fC_El('txtMemo').value = lo_Memo.value;
    if (!lo_Options) return;
    var la = lo_Options.value.split('|');
    if (fC_El('chkBillable')) fC_El('chkBillable').checked = la[0] == '-1' || la[0] == '1' || la[0] == 'True';
    if (fC_El('chkOT')) fC_El('chkOT').checked = la[1] == '-1' || la[1] == '1' || la[1] == 'True';
    if (fC_El('chkXtra')) fC_El('chkXtra').checked = la[2] == '-1' || la[2] == '1' || la[2] == 'True';
    if (fC_El('txtBHrs')) fC_El('txtBHrs').value = la[4] || '';
}

function txtMemoOnChange(poMemo) {
    var lo = fC_CellPart('TEMemo');
    if (lo && !gbC_CellLocked) lo.value = poMemo.value;
}

// TEBill|TEOT|TEXtraWork|TEBillStatus|TEHours
function chkOnClickSTCMoreOptions() {
    var lo = fC_CellPart('hdnSTCMoreOptions');
    if (!lo || gbC_CellLocked) return;
    var la = lo.value.split('|');
    while (la.length < 5) la.push('');
    la[0] = fC_El('chkBillable').checked ? '-1' : '0';
    la[1] = fC_El('chkOT').checked ? '-1' : '0';
    la[2] = fC_El('chkXtra').checked ? '-1' : '0';
    if (la[3] == '') la[3] = 'N';
    la[4] = fC_El('txtBHrs') ? fC_El('txtBHrs').value : la[4];
    lo.value = la.join('|');
}

function SimpleELOnFocus(poCell, psFlag) {
    goC_Cell = /\$[HA]\d+$/.test(poCell.name) ? poCell : null;
    gbC_CellLocked = !!psFlag;
    var lo_Memo = fC_CellPart('ELMemo'), lo_Options = fC_CellPart('hdnELMoreOptions');
    if (lo_Memo && fC_El('txtMemo')) fC_El('txtMemo').value = lo_Memo.value;
    if (!lo_Options) return;
    var la = lo_Options.value.split('|');
    var la_Boxes = { chkReimb: 0, chkPaid: 1, chkApproved: 3, chkBillable: 4, chkCostIncludesPurchaseTax: 6 };
    for (var k in la_Boxes) if (fC_El(k)) fC_El(k).checked = la[la_Boxes[k]] != null && la[la_Boxes[k]] != '' && la[la_Boxes[k]] != '0';
}

function txtMemoOnChangeEL(poMemo) {
    var lo = fC_CellPart('ELMemo');
    if (lo && !gbC_CellLocked) lo.value = poMemo.value;
}

// Reimb|Paid|Xtra|Approval|Billable|ELBilled|PurchTaxFlag|PurchTaxRate
function chkMoreOptionsOnChangeEL(poBox) {
    var lo = fC_CellPart('hdnELMoreOptions');
    if (!lo || gbC_CellLocked) return;
    var la = lo.value.split('|');
    while (la.length < 8) la.push('');
    var li = { chkReimb: 0, chkPaid: 1, chkApproved: 3, chkBillable: 4, chkCostIncludesPurchaseTax: 6 }[poBox.id];
    if (li == null) return;
    la[li] = poBox.checked ? (li == 3 ? '2' : '-1') : '0';
    lo.value = la.join('|');
}

// ---- Postbacks that the server handles ----
// Payment and credit memo: un-applying an invoice's amount reverts its disbursements.
function ShowConfirmation(pAmount, psInvoice) {
    var lo = typeof pAmount == 'string' ? fC_El(pAmount) : pAmount;
    if (confirm('The amount applied to invoice ' + psInvoice + ' will be reverted. Would you like to continue?')) fC_PostBack(lo.name, psInvoice);
}

// Payment and credit memo invoices: a ticked row with an amount shows its Details icon (the
// disbursement window), also when the page opens on such rows.
function fC_Num(ps) { var ln = parseFloat(String(ps).replace(/[^0-9.\-]/g, '')); return isNaN(ln) ? 0 : ln; }
function ShowDetailsIcon() {
    var lo = document.querySelectorAll('[name$="$imgDetails"]');
    for (var i = 0; i < lo.length; i++) {
        var lo_Chk = fC_Sibling(lo[i], 'chkSelInv') || fC_Sibling(lo[i], 'chkSel'), lo_Amt = fC_Sibling(lo[i], 'txtAmntApp');
        lo[i].style.visibility = lo_Chk && lo_Chk.checked && lo_Amt && fC_Num(lo_Amt.value) > 0 ? 'visible' : 'hidden';
    }
}
window.addEventListener('load', function () { if (fC_El('grdApplyPayments') || fC_El('gridP')) ShowDetailsIcon(); });
// Payment: the amount typed less what the ticked invoices but poExcept hold (null while none is
// typed); txtrem keeps it, which the save books as a retainer.
function fC_PayUnused(poExcept) {
    if (fC_El('txtAmount').value.trim() == '') return null;
    var ln = fC_Num(fC_El('txtAmount').value), lo = document.querySelectorAll('[name$="$txtAmntApp"]');
    for (var i = 0; i < lo.length; i++) if (lo[i] != poExcept && fC_Sibling(lo[i], 'chkSelInv').checked) ln -= fC_Num(lo[i].value);
    return ln;
}
function fillRemainder() { var ln = fC_PayUnused(null); fC_El('txtrem').value = ln == null ? '' : Math.max(0, ln).toFixed(2); }
// A number typed takes the company's decimal places for its kind (Amount, Rate).
function EnforceNumberOfGlobalDecimals(po, psKind) {
    var ln = parseFloat(po.value.replace(new RegExp('[^0-9\\-' + (window.decChar || '.') + ']', 'g'), '').replace(window.decChar || '.', '.'));
    if (!isNaN(ln)) po.value = ln.toFixed(parseInt(psKind == 'Rate' ? window.jsg_decPlacesRates : window.jsg_decPlacesAmount) || 2).replace('.', window.decChar || '.');
}
// A ticked invoice takes the unused amount up to its balance (the balance while no amount is typed).
function CheckApplyPayment(psBox, pBalance, pUnused, psAmount, psImage) {
    var lo_Amt = fC_El(psAmount), ln = fC_PayUnused(lo_Amt);
    lo_Amt.value = fC_El(psBox).checked ? (ln == null ? fC_Num(pBalance) : Math.max(0, Math.min(fC_Num(pBalance), ln))).toFixed(2) : '';
    fillRemainder();
}
// Auto Apply spreads the amount over the invoices in their order; unticked, it clears them.
function AutoApply() {
    var ln = fC_El('chkAutoApply').checked ? fC_Num(fC_El('txtAmount').value) : 0, lo = document.querySelectorAll('[name$="$chkSelInv"]');
    for (var i = 0; i < lo.length; i++) {
        var m = /CheckApplyPayment\('[^']*','([^']*)'/.exec(lo[i].getAttribute('onclick') || ''), ln_Apply = Math.max(0, Math.min(ln, m ? fC_Num(m[1]) : 0));
        lo[i].checked = ln_Apply > 0;
        fC_Sibling(lo[i], 'txtAmntApp').value = ln_Apply > 0 ? ln_Apply.toFixed(2) : '';
        ln -= ln_Apply;
    }
    fillRemainder();
}
// Payment: the Previous Payments image shows or hides the previous payments, which the server
// hides (divPreviousPayment); without the right, the server gives the image its alert instead.
window.addEventListener('load', function () {
    var lo = fC_El('imgbtnPaymentgrid'), lo_Div = fC_El('divPreviousPayment');
    if (lo && lo_Div && !lo.getAttribute('onclick')) lo.onclick = function () { lo_Div.style.visibility = 'visible'; lo_Div.style.display = lo_Div.style.display == 'none' ? 'inline' : 'none'; };
});

// Payment: the client or project typed in its box loads its open invoices.
function onclicklist2() {
    var lo = window.event ? window.event.target : null;
    if (lo && lo.value != lo.defaultValue) fC_PostBack(lo.name, '');
}

// Submit: the reviewer list serves the "submit to" choice only.
function EnableRB() {
    var lo = fC_El('cmbEmp');
    if (lo) lo.disabled = !(fC_El('rbSubmitTo') && fC_El('rbSubmitTo').checked);
}

function UpdateExpenseCost(psBox, psHidden) {
    fC_El(psHidden).value = fC_El(psBox).value;
}

// The expense log's save prefers a box's hdnActual… field (the entry's stored value, or the cost of
// the expense picked) to the box: a value typed goes there too, and the focused cost box shows the
// field's whole value again.
function fp_SaveActualValues(poBox) {
    var lo = fC_El({ txtUnits: 'hdnActualUnits', txtForeignCost: 'hdnActualForeignCost', txtMU: 'hdnActualMU', txtchgAmt: 'hdnActualChargeAmt', txtForeignAmount: 'hdnActualForeignAmount' }[poBox.id]);
    if (lo) lo.value = poBox.value;
}

function ShowActualCostOnFocus(poBox, pbShow, psHidden) {
    if (pbShow && fC_El(psHidden) && fC_El(psHidden).value != '') poBox.value = fC_El(psHidden).value;
}

// A manual invoice line ('new': the changed box's row of txtNew… boxes): units x rate give the
// amount, or the amount typed over the units the rate (pbAmount); then the server totals the lines,
// as the row's % complete and tax boxes have it do, and the focus goes on to psNext.
function chkAmountOnChange(psRow, psKind, psNext, pbAmount) {
    var lo = window.event.target, lf = function (s) { return fC_Sibling(lo, 'txtNew' + s); };
    if (pbAmount && fC_Num(lf('Units').value) != 0) {
        lf('Rate').value = fC_Num(lf('Amount').value) / fC_Num(lf('Units').value);
        EnforceNumberOfGlobalDecimals(lf('Rate'), 'Rate');
    } else if (!pbAmount && lf('Units').value.trim() != '' && lf('Rate').value.trim() != '') {
        lf('Amount').value = fC_Num(lf('Units').value) * fC_Num(lf('Rate').value);
        EnforceNumberOfGlobalDecimals(lf('Amount'), 'Amount');
    }
    fC_El('hdnContrilIdToFocus').value = psRow + '_' + psNext;
    fC_PostBack('lnkAddItem', 'DontAddRow');
}

function calculateValues(psField) {
    fC_PostBack('calTotalAmt', psField);
}

function checkStatus(psHidden) {
    fC_El(psHidden).value = 'True';
}

// The time/expense review grids: a row whose approval box is back where it was needs no new
// workflow step ("99"); a changed row does.
function fp_setRowHdnApprovalStatus_OnCheckChange(poBox, psWas) {
    var lo = fC_Sibling(poBox, 'HdnApprovalSatus');
    if (lo) lo.value = (poBox.checked == (psWas == 'True')) ? '99' : '';
    return true;
}

function fp_setRowHdnApprovalStatus_OnSelectAll(psHeader, psBox, psGrid, piColumn, psHidden) {
    var lo_Grid = fC_El(psGrid);
    if (!lo_Grid) return;
    var la = lo_Grid.querySelectorAll('input[type=checkbox][name$="$' + psBox + '"]');
    for (var i = 0; i < la.length; i++) {
        var lo = fC_Sibling(la[i], psHidden);
        if (lo) lo.value = la[i].checked == la[i].defaultChecked ? '99' : '';
    }
}

// ---- Rate boxes that the server keeps as given: the time card's and the Timer's bill and cost
// rates (the entry's own rate lookup) and the expense log's cost (the expense code's), filled when
// the employee, project, activity or expense code is chosen ----
function fC_Rates(pa_Boxes, pfKeys, psBill, psCost) {
    var lfFill = function () {
        var la = pfKeys();
        if (!la[0] || !la[1] || !la[2]) return;
        fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=GETTIMEENTRYRATES&EmployeeID=' + encodeURIComponent(la[0]) + '&ProjectID=' +
            encodeURIComponent(la[1]) + '&ActivityID=' + encodeURIComponent(la[2]) + '&OT=' + (fC_El('chkOT') && fC_El('chkOT').checked), null, function (psText) {
                var la_Rates = psText.split('|');
                if (la_Rates.length != 2) return;
                fC_El(psBill).value = la_Rates[0];
                fC_El(psCost).value = la_Rates[1];
            });
    };
    pa_Boxes.forEach(function (s) { if (fC_El(s)) fC_El(s).addEventListener('change', lfFill); });
    if (fC_El(psBill).value == '' && fC_El(psCost).value == '') lfFill();
}

window.addEventListener('DOMContentLoaded', function () {
    var lfV = function (s) { return fC_El(s) ? fC_El(s).value.trim() : ''; };
    if (fC_El('txtTEBillRate') && fC_El('txtTECostRate') && fC_El('txtEmpProj2')) {
        // The time card: view by employee or vendor holds the employee first, by project the project.
        fC_Rates(['txtEmpProj', 'txtEmpProj2', 'txtActivity', 'chkOT'], function () {
            var lbByProject = fC_El('cmbViewBy') && fC_El('cmbViewBy').selectedIndex == 1;
            return lbByProject ? [lfV('txtEmpProj2'), lfV('txtEmpProj'), lfV('txtActivity')] : [lfV('txtEmpProj'), lfV('txtEmpProj2'), lfV('txtActivity')];
        }, 'txtTEBillRate', 'txtTECostRate');
    } else if (fC_El('txtBR') && fC_El('txtCR') && fC_El('txtempproj2')) {
        // The Timer: txtempProj the project, txtempproj2 the employee.
        fC_Rates(['txtempProj', 'txtempproj2', 'txtActivity', 'chkOT'], function () {
            return [lfV('txtempproj2'), lfV('txtempProj'), lfV('txtActivity')];
        }, 'txtBR', 'txtCR');
    } else if (fC_El('txtForeignCost') && fC_El('txtExpense') && fC_El('txtCost')) {
        var lfCost = function () {
            if (lfV('txtExpense') == '') return;
            fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=GETEXPENSECOST&ExpID=' + encodeURIComponent(lfV('txtExpense')), null, function (psCost) {
                if (psCost == '') return;
                ['txtForeignCost', 'txtCost', 'hdnActualForeignCost'].forEach(function (s) { if (fC_El(s)) fC_El(s).value = psCost; });
            });
        };
        fC_El('txtExpense').addEventListener('change', lfCost);
        if (lfV('txtForeignCost') == '' && lfV('txtCost') == '') lfCost();
    }
});

// ---- Full-list pickers: the values that a list's query takes from the page, and where the list opens ----
// The value of the box psID, as the list's query takes it (&cPID=, &cEID=).
function returnValue(psID) { return encodeURIComponent(fC_El(psID).value); }
// The project-control switch of the list's query (&PC=). The allocation pages hold none: an empty
// PC, which the lists read as on (frmList.aspx.vb:45-47).
function returnPCVal() { return ''; }
// The full list that GetFullList has just filled opens under the control named ('#id').
function swapDivFullList(psSelector) {
    var lo = document.querySelector(psSelector), lo_Div = fC_El('divFullList');
    if (!lo || !lo_Div) return;
    var lr = lo.getBoundingClientRect();
    lo_Div.style.left = (lr.left + window.pageXOffset) + 'px';
    lo_Div.style.top = (lr.bottom + window.pageYOffset) + 'px';
}

// ---- The Timer's stop watch (TimeExpense/WbfrmTimer.aspx, its Start and Stop links) ----
// Start counts on from the time shown in the time box (hh:mm:ss); from 00:00:00 it keeps the
// moment in txtStartTime (h:mm:ss AM, the entry's start time that Log reads). Stop writes the
// elapsed time into txtTime in hours, rounded up to the minimum time increment (txtMinTimeIncrement,
// in minutes), which Log stores. Both keep their links from posting back.
var stopWatch = {
    mnBase: 0, mnStart: 0, moTick: null,
    elapsed: function () { return this.mnBase + (this.moTick ? Date.now() - this.mnStart : 0); },
    show: function () {
        var ln = Math.floor(this.elapsed() / 1000), lf = function (n) { return (n < 10 ? '0' : '') + n; };
        fC_El('time').value = lf(Math.floor(ln / 3600)) + ':' + lf(Math.floor(ln / 60) % 60) + ':' + lf(ln % 60);
    },
    start: function () {
        if (this.moTick) return false;
        var la = fC_El('time').value.split(':'), ld = new Date();
        this.mnBase = la.length == 3 ? ((+la[0] * 60 + +la[1]) * 60 + +la[2]) * 1000 || 0 : 0;
        if (this.mnBase == 0)
            fC_El('txtStartTime').value = (ld.getHours() % 12 || 12) + ':' + ('0' + ld.getMinutes()).slice(-2) + ':' + ('0' + ld.getSeconds()).slice(-2) + (ld.getHours() < 12 ? ' AM' : ' PM');
        this.mnStart = Date.now();
        this.moTick = setInterval(function () { stopWatch.show(); }, 1000);
        this.show();
        return false;
    },
    stop: function () {
        if (!this.moTick) return false;
        this.mnBase = this.elapsed();
        clearInterval(this.moTick); this.moTick = null;
        this.show();
        var lnIncr = parseFloat(fC_El('txtMinTimeIncrement').value) || 0, lnMin = this.mnBase / 60000;
        if (lnIncr > 0) lnMin = Math.ceil(lnMin / lnIncr) * lnIncr;
        fC_El('txtTime').value = (lnMin / 60).toFixed(2);
        return false;
    }
};

// ---- Type-ahead boxes, and the payment's check before its save ----
// The boxes' lists are those that the pages keep in the session (GetItems and its variants name
// them, or they follow from the page, the box and its view), shown by GetItemsGeneral. The project
// engine answers any session list by its name, as the to-do pages ask it (frmTasks:
// GetItemsExistingTasks with Proj_Engine.aspx and TasksGetExisting; ToDo_TasksNew: the same list
// without the engine).
var gsC_ListEngine = gs_NavSiteRoot + 'TimeExpense/Script/Proj_Engine.aspx?';

function GetItems(poBox, e, psSnName, pbPost) {
    if (psSnName) GetItemsGeneral(poBox, e, gsC_ListEngine, psSnName, pbPost);
}

// The purchase orders' lists ("POID |. number | vendor") match the number; a pick's POID goes into
// HiddenFieldPOID, from which the page takes the order as from its full list.
function GetItemsExistingPO(poBox, e, psSnName, pbPost) {
    GetItemsGeneral(poBox, e, gsC_ListEngine + 'matchbyname=true&', psSnName, pbPost, null, null, 'HiddenFieldPOID', 0);
}

// PO Clone's boxes hand GetItems the text they had last (unused here).
var PrevTextCli = '', PrevTextVendor = '', PrevTextPO = '';

// The to-do pages' existing tasks ("ToDoID |. subject | priority | owner | assigned") match the
// subject; a pick's ToDoID goes into hdnCloneFromGuid, from which the page fills the task.
function GetItemsExistingTasks(poBox, e, psEngine, psSnName, pbPost) {
    if (!/Engine\.aspx/i.test(psEngine)) { pbPost = psSnName; psSnName = psEngine; }
    GetItemsGeneral(poBox, e, gsC_ListEngine + 'matchbyname=true&', psSnName, pbPost, null, null, 'hdnCloneFromGuid', 0);
}

// A box of the calendar's time entry: the pick's name (part piPart) goes into psName.
function BindScriptToProjectTextBox(poBox, e, psSnName, pbPost, po6, po7, psName, piPart) {
    GetItemsGeneral(poBox, e, gsC_ListEngine, psSnName, pbPost, po6, po7, psName, piPart);
}

// The lists of the simple time card, the simple expense log and the expense log, by the box (a
// row's box by its own ID: gridTESimple_ctl02_txtProjectID_0) and the view (employee or vendor;
// the expense log's also project). The boxes outside the grid post back, their TextChanged fills
// the lists of the others. The employees and vendors that the expense logs keep no list of yet
// come from the engine ("tn=E&|list": its table, kept in the list where the page has none).
function GetItemsTE(poBox, psViewBy, e) {
    var li = fC_El(psViewBy) ? fC_El(psViewBy).selectedIndex : 0;
    var lo_Lists = {
        SimpleTE: { txtEmpProj: ['TcSTEmployeeTableAJAX', 'TcSTEmpVenTableAJAX'][li], txtProjectID: 'TcSTProjectTableAJAX', txtProjectName: 'TcSTProjectNameTableAJAX', txtActivityID: 'TcSTActivityTableAJAX' },
        SimpleEL: { txtEmpProj: ['tn=E&|', 'tn=V&|'][li], txtProjectID: 'ELSTProjectTableAJAX', txtProjectName: 'ELSTProjectNameTableAJAX', txtExpID: 'ExpenseTableAJAX' },
        EL1: { txtEmpProj: ['tn=E&|ExpEmployeeTableAJAX', 'ExpProjectTableAJAX', 'tn=V&|ExpVendorTableAJAX'][li], txtEmpProj2: li == 1 ? 'ExpEmpVenTableAJAX' : 'ExpProjectTableAJAX', txtExpense: 'ExpenseTableAJAX' }
    }[location.pathname.replace(/^.*\/|\.aspx$/gi, '')] || {};
    var lsBox = (poBox.id.match(/(?:^|_)(txt\w+?)(?:_\d+)?$/) || [])[1], la_List = (lo_Lists[lsBox] || '').split('|');
    if (la_List[0] == '') return;
    // The expense log's expense: "ID |. name |. B |. cost |. markup |. NR"; its markup goes into txtMU.
    GetItemsGeneral(poBox, e, la_List.length > 1 ? gs_NavSiteRoot + 'TimeExpense/Script/EmpVen_Engine.aspx?' + la_List[0] : gsC_ListEngine, la_List.pop(), poBox.name.indexOf('$') < 0,
        null, null, lsBox == 'txtExpense' ? 'txtMU' : '', 4);
}

// Payments: the project box lists the projects; the other box what the view names. The page posts
// both boxes back when they are left (onclicklist2).
function GetItemsPayment(poBox, psViewBy, e) {
    GetItems(poBox, e, poBox.id == 'txtProjectID' ? 'PayProjects' : ['PayClients', 'PayProjects', 'PayInvoices', 'PayReferenceNumbers'][fC_El(psViewBy).selectedIndex], false);
}

// The Timer: employee or vendor, project, activity; the first two post back.
function GetItemsTimer(poBox, e) {
    GetItems(poBox, e, { txtempproj2: 'TimerEmpVenTableAJAX', txtempProj: 'TimerProjectTableAJAX', txtActivity: 'TimerActivityTableAJAX' }[poBox.id], poBox.id != 'txtActivity');
}

// Billing Review: the list of the view chosen (* lists all).
function GetItemsBR(poBox, psViewBy, e) {
    GetItems(poBox, e, 'BRTableAjax', false);
}

// Fee schedules: employees, activities or expenses; the detail's employee posts back.
function GetItemsFS(poBox, psList, e) {
    GetItems(poBox, e, { Emp: 'FeeSchSEmpTable', Act: 'FeeSchActivityTable', Exp: 'FeeSchExpTable' }[psList], poBox.id == 'txtEmp');
}

function GetItemsBudget(poBox, psList, e) {
    GetItems(poBox, e, { txtEmp: 'BudgetEmployeeTableAJAX', txtCreatedby: 'BudgetVenEmpTableAJAX', txtact: 'BudgetActTableAJAX', txtExp: 'BudgetExpTableAJAX' }[poBox.id], true);
}

function GetItemsEstimate(poBox, psList, e) {
    GetItems(poBox, e, { txtcreatedby: 'EstEmployeeTableAJAX', txtact: 'EstActTableAJAX', txtExp: 'EstExpTableAJAX' }[poBox.id], true);
}

function GetItemsProjAssign(poBox, e) {
    GetItems(poBox, e, 'AssignTableAjax', true);
}

function GetItemsClient(poBox, e) {
    GetItems(poBox, e, 'cClientConTableAjax', false);
}

// The allocation and project control pages: the list named, or the one that the page keeps for the
// box (ProjCtrl2EV, ProjCtrl2Proj, ProjCtrl2Act, ProjCtrl2Exp). Where a number stands for the list
// (the allocation's boxes), a pick's kind ("ID |. name |. kind": IsGroup, Expense) goes into the
// box's hidden field (hdnEmployee, hdnActivity), which the save reads.
function GetItemsPC(poBox, e, psSnName, pbPost) {
    GetItemsGeneral(poBox, e, gsC_ListEngine, typeof psSnName == 'string' ? psSnName : 'ProjCtrl2' + { txtEmployee: 'EV', txtProject: 'Proj', txtActivity: 'Act', txtExpense: 'Exp' }[poBox.id], pbPost,
        null, null, typeof psSnName == 'number' ? poBox.id.replace(/^txt/, 'hdn') : '', 2);
}

// Leaving a box closes the list; a box whose type-ahead posts back posts back what was typed in it
// as a pick does (unless a postback is under way). The box is the one left (or named).
function hideListbox(psList, psBox, poBox) {
    var lo_Div = fC_El('divTypeAhead');
    if (lo_Div) lo_Div.style.display = 'none';
    poBox = poBox || (window.event && window.event.type == 'blur' ? window.event.target : fC_El(psBox));
    if (poBox && poBox.bC_Post && poBox.value != poBox.defaultValue && fC_Field('__EVENTTARGET').value == '') fC_PostBack(poBox.name, '');
}
function hideListboxGen(psList, psBox, poBox) { hideListbox(psList, psBox, poBox); }
function hideListboxFS(psList, psBox) { hideListbox(psList, psBox); }
function hideListboxBudg(psList, psBox) { hideListbox(psList, psBox); }
function hideListboxEstimate(psList, psBox) { hideListbox(psList, psBox); }
function hideListboxAssign(psList, psBox) { hideListbox(psList, psBox); }
function hideListboxBR(psList, psBox) { hideListbox(psList, psBox); }
function hideListboxClient(psList, psBox) { hideListbox(psList, psBox); }
function hideTimerListbox(psList, psBox) { hideListbox(psList, psBox); }
function HideListBoxOnClick(poBox) { hideListbox('', '', poBox); }

// The clone pages: an item typed or picked whole ("ID |. Name") keeps its ID.
function gf_HideListBox(psList, psBox, psPage, psSeparator) {
    var lo = fC_El(psBox);
    if (lo && lo.value.indexOf(psSeparator) >= 0) lo.value = lo.value.split(psSeparator)[0].trim();
    hideListbox(psList, psBox);
}

// The list opens under its box wherever the box is (Project Control calls this first).
function adjustAjax() {
}

// To-do: the time entry's lists follow the employee and project typed.
function setProjectControl() {
    fC_Ask(gs_NavSiteRoot + 'MultiPurposeAJAXFunctions.aspx?operation=SETPROJECTCONTROLTODO&currentEmployeeID=' + encodeURIComponent(fC_El('txtEmployeeTE').value) +
        '&currentProjectID=' + encodeURIComponent(fC_El('txtProjectTE').value), null, function () { });
}

// Payments' Save: the save needs the client (or, by the view, the invoice or reference number
// that the box holds; the server's own message).
function SavePaymentRecord() {
    var lo_Label = fC_El('lblClient_Inv_ID');
    if (fC_El('txtInv_ClientID').value.trim() == '') {
        BRINOMEXShowModalAlert('Payment', 'Please specify ' + (fC_El('ddViewBy').selectedIndex == 0 && lo_Label ? lo_Label.textContent.replace(/\s*ID:\s*$/, '') : 'Client') + ' ID or Invoice ID');
        return false;
    }
    return true;
}
