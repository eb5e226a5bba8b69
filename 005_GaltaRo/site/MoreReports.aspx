<%@ Page AutoEventWireup="false" Inherits="GaltaRo.MoreReports" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title>
  <script type="text/javascript" src="_JSScript/ReportCenter.js"></script>
</head>
<body>
  <form id="form1" runat="server">
    <asp:Panel ID="Panelmorereports" runat="server">
    <div id="DivleftTree" runat="server">
    Find report <asp:TextBox ID="txtFind" runat="server" /><br />
    <asp:Panel ID="Panel2" runat="server" />
    <asp:Panel ID="pnlStandardTab" runat="server">Standard</asp:Panel>
    <asp:Panel ID="pnlMemorizedTab" runat="server">Memorized</asp:Panel>
    <asp:Panel ID="pnlFavoritesTab" runat="server">Favorites</asp:Panel>
    <asp:TreeView ID="tv" runat="server" />
    <asp:TreeView ID="tvMemorized" runat="server" PopulateNodesFromClient="false" />
    <asp:TreeView ID="tvFavorites" runat="server" />
    </div>
    <div id="divLegacyView" runat="server"></div>
    <div id="DivRightPanel" runat="server">
    Report <asp:TextBox ID="lblReportName" runat="server" />
    <asp:TextBox ID="lblBQOnline_ReportName" runat="server" Visible="False" /><br />
    <asp:Label ID="Label10" runat="server" Text="Description" /> <asp:TextBox ID="txtReportDescription" runat="server" /><br />
    <asp:DataList ID="DataList1" runat="server"><ItemTemplate><asp:LinkButton ID="link" runat="server" OnClick="lnkSimilar_Click" Text='<%# Eval("ReportName") %>' ToolTip='<%# Eval("FullReportName") %>' CommandArgument='<%# Eval("ReportFileName") %>' /></ItemTemplate></asp:DataList>
    <div id="divFilters" runat="server">
    <asp:Label ID="Label1" runat="server" />
    <asp:CheckBox ID="chk1" runat="server" Text="Date filter 1" /><br />
    <asp:RadioButton ID="opt1a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="opt1o" runat="server" Text="Or" /><br />
    <asp:Label ID="LabelNot1" runat="server" Text="Not" /> <asp:CheckBox ID="chkNOT1" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" Text="Date field" /> <asp:DropDownList ID="cmbField1" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" Text="Date range" /> <asp:DropDownList ID="cmbDate1" runat="server" AutoPostBack="True" /><br />
    <asp:Label ID="lblDateFrom" runat="server" Text="From" /> <asp:TextBox ID="txtDateFrom1" runat="server" /><br />
    To <asp:TextBox ID="txtDateTo1" runat="server" /><br />
    <asp:CheckBox ID="chk2" runat="server" Text="Date filter 2" /><br />
    <asp:RadioButton ID="opt2a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="opt2o" runat="server" Text="Or" /><br />
    <asp:CheckBox ID="chkNOT2" runat="server" Text="Not" /><br />
    Date field <asp:DropDownList ID="cmbField2" runat="server" /><br />
    Date range <asp:DropDownList ID="cmbDate2" runat="server" AutoPostBack="True" /><br />
    From <asp:TextBox ID="txtDateFrom2" runat="server" /><br />
    To <asp:TextBox ID="txtDateTo2" runat="server" /><br />
    </div>
    <div id="divoFilters" runat="server">
    <asp:Label ID="Label7" runat="server" />
    <asp:CheckBox ID="chk3" runat="server" Text="Field filter 1" /><br />
    <asp:RadioButton ID="Opt3a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="Opt3o" runat="server" Text="Or" /><br />
    <asp:Label ID="LabelNot3" runat="server" Text="Not" /> <asp:CheckBox ID="chkNOT3" runat="server" /><br />
    <asp:Label ID="Label8" runat="server" Text="Field" /> <asp:DropDownList ID="cmbField3" runat="server" AutoPostBack="True" /><br />
    <asp:RadioButton ID="OptRange1" runat="server" AutoPostBack="True" Text="Range" /><br />
    <asp:Label ID="Label4" runat="server" Text="From" /> <asp:TextBox ID="TxtFrom1" runat="server" />
    <asp:Image ID="ImgListFrom1" runat="server" />
    <asp:DropDownList ID="cmbFrom3" runat="server" Visible="False" /><br />
    <asp:Label ID="Label5" runat="server" Text="To" /> <asp:TextBox ID="TxtTo1" runat="server" />
    <asp:Image ID="ImgListTo1" runat="server" />
    <asp:DropDownList ID="cmbTo3" runat="server" Visible="False" /><br />
    <asp:Panel ID="pnlOpt1" runat="server" />
    <asp:RadioButton ID="OptDiscrete1" runat="server" AutoPostBack="True" Text="Discrete items" /><br />
    <asp:Label ID="Label6" runat="server" Text="Items" /> <asp:TextBox ID="txtDiscrete1" runat="server" />
    <asp:ImageButton ID="btnSelectItems1" runat="server" AlternateText="Select Items" /><br />
    <asp:CheckBox ID="chk4" runat="server" Text="Field filter 2" /><br />
    <asp:RadioButton ID="Opt4a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="Opt4o" runat="server" Text="Or" /><br />
    <asp:CheckBox ID="chkNOT4" runat="server" Text="Not" /><br />
    Field <asp:DropDownList ID="cmbField4" runat="server" AutoPostBack="True" /><br />
    <asp:RadioButton ID="OptRange2" runat="server" AutoPostBack="True" Text="Range" /><br />
    From <asp:TextBox ID="TxtFrom2" runat="server" />
    <asp:Image ID="ImgListFrom2" runat="server" />
    <asp:DropDownList ID="cmbFrom4" runat="server" Visible="False" /><br />
    To <asp:TextBox ID="TxtTo2" runat="server" />
    <asp:Image ID="ImgListTo2" runat="server" />
    <asp:DropDownList ID="cmbTo4" runat="server" Visible="False" /><br />
    <asp:Panel ID="pnlOpt2" runat="server" />
    <asp:RadioButton ID="OptDiscrete2" runat="server" AutoPostBack="True" Text="Discrete items" /><br />
    Items <asp:TextBox ID="txtDiscrete2" runat="server" />
    <asp:ImageButton ID="btnSelectItems2" runat="server" AlternateText="Select Items" /><br />
    </div>
    <div id="divmfilters" runat="server">
    <asp:Label ID="Label26" runat="server" />
    <asp:CheckBox ID="chk5" runat="server" Text="Field filter 3" /><br />
    <asp:RadioButton ID="Opt5a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="Opt5o" runat="server" Text="Or" /><br />
    <asp:Label ID="LabelNot5" runat="server" Text="Not" /> <asp:CheckBox ID="chkNOT5" runat="server" /><br />
    <asp:Label ID="Label29" runat="server" Text="Field" /> <asp:DropDownList ID="cmbField5" runat="server" AutoPostBack="True" /><br />
    <asp:RadioButton ID="OptRange3" runat="server" AutoPostBack="True" Text="Range" /><br />
    <asp:Label ID="Label30" runat="server" Text="From" /> <asp:TextBox ID="TxtFrom3" runat="server" />
    <asp:Image ID="ImgListFrom3" runat="server" />
    <asp:DropDownList ID="cmbFrom5" runat="server" Visible="False" /><br />
    <asp:Label ID="Label31" runat="server" Text="To" /> <asp:TextBox ID="TxtTo3" runat="server" />
    <asp:Image ID="ImgListTo3" runat="server" />
    <asp:DropDownList ID="cmbTo5" runat="server" Visible="False" /><br />
    <asp:Panel ID="pnlOpt3" runat="server" />
    <asp:RadioButton ID="OptDiscrete3" runat="server" AutoPostBack="True" Text="Discrete items" /><br />
    <asp:Label ID="Label27" runat="server" Text="Items" /> <asp:TextBox ID="txtDiscrete3" runat="server" />
    <asp:ImageButton ID="btnSelectItems3" runat="server" AlternateText="Select Items" /><br />
    <asp:CheckBox ID="chk6" runat="server" Text="Field filter 4" /><br />
    <asp:RadioButton ID="Opt6a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="Opt6o" runat="server" Text="Or" /><br />
    <asp:CheckBox ID="chkNOT6" runat="server" Text="Not" /><br />
    Field <asp:DropDownList ID="cmbField6" runat="server" AutoPostBack="True" /><br />
    <asp:RadioButton ID="OptRange4" runat="server" AutoPostBack="True" Text="Range" /><br />
    From <asp:TextBox ID="TxtFrom4" runat="server" />
    <asp:Image ID="ImgListFrom4" runat="server" />
    <asp:DropDownList ID="cmbFrom6" runat="server" Visible="False" /><br />
    To <asp:TextBox ID="TxtTo4" runat="server" />
    <asp:Image ID="ImgListTo4" runat="server" />
    <asp:DropDownList ID="cmbTo6" runat="server" Visible="False" /><br />
    <asp:Panel ID="pnlOpt4" runat="server" />
    <asp:RadioButton ID="OptDiscrete4" runat="server" AutoPostBack="True" Text="Discrete items" /><br />
    Items <asp:TextBox ID="txtDiscrete4" runat="server" />
    <asp:ImageButton ID="btnSelectItems4" runat="server" AlternateText="Select Items" /><br />
    </div>
    <div id="divgfilters" runat="server">
    <asp:Label ID="Label9" runat="server" />
    <asp:CheckBox ID="chk7" runat="server" Text="Field filter 5" /><br />
    <asp:RadioButton ID="Opt7a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="Opt7o" runat="server" Text="Or" /><br />
    <asp:Label ID="Label11" runat="server" Text="Not" /> <asp:CheckBox ID="chkNOT7" runat="server" /><br />
    <asp:Label ID="Label12" runat="server" Text="Field" /> <asp:DropDownList ID="cmbField7" runat="server" AutoPostBack="True" /><br />
    <asp:RadioButton ID="OptRange5" runat="server" AutoPostBack="True" Text="Range" /><br />
    <asp:Label ID="Label13" runat="server" Text="From" /> <asp:TextBox ID="TxtFrom5" runat="server" />
    <asp:Image ID="ImgListFrom5" runat="server" /><br />
    <asp:Label ID="Label14" runat="server" Text="To" /> <asp:TextBox ID="TxtTo5" runat="server" />
    <asp:Image ID="ImgListTo5" runat="server" /><br />
    <asp:Panel ID="pnlOpt5" runat="server" />
    <asp:RadioButton ID="OptDiscrete5" runat="server" AutoPostBack="True" Text="Discrete items" /><br />
    <asp:Label ID="Label16" runat="server" Text="Items" /> <asp:TextBox ID="txtDiscrete5" runat="server" />
    <asp:ImageButton ID="btnSelectItems5" runat="server" AlternateText="Select Items" /><br />
    <asp:CheckBox ID="chk8" runat="server" Text="Field filter 6" /><br />
    <asp:RadioButton ID="Opt8a" runat="server" Text="And" /><br />
    <asp:RadioButton ID="Opt8o" runat="server" Text="Or" /><br />
    <asp:CheckBox ID="chkNOT8" runat="server" Text="Not" /><br />
    Field <asp:DropDownList ID="cmbField8" runat="server" AutoPostBack="True" /><br />
    <asp:RadioButton ID="OptRange6" runat="server" AutoPostBack="True" Text="Range" /><br />
    From <asp:TextBox ID="TxtFrom6" runat="server" />
    <asp:Image ID="ImgListFrom6" runat="server" /><br />
    To <asp:TextBox ID="TxtTo6" runat="server" />
    <asp:Image ID="ImgListTo6" runat="server" /><br />
    <asp:Panel ID="pnlOpt6" runat="server" />
    <asp:RadioButton ID="OptDiscrete6" runat="server" AutoPostBack="True" Text="Discrete items" /><br />
    Items <asp:TextBox ID="txtDiscrete6" runat="server" />
    <asp:ImageButton ID="btnSelectItems6" runat="server" AlternateText="Select Items" /><br />
    </div>

    <div id="divcquery" runat="server">
    <asp:RadioButton ID="OptQSa" runat="server" Text="And" /><br />
    <asp:RadioButton ID="OptQSo" runat="server" Text="Or" /><br />
    <asp:CheckBox ID="chkAppend" runat="server" Text="Append to the report's selection" /><br />
    Query <asp:TextBox ID="txtQuery" runat="server" /><br />
    </div>
    </div>
    </asp:Panel>
    <asp:Panel ID="pnlBottom" runat="server">
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkDeleteCustomReports" runat="server" Text="Delete Custom Report" />
    <asp:LinkButton ID="lnkAdd" runat="server" Text="Add" />
    <asp:LinkButton ID="lnkPDF" runat="server" Text="PDF" />
    <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:LinkButton ID="lnkSaveAs" runat="server" Text="Save As" />
    <asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" />
    <asp:LinkButton ID="lnkFavorite" runat="server" Text="Favorite" />
    <asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" /><br />
    <asp:CheckBox ID="chkLegacyView" runat="server" AutoPostBack="True" Text="Legacy view" /><br />
    <asp:CheckBox ID="chkPrivateMEMReport" runat="server" Text="Private" /><br />
    <asp:LinkButton ID="lnkAddreports" runat="server" Text="Add Custom Report" />
    <asp:LinkButton ID="lnkExportPDF" runat="server" Text="Export PDF" />
    <asp:LinkButton ID="lnkExportExcel" runat="server" Text="Export Excel" />
    <asp:LinkButton ID="lnkExportWord" runat="server" Text="Export Word" />
    <asp:LinkButton ID="lnkExportRTF" runat="server" Text="Export RTF" />
    <asp:LinkButton ID="lnkExportCSV" runat="server" Text="Export CSV" />
    <asp:LinkButton ID="lnkExportXML" runat="server" Text="Export XML" />
    <asp:LinkButton ID="lnkViewReport" runat="server" Text="View Report" />
    <asp:LinkButton ID="lnkEmailPDF" runat="server" Text="Email PDF" />
    <asp:LinkButton ID="lnkEmailExcel" runat="server" Text="Email Excel" />
    <asp:LinkButton ID="lnkEmailWord" runat="server" Text="Email Word" />
    </asp:Panel>
    <asp:Panel ID="overlayDiv" runat="server">
    <asp:Panel ID="pnlMemorizeReport" runat="server" Visible="False">
    <asp:Panel ID="Panel1" runat="server" />
    <asp:Label ID="Label15" runat="server" Text="Report name" /> <asp:TextBox ID="txtMemorizeReportName" runat="server" /><br />
    <asp:CheckBox ID="chkMemorizeReportGroup" runat="server" AutoPostBack="True" Text="Memorize in a group" /><br />
    <asp:CheckBox ID="chkNewGroup" runat="server" AutoPostBack="True" Text="New group" /><br />
    <asp:Label ID="Label36" runat="server" Text="Group" /> <asp:DropDownList ID="ddReportGroupList" runat="server" />
    <asp:TextBox ID="txtMemorizeReportGroupName" runat="server" Visible="False" /><br />
    <asp:CheckBox ID="chkIsPrivate" runat="server" Text="Private" /><br />
    <asp:LinkButton ID="lnkMemorizeHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="lnkMemorizeOk" runat="server" Text="OK" />
    <asp:LinkButton ID="lnkMemorizeCancel" runat="server" Text="Cancel" />
    </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlgrid" runat="server">
    <div id="Div1" runat="server"></div>
    <asp:DataGrid ID="gridSI" runat="server" />
    </asp:Panel>
    <asp:HiddenField ID="postback" runat="server" />
    <asp:HiddenField ID="FiltersState" runat="server" />
    <asp:HiddenField ID="HiddenFind" runat="server" />
    <asp:HiddenField ID="hdnBQOnlineCustomReportPath" runat="server" />
    <asp:HiddenField ID="txtpnl" runat="server" Value="1" />
    <asp:HiddenField ID="VScrollPos" runat="server" />
    <asp:HiddenField ID="HScrollPos" runat="server" />
    <asp:HiddenField ID="hdnFieldPanelGridTop" runat="server" />
    <asp:HiddenField ID="hdnFieldPanelGridLeft" runat="server" />
    <asp:HiddenField ID="hdnIsParam" runat="server" />
    <asp:HiddenField ID="hdnCurrentTab" runat="server" />
    <asp:HiddenField ID="hdnReportFiltersDivID" runat="server" />
    <asp:HiddenField ID="hdnSelectedNode" runat="server" />
    <asp:HiddenField ID="hdnSelectedNodeMemorized" runat="server" />
    <asp:HiddenField ID="hdnSelectedNodeFavourites" runat="server" />
    <asp:HiddenField ID="currentDateString" runat="server" />
  </form>
</body>
</html>
