Imports System.Text.RegularExpressions
Imports Xunit

' Records opened from their views through the running site, behind the
' login: the allocation calendar and a purchase order's typed number. The rows this file makes
' have IDs that start with R2S.
<Collection("Site")>
Public Class AllocationCalendarAndOrderLookupSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ''' <summary>The allocation's calendar view spreads an allocation over the weeks it spans
    ''' (Tuesday to the Monday after next, 40 hours: 16, 20 and 4), under its project and under its
    ''' employee, also after Global Settings' Save has written the allocation views again. Its
    ''' project is removed after (the project lists' first page holds 30). Project R2SP1:010's rows
    ''' show only under R2SP1:010.</summary>
    <Fact>
    Public Sub TheCalendarViewShowsAllocationsByWeek()
        Const Url As String = "Project/AllocateHrsUnits.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpBillRate) VALUES ('R2SE1', 'Rae', 'Stone', 'Active', 0, 100)")
        LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", LoginSite.GetPage("ApplicationSettings/GlobalSettings.aspx", lcSession), "lnkSave", lcSession)
        Try
            LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('R2SP1:01', 'R2S Hall', 'Active', 'SUPERVISOR')")
            LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('R2SP1:010', 'R2S Annex', 'Active', 'SUPERVISOR')")
            LoginSite.Execute("DELETE FROM EmployeeProjectData WHERE ProjectID IN ('R2SP1:01', 'R2SP1:010')")
            LoginSite.Execute("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, ID, IsExpense, IsItemGroup, IsEmployeeGroup, Units, StartDate, EndDate) " &
                              "VALUES ('{52000000-0000-0000-0000-000000000001}', 'R2SE1', 'R2SP1:01', 'R2SA:', 0, 0, 0, 40, '2030-03-05 00:00:00', '2030-03-18 00:00:00')")
            LoginSite.Execute("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, ID, IsExpense, IsItemGroup, IsEmployeeGroup, Units, StartDate, EndDate) " &
                              "VALUES ('{52000000-0000-0000-0000-000000000005}', 'R2SE3', 'R2SP1:010', 'R2SA:', 0, 0, 0, 30, '2030-03-05 00:00:00', '2030-03-05 00:00:00')")

            ' The calendar's boxes show once Calendar View is pressed; Refresh then reads them.
            Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "lnkCalView", lcSession)
            lsPage = LoginSite.PostBack(Url, lsPage, "lnkRefresh", lcSession,
                                        "ddViewByCalView=Project, Hours", "ddInterval=Week", "ddMode=Distributive View", "txtPeriodIncluding=3/5/2030")
            Assert.Matches("R2SP1:01</td><td[^>]*>&nbsp;</td><td[^>]*>R2S Hall</td><td>40</td><td>0</td><td>40</td><td>16</td><td>20</td><td>4</td><td>0</td>", lsPage)
            Assert.Equal(2, Regex.Matches(lsPage, ">R2SP1:010<").Count)
            lsPage = LoginSite.PostBack(Url, lsPage, "ddViewByCalView", lcSession, "ddViewByCalView=Employee, Hours")
            Assert.Matches("R2SE1</td><td[^>]*>Rae Stone</td><td>R2SE1</td><td>40</td><td>0</td><td>40</td><td>16</td><td>20</td><td>4</td><td>0</td>", lsPage)
        Finally
            LoginSite.Execute("DELETE FROM Project WHERE ProjectID IN ('R2SP1:01', 'R2SP1:010')")
            LoginSite.Execute("DELETE FROM EmployeeProjectData WHERE ProjectID = 'R2SP1:010'")
        End Try
    End Sub

    ''' <summary>A calendar whose first week begins on Sunday February 29 (2032) still reads the
    ''' allocations, under its project and under its employee (the lower bound a year earlier is
    ''' February 28).</summary>
    <Fact>
    Public Sub TheCalendarViewReadsAWeekThatBeginsOnFebruary29()
        Const Url As String = "Project/AllocateHrsUnits.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpBillRate) VALUES ('R2SE2', 'Ray', 'Leap', 'Active', 0, 100)")
        Try
            LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('R2SP2:01', 'R2S Leap', 'Active', 'SUPERVISOR')")
            LoginSite.Execute("DELETE FROM EmployeeProjectData WHERE ProjectID = 'R2SP2:01'")
            LoginSite.Execute("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, ID, IsExpense, IsItemGroup, IsEmployeeGroup, Units, StartDate, EndDate) " &
                              "VALUES ('{52000000-0000-0000-0000-000000000002}', 'R2SE2', 'R2SP2:01', 'R2SA:', 0, 0, 0, 40, '2032-03-02 00:00:00', '2032-03-15 00:00:00')")
            Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "lnkCalView", lcSession)
            lsPage = LoginSite.PostBack(Url, lsPage, "lnkRefresh", lcSession,
                                        "ddViewByCalView=Project, Hours", "ddInterval=Week", "ddMode=Distributive View", "txtPeriodIncluding=3/2/2032")
            Assert.Matches("R2SP2:01</td><td[^>]*>&nbsp;</td><td[^>]*>R2S Leap</td><td>40</td><td>0</td><td>40</td><td>16</td><td>20</td><td>4</td>", lsPage)
            lsPage = LoginSite.PostBack(Url, lsPage, "ddViewByCalView", lcSession, "ddViewByCalView=Employee, Hours")
            Assert.Matches("R2SE2</td><td[^>]*>Ray Leap</td><td>R2SE2</td><td>40</td><td>0</td><td>40</td><td>16</td><td>20</td><td>4</td>", lsPage)
        Finally
            LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'R2SP2:01'")
        End Try
    End Sub

    ''' <summary>A PO number typed in View Previous POs opens that order, not the one shown.</summary>
    <Fact>
    Public Sub ATypedPONumberOpensItsOrder()
        Const Url As String = "PurchaseOrder/PurchaseOrder.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM PurchaseOrder WHERE PONumber LIKE 'R2S-%'")
        LoginSite.Execute("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID, ShipToType) VALUES ('{52000000-0000-0000-0000-00000000F001}', 'R2S-1001', '2030-01-02 00:00:00', 'R2SV1', 3), " &
                          "('{52000000-0000-0000-0000-00000000F002}', 'R2S-1002', '2030-01-03 00:00:00', 'R2SV2', 3)")

        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "LnkBtnViewPO", lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "TxtBxAjxListPON", lcSession, "TxtBxAjxListPON=R2S-1001")
        Assert.Contains("value=""R2SV1"" readonly=""ReadOnly"" name=""TxtAjxVendor""", lsPage)
        lsPage = LoginSite.PostBack(Url, lsPage, "TxtBxAjxListPON", lcSession, "TxtBxAjxListPON=R2S-1002")
        Assert.Contains("value=""R2SV2"" readonly=""ReadOnly"" name=""TxtAjxVendor""", lsPage)
    End Sub

End Class
