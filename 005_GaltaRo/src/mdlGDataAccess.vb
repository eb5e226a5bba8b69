' Carries the database work for a web session, choosing on each call between an OLE DB path and a
' SqlClient path by Session("gs_DataProvider"). gp_cnGlobal opens, reuses or closes the
' OleDbConnection held in Session("cnGlobal"). Under "SQL" it has gp_cnGlobalSQLNative do the same
' for the SqlConnection in Session("cnGlobalSQLNative"). The OLE DB execute, scalar, data-table
' and reader helpers forward to their SQLNative twins under "SQL", and those twins build a
' per-call connection from gs_ConnectStringSQLNative. Connection failures write an HTML error page
' and end the response, while most query helpers pass failures to gp_ExceptionHandler and yield
' -1, empty text, 0 or Nothing.
Imports System.Web
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' The module has no fields of its own. All shared state lives in HttpContext.Current.Session, so
''' every member needs a current request with session state available, or the first Session lookup
''' throws NullReferenceException.
''' </summary>
Public Module mdlGDataAccess

    ''' <summary>
    ''' Flag True makes Session("cnGlobal") usable and Flag False closes it; either way IsSQL2000 is
    ''' recomputed at the end. With Flag True there are three cases. A stored connection with the
    ''' expected connection string is reopened if closed. A stored one with a different string is
    ''' swapped for a new one. With none stored, a new one is created. Only under "JET" is the
    ''' OleDbConnection actually opened; under "SQL" the working connection comes from
    ''' gp_cnGlobalSQLNative. gs_DataProvider must be set beforehand, since its ToString is called
    ''' unconditionally near the end.
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        'Open/Close cnGlobal Connection

        'Purpose - To give global access GDM Connection to HOST/user design DB
        Dim ls_ConnectStringHostMDB As String = ""
        ' ls_ErrMsg and ls_AdditionalInfo hold the HTML pieces handed to gf_BuildHTMLErrMsg. Each
        ' failure branch rebuilds them from scratch, so no text carries over from one branch to
        ' another.
        Dim ls_ErrMsg As String = ""
        Dim ls_AdditionalInfo As String = ""

        'BEGIN WA06335 - To Eliminate Host Connection recursive problem base on GDM version 1.10
        If HttpContext.Current.Session("Mode") = "HOST" Then
            'WA06335
            HttpContext.Current.Session("gs_DataProvider") = "SQL"
            ' Under VB's late-bound comparison a missing session key equals "", so both an absent
            ' and an empty gs_ConnectString stop the request here, before any connection object is
            ' touched. Because gs_DataProvider was just forced to "SQL", HOST mode always
            ' continues down the SQL path when a connection string exists.
            If HttpContext.Current.Session("gs_ConnectString") = "" Then
                ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                ' The connection string shown here is the empty value that caused the error, so
                ' this message never prints a password.
                ls_ErrMsg += "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectString") & "<BR><BR><BR>"
                ls_AdditionalInfo = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, ""))
                ' Response.End stops the request. In ASP.NET on the .NET Framework it does so by
                ' raising ThreadAbortException, so neither the rest of this method nor the calling
                ' page runs after the error page is written.
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If
        'END WA06335 - End of Connection recursive prob removal
        If Flag = True Then
            'Open Connection
            If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                ' The stored connection counts as current only when its ConnectionString equals
                ' the password-free copy in gs_ConnectStringWithoutPassword. OLE DB drops the
                ' password from ConnectionString once a connection has been opened (unless Persist
                ' Security Info is set), so an opened Jet connection to the same file matches and
                ' is kept.
                If DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringWithoutPassword") Then
                    ' Only the Closed state triggers a reopen; a connection that is Open,
                    ' Connecting or Broken is left as it is.
                    If DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                        Try
                            ' Only Jet opens the OLE DB connection. Under "SQL" the
                            ' OleDbConnection stays closed in the session and queries run through
                            ' the SqlClient helpers instead.
                            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                                DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                            End If
                        Catch ex As Exception

                            'WA10229 - Display informative error message
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ' ls_ConnString is the connection string with the password masked. It
                            ' stays empty, so no connection string appears on the page, when
                            ' gs_ConnectString or the relevant password is empty.
                            Dim ls_ConnString As String = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                ' A Jet data file's password is taken from Session("Password"),
                                ' and any other provider's from Session("gs_saPWD"). Only the
                                ' matching one is masked.
                                If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                                    If HttpContext.Current.Session("Password") <> "" Then
                                        ' Replace masks every occurrence of the password text.
                                        ' Example: "Data Source=a.mdb;Jet OLEDB:Database
                                        ' Password=abc" with Password "abc" becomes "Data
                                        ' Source=a.mdb;Jet OLEDB:Database Password=*****".
                                        ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                    End If
                                Else
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                End If
                            Else
                                ls_ConnString = ""
                            End If

                            ' The report lists the masked connection string, then the exception's
                            ' message, stack trace and source, each ended by <BR> so they appear
                            ' on separate lines.
                            ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                            ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                            ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                            ' Session("strAdminPage") goes to gf_BuildHTMLErrMsg as its third
                            ' argument, whereas the HOST-mode check above passes an empty string
                            ' there.
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()

                        End Try
                    End If

                    ' Under "SQL" the SqlClient session connection is refreshed on every reuse as
                    ' well, so both session connections follow the same Flag.
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                        gp_cnGlobalSQLNative(Flag)
                    End If
                Else
                    ' A differing connection string means the session points at another database.
                    ' The replacement is built from the full gs_ConnectString, including any
                    ' password.
                    Dim cn As New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                            cn.Open()
                        End If

                        'WA02289 - if already have cnGlobal object then dun create again.
                        DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                        HttpContext.Current.Session("cnGlobal") = cn
                        ' The SqlClient side is refreshed only after the new OLE DB connection is
                        ' stored, so an exception from the Jet open skips it.
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                            gp_cnGlobalSQLNative(Flag)
                        End If
                    Catch ex As OleDbException
                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        Dim ls_ConnString As String = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            ls_ConnString = ""
                        End If

                        ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                        ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                        ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()

                    End Try
                End If
            Else
                ' Nothing is stored yet, as on the first call of a session. A new connection is
                ' created from gs_ConnectString, opened only under Jet, and then stored.
                Dim cn As New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                Try
                    If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                        cn.Open()
                    End If

                    ' The connection is stored only after a Jet open has succeeded. A failed open
                    ' therefore leaves Session("cnGlobal") empty, and the next call tries again.
                    HttpContext.Current.Session("cnGlobal") = cn
                    If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                        gp_cnGlobalSQLNative(Flag)
                    End If
                Catch ex As OleDbException
                    ' Two known failure texts get specific advice: a Jet "not a valid password"
                    ' message and, for a provider other than "JET", a "login failed for user"
                    ' message. Both branches end the response, so the generic report below runs
                    ' only for other messages. The exception text is lowercased before matching,
                    ' so the wording's case does not matter.
                    Dim ls_ConnString As String
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        If ex.Message.ToLower().Contains("not a valid password") Then
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnString = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                ls_ConnString = ""
                            End If

                            ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                            ' This branch shows only the masked connection string and a password
                            ' hint, without the exception details that the generic report
                            ' includes.
                            ls_ErrMsg &= "Your data file password is incorrect. "
                            ls_AdditionalInfo = "If you are administrator, please click on below link and open your existing data file."""
                            ls_AdditionalInfo &= "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    ElseIf ex.Message.ToLower().Contains("login failed for user") Then
                        ' Reached only when gs_DataProvider is not "JET". A SQL login failure is
                        ' shown with the connection string masked by gs_saPWD.
                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnString = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnString = ""
                        End If

                        ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                        ls_ErrMsg &= "Your database password is incorrect. "
                        ls_AdditionalInfo = "If you are administrator, please click on below link and open your existing data file."""
                        ls_AdditionalInfo &= "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End If

                    ' Generic report for any other OLE DB error, with the same masking and
                    ' exception details as the reuse branches.
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    ls_ConnString = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ls_ConnString = ""
                    End If

                    ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                    ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                    ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                    ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()

                Catch ex As Exception
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    Dim ls_ConnString As String = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ls_ConnString = ""
                    End If

                    ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                    ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                    ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                    ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()

                End Try
            End If
        Else
            ' Flag False only closes the connection; the object stays in the session. A later Flag
            ' True call therefore reaches the reuse branch and reopens it there if its connection
            ' string still matches. With nothing stored, nothing happens here.
            If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                If DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                End If
            End If

            ' Under "SQL" the SqlClient session connection is closed by the same call, so both
            ' connections close together.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                gp_cnGlobalSQLNative(Flag)
            End If
        End If

        'Determine if it is SQL2000
        HttpContext.Current.Session("IsSQL2000") = False
        ' IsSQL2000 is reset to False first. It is set True only when the provider is "SQL" and
        ' the OLE DB connection is open with a ServerVersion starting "08." (for example
        ' "08.00.2039"); "10.50.1600" leaves it False. gp_cnGlobalSQLNative wrote the same key
        ' earlier in this call, so the value set here is the one that remains. After a Flag False
        ' call the connection is closed, so the result is False.
        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
            If Not HttpContext.Current.Session("cnGlobal") Is Nothing Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    Dim ls_SQLServerVersion As String = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ServerVersion
                    If ls_SQLServerVersion.StartsWith("08.") Then
                        HttpContext.Current.Session("IsSQL2000") = True 'SQL2000
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps Session("cnGlobalSQLNative") in step with gp_cnGlobal. HOST mode requires
    ''' gs_ConnectStringSQLNative. Flag True makes sure a SqlConnection built from that string is
    ''' stored, Flag False closes the stored one if it is open, and IsSQL2000 is then recomputed
    ''' from it. A newly created SqlConnection is stored without being opened. The SQLNative query
    ''' helpers below do not read it; each opens its own connection from gs_ConnectStringSQLNative.
    ''' </summary>
    Public Sub gp_cnGlobalSQLNative(Optional ByVal Flag As Boolean = True)
        'Open/Close cnGlobal Connection
        'Purpose - To give global access GDM Connection to HOST/user design DB
        Dim ls_ConnectStringHostMDB As String = ""
        Dim ls_ErrMsg As String = ""
        Dim ls_AdditionalInfo As String = ""

        'BEGIN WA06335 - To Eliminate Host Connection recursive problem base on GDM version 1.10
        If HttpContext.Current.Session("Mode") = "HOST" Then
            'WA06335
            HttpContext.Current.Session("gs_DataProvider") = "SQL"
            ' As in gp_cnGlobal, a missing or empty gs_ConnectStringSQLNative ends the request in
            ' HOST mode, after gs_DataProvider has been forced to "SQL".
            If HttpContext.Current.Session("gs_ConnectStringSQLNative") = "" Then
                ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                ls_ErrMsg += "<b>Database Connection String:-</b> " & HttpContext.Current.Session("gs_ConnectStringSQLNative") & "<BR><BR><BR>"
                ls_AdditionalInfo = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If
        If Flag = True Then
            'Open Connection
            If HttpContext.Current.Session("cnGlobalSQLNative") IsNot Nothing Then
                If DirectCast(HttpContext.Current.Session("cnGlobalSQLNative"), Data.SqlClient.SqlConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNativeWithoutPassword") Then
                    If DirectCast(HttpContext.Current.Session("cnGlobalSQLNative"), Data.SqlClient.SqlConnection).State = ConnectionState.Closed Then
                        Try

                        Catch ex As Exception
                            'WA10229 - Display informative error message
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            Dim ls_ConnString As String = ""
                            If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                                If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                                    If HttpContext.Current.Session("Password") <> "" Then
                                        ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                    End If
                                Else
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                End If
                            Else
                                ls_ConnString = ""
                            End If

                            ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                            ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                            ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()

                        End Try
                    End If
                Else
                    ' A stored SqlConnection whose connection string differs is replaced by a new,
                    ' unopened one built from the full gs_ConnectStringSQLNative.
                    Dim cn As New Data.SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                    Try

                        'WA02289 - if already have cnGlobal object then dun create again.
                        HttpContext.Current.Session("cnGlobalSQLNative") = cn
                    Catch ex As OleDbException
                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        Dim ls_ConnString As String = ""
                        If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            ls_ConnString = ""
                        End If

                        ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                        ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                        ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                        ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()

                    End Try
                End If
            Else
                ' First call of a session: the SqlConnection is created from
                ' gs_ConnectStringSQLNative and stored, but not opened.
                Dim cn As New Data.SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative"))
                Try
                    HttpContext.Current.Session("cnGlobalSQLNative") = cn
                Catch ex As OleDbException
                    Dim ls_ConnString As String
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        If ex.Message.ToLower().Contains("not a valid password") Then
                            ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ls_ConnString = ""
                            If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                ls_ConnString = ""
                            End If

                            ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                            ls_ErrMsg &= "Your data file password is incorrect. "
                            ls_AdditionalInfo = "If you are administrator, please click on below link and open your existing data file."""
                            ls_AdditionalInfo &= "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End If
                    ElseIf ex.Message.ToLower().Contains("login failed for user") Then
                        ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_ConnString = ""
                        If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ls_ConnString = ""
                        End If

                        ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                        ls_ErrMsg &= "Your database password is incorrect. "
                        ls_AdditionalInfo = "If you are administrator, please click on below link and open your existing data file."""
                        ls_AdditionalInfo &= "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End If

                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    ls_ConnString = ""
                    If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ls_ConnString = ""
                    End If

                    ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                    ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                    ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                    ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()

                Catch ex As Exception
                    ls_ErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    Dim ls_ConnString As String = ""
                    If HttpContext.Current.Session("gs_ConnectStringSQLNative") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_ConnString = HttpContext.Current.Session("gs_ConnectStringSQLNative").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ls_ConnString = ""
                    End If

                    ls_ErrMsg &= "Database Connection String : " & ls_ConnString & "<BR>"
                    ls_ErrMsg &= "Error Message:-  " & ex.Message & "<BR>"
                    ls_ErrMsg &= "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    ls_ErrMsg &= "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                    ls_AdditionalInfo = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_AdditionalInfo, HttpContext.Current.Session("strAdminPage")))
                    HttpContext.Current.Response.End()

                End Try
            End If
        Else
            ' Flag False closes the stored SqlConnection only when it is open; the object itself
            ' remains in the session.
            If HttpContext.Current.Session("cnGlobalSQLNative") IsNot Nothing Then
                If DirectCast(HttpContext.Current.Session("cnGlobalSQLNative"), Data.SqlClient.SqlConnection).State = ConnectionState.Open Then
                    DirectCast(HttpContext.Current.Session("cnGlobalSQLNative"), Data.SqlClient.SqlConnection).Close()
                End If
            End If
        End If

        'Determine if it is SQL2000
        HttpContext.Current.Session("IsSQL2000") = False
        ' Same IsSQL2000 rule as in gp_cnGlobal, applied to the SqlConnection: True only if it is
        ' open and reports a ServerVersion beginning "08.". When gp_cnGlobal is the caller, its
        ' own check afterwards overwrites this value.
        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
            If Not HttpContext.Current.Session("cnGlobalSQLNative") Is Nothing Then
                If CType(HttpContext.Current.Session("cnGlobalSQLNative"), Data.SqlClient.SqlConnection).State = ConnectionState.Open Then
                    Dim ls_SQLServerVersion As String = CType(HttpContext.Current.Session("cnGlobalSQLNative"), Data.SqlClient.SqlConnection).ServerVersion
                    If ls_SQLServerVersion.StartsWith("08.") Then
                        HttpContext.Current.Session("IsSQL2000") = True 'SQL2000
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs a non-query and returns ExecuteNonQuery's count, or -1 when the command is blank or
    ''' fails. Under "SQL" the call is forwarded and pCN is not used. Otherwise a passed connection
    ''' is opened if closed and left open afterwards. With pCN Nothing, the session connection from
    ''' gp_cnGlobal(True) is used and also stays open. The connection comes first in the argument
    ''' list, the reverse of gf_ExecuteQueryScalar.
    ''' </summary>
    Function gf_ExecuteQuery(ByVal pCN As OleDbConnection, ByVal pString As String) As Integer
        'PURPOSE:
        'Execute the command sent as string

        'PARAMETERS:
        'pCN = connection to use (leave empty to open own connection)
        'pString = query string / SQL statement

        'RETURN VALUE:
        'Affected Row integer
        Dim pComm As OleDbCommand
        Dim pNoRows As Integer

        ' -1 is the failure value callers test for; gf_DeleteRecord treats any negative result as
        ' failure. Blank or whitespace-only text returns it without touching a connection, while a
        ' Nothing pString throws from Trim.
        pNoRows = -1

        'return if there is no command
        If pString.Trim = "" Then
            Return pNoRows
        End If

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ' The session object is passed as the connection through late binding;
            ' gf_ExecuteQuerySQLNative replaces it with its own connection anyway.
            Return gf_ExecuteQuerySQLNative(HttpContext.Current.Session("cnGlobalSQLNative"), pString)
        End If
        'Check if connection was passed
        If pCN IsNot Nothing Then
            ' Only a Closed connection is opened. The caller keeps ownership, and the connection
            ' is not closed by this function.
            If pCN.State = ConnectionState.Closed Then
                'open connection
                pCN.Open()
            End If
        Else
            ' gp_cnGlobal(True) can end the response with an error page instead of returning, so
            ' no command runs after a connection failure.
            gp_cnGlobal(True)
            pCN = HttpContext.Current.Session("cnGlobal")

        End If

        'new oObject for command
        pComm = New OleDbCommand(pString, pCN)
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            ' CInt runs outside the Try, so a BQCommandTimeOut value that cannot convert to
            ' Integer throws to the caller instead of reaching gp_ExceptionHandler. A value of 0
            ' means the command waits without a time limit.
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        Try
            'execute command
            pNoRows = pComm.ExecuteNonQuery
        Catch ex As Exception
            ' pNoRows still holds -1 here, so a failed command yields -1.
            Call gp_ExceptionHandler(ex, False)
        Finally
            'destroy object
            pComm = Nothing
        End Try

        ' ExecuteNonQuery reports rows affected by INSERT, UPDATE and DELETE. For other statement
        ' types it returns -1, the same value as a failure.
        Return pNoRows
    End Function

    ''' <summary>
    ''' The connection argument is not used: pCN is overwritten with a new SqlConnection built from
    ''' gs_ConnectStringSQLNative, opened for this one command, and closed and disposed in Finally.
    ''' Because the open happens inside Try, an unreachable server also comes back as -1 via
    ''' gp_ExceptionHandler rather than as an exception.
    ''' </summary>
    Function gf_ExecuteQuerySQLNative(ByVal pCN As Data.SqlClient.SqlConnection, ByVal pString As String) As Integer
        'PURPOSE:
        'Execute the command sent as string

        'PARAMETERS:
        'pCN = connection to use (leave empty to open own connection)
        'pString = query string / SQL statement

        'RETURN VALUE:
        'Affected Row integer
        Dim pComm As Data.SqlClient.SqlCommand
        Dim pNoRows As Integer

        pNoRows = -1

        'return if there is no command
        If pString.Trim = "" Then
            Return pNoRows
        End If

        ' Whatever connection the caller passed is discarded here; only this per-call connection
        ' is opened.
        pCN = New Data.SqlClient.SqlConnection

        'new oObject for command
        pComm = New Data.SqlClient.SqlCommand(pString, pCN)
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            ' As in gf_ExecuteQuery, CInt runs before the Try, so an unconvertible timeout setting
            ' throws to the caller.
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        Try
            ' Setting the connection string inside Try means a missing or malformed
            ' gs_ConnectStringSQLNative is also reported through gp_ExceptionHandler.
            pCN.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            pCN.Open()
            'execute command
            pNoRows = pComm.ExecuteNonQuery
        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
        Finally
            'destroy object
            pComm = Nothing
            ' Close does not throw on a connection that never opened, so the same cleanup runs on
            ' every path.
            pCN.Close()
            pCN.Dispose()
            pCN = Nothing
        End Try

        Return pNoRows
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. A blank command, a NULL or missing result
    ''' and a failed command all return String.Empty, so callers cannot tell them apart by value.
    ''' Example: "SELECT COUNT(*) FROM T" on a table with 5 rows returns "5". Connection handling
    ''' matches gf_ExecuteQuery, but the command text comes first in the argument list.
    ''' </summary>
    Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As OleDbConnection) As String
        'PURPOSE:
        'Execute the command sent as string and returns a scalar value

        'PARAMETERS:
        'pCN = connection to use (leave empty to open own connection)
        'pString = query string or SQL statement

        Dim pComm As OleDbCommand
        Dim pValue As Object
        Dim pReturn As String

        'return if there is no command
        If pString.Trim = String.Empty Then
            ' Blank or whitespace-only text returns String.Empty before the provider check, so no
            ' connection is prepared for it.
            Return String.Empty
        End If
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return gf_ExecuteQueryScalarSQLNative(pString, HttpContext.Current.Session("cnGlobalSQLNative"))
        End If
        'Check if connection was passed.
        If pCN IsNot Nothing Then
            If pCN.State = ConnectionState.Closed Then
                'open connection
                pCN.Open()
            End If
        Else
            ' Without a passed connection, the session connection is prepared by gp_cnGlobal(True)
            ' and used; it stays open after the query.
            gp_cnGlobal(True)
            pCN = HttpContext.Current.Session("cnGlobal")
        End If

        'new oObject for command
        pComm = New OleDbCommand(pString, pCN)
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        Try

            'execute command
            pValue = pComm.ExecuteScalar
            ' Or evaluates both sides, which does not matter here because IsDBNull(Nothing) is
            ' False. Both DBNull and Nothing become "" before ToString.
            If IsDBNull(pValue) Or pValue Is Nothing Then pValue = ""
            ' ToString formats numbers and dates with the current thread culture, so a Double 1.5
            ' comes back as "1,5" under a culture that uses a comma decimal separator.
            pReturn = pValue.ToString

        Catch ex As Exception
            ' An empty string is also the failure result, set after gp_ExceptionHandler has been
            ' called.
            Call gp_ExceptionHandler(ex, False)
            pReturn = String.Empty
        Finally
            'destroy object
            pComm = Nothing
        End Try

        Return pReturn
    End Function

    ''' <summary>
    ''' As in gf_ExecuteQuerySQLNative, pCN is not read. pNewCN is built from
    ''' gs_ConnectStringSQLNative for this call only and disposed in Finally.
    ''' </summary>
    Function gf_ExecuteQueryScalarSQLNative(ByVal pString As String, ByVal pCN As Data.SqlClient.SqlConnection) As String
        'PURPOSE:
        'Execute the command sent as string and returns a scalar value

        'PARAMETERS:
        'pCN = connection to use (leave empty to open own connection)
        'pString = query string or SQL statement

        Dim pNewCN As Data.SqlClient.SqlConnection
        Dim pComm As Data.SqlClient.SqlCommand
        Dim pValue As Object
        Dim pReturn As String

        'return if there is no command
        If pString.Trim = String.Empty Then
            Return String.Empty
        End If

        pNewCN = New Data.SqlClient.SqlConnection

        pComm = New Data.SqlClient.SqlCommand(pString, pNewCN)
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        Try
            ' Both the connection string assignment and Open are inside Try, so a missing or
            ' malformed gs_ConnectStringSQLNative also ends in gp_ExceptionHandler and
            ' String.Empty.
            pNewCN.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            pNewCN.Open()

            'execute command
            pValue = pComm.ExecuteScalar
            If IsDBNull(pValue) Or pValue Is Nothing Then pValue = ""
            pReturn = pValue.ToString

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            pReturn = String.Empty
        Finally
            'destroy object
            pComm = Nothing
            ' Close and Dispose run whether or not Open succeeded; closing a SqlConnection that
            ' never opened does not throw.
            pNewCN.Close()
            pNewCN.Dispose()
            pNewCN = Nothing
        End Try

        Return pReturn
    End Function

    Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As OleDbConnection, ByVal pdataType As String) As Double
        'PURPOSE:
        'Execute the command sent as string and returns a scalar value

        'PARAMETERS:
        'pCN = connection to use (leave empty to open own connection)
        'pString = query string or SQL statement

        Dim pComm As OleDbCommand
        Dim pValue As Object
        Dim pRetVal As Double

        'return if there is no command
        If pString.Trim = String.Empty Then
            ' A blank command returns 0 without touching any connection.
            Return 0
        End If
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return gf_ExecuteQueryScalarSQLNative(pString, HttpContext.Current.Session("cnGlobalSQLNative"), pdataType)
        End If
        'Check if connection was passed.
        If pCN IsNot Nothing Then
            If pCN.State = ConnectionState.Closed Then
                'open connection
                pCN.Open()
            End If
        Else
            gp_cnGlobal(True)
            ' The session OLE DB connection is used and left open after the query, as in
            ' gf_ExecuteQuery.
            pCN = HttpContext.Current.Session("cnGlobal")
        End If

        'new oObject for command
        pComm = New OleDbCommand(pString, pCN)
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        Try

            'execute command
            pValue = pComm.ExecuteScalar

            If IsDBNull(pValue) Or pValue Is Nothing Then
                pRetVal = 0
            Else
                pRetVal = Convert.ToDouble(pValue)
            End If

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            pRetVal = 0
        Finally
            'destroy object
            pComm = Nothing
        End Try

        Return pRetVal
    End Function

    ''' <summary>
    ''' SqlClient twin of the Double overload. pdataType and pCN are not read. A per-call connection
    ''' from gs_ConnectStringSQLNative is opened inside Try and disposed in Finally, and any
    ''' failure, including the open, returns 0.
    ''' </summary>
    Function gf_ExecuteQueryScalarSQLNative(ByVal pString As String, ByVal pCN As Data.SqlClient.SqlConnection, ByVal pdataType As String) As Double
        'PURPOSE:
        'Execute the command sent as string and returns a scalar value

        'PARAMETERS:
        'pCN = connection to use (leave empty to open own connection)
        'pString = query string or SQL statement

        Dim pNewCN As Data.SqlClient.SqlConnection
        Dim pComm As Data.SqlClient.SqlCommand
        Dim pValue As Object
        Dim pRetVal As Double

        'return if there is no command
        If pString.Trim = "" Then
            Return 0
        End If

        pNewCN = New Data.SqlClient.SqlConnection

        pComm = New Data.SqlClient.SqlCommand(pString, pNewCN)
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        Try
            pNewCN.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
            pNewCN.Open()

            'execute command
            pValue = pComm.ExecuteScalar

            If IsDBNull(pValue) Or pValue Is Nothing Then
                pRetVal = 0
            Else
                pRetVal = Convert.ToDouble(pValue)
            End If

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            pRetVal = 0
        Finally
            'destroy object
            pComm = Nothing
            pNewCN.Close()
            pNewCN.Dispose()
            pNewCN = Nothing
        End Try

        Return pRetVal
    End Function

    ''' <summary>
    ''' Fills and returns one page of rows, or all rows, from pSQL on the caller's connection.
    ''' DataAdapter.Fill opens pcnGlobal if it is closed and closes it again afterwards, and it
    ''' leaves an already open connection open. pcnGlobal is ByRef but never reassigned. The result
    ''' is the "WS" table of a throwaway DataSet, or Nothing after gp_ExceptionHandler on failure.
    ''' </summary>
    Function gf_GetDataTable(ByRef pcnGlobal As OleDbConnection, ByVal pSQL As String, ByVal pCurrentPage As Short, ByVal pPageSize As Short, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As Data.DataTable
        'PURPOSE:
        'get data table from database and load it to passed dataset

        'PARAMETERS:
        'pSQL - SQL command
        'pCurrentPage - page currently viewable
        'pPageSize - number of rows in a page

        'RETURN:
        'Data table

        Dim pDA As OleDbDataAdapter
        Dim pDS As DataSet
        Dim pTable As DataTable

        Dim pComm As OleDbCommand
        Dim pRowStart As Integer

        'return if there is no command
        If pSQL.Trim = "" Then Return Nothing

        ' Under "SQL" the SqlClient version runs on its own connection, and pcnGlobal plays no
        ' part.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return gf_GetDataTableSQLNative(CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection), pSQL, pCurrentPage, pPageSize, maxRecords, GetAllRows)
        End If
        'create a new data adapter
        pComm = New OleDbCommand
        pComm.CommandText = pSQL
        ' The command uses the caller's connection and does not open it here, because Fill opens
        ' it when needed.
        pComm.Connection = pcnGlobal
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        pDA = New OleDbDataAdapter(pComm)

        'create a dataset
        pDS = New DataSet()

        'create a datatable
        pTable = New DataTable()

        Try
            pTable = Nothing
            ' The page index is widened to Integer before multiplying, so a start row above
            ' 32767 (for example page 1311 at 25 rows) does not overflow.
            pRowStart = CInt(pCurrentPage) * pPageSize

            'load the dataset
            pDS.EnforceConstraints = False
            ' GetAllRows ignores paging: a maxRecords above 0 caps the result at that many rows
            ' from the start, and 0 or less loads every row.
            If GetAllRows Then
                If maxRecords > 0 Then
                    Try
                        ' Each Fill is retried once after a one-second pause on any exception. A
                        ' second failure propagates to the outer Catch, and the method returns
                        ' Nothing.
                        pDA.Fill(pDS, 0, maxRecords, "WS")
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(1000)
                        pDA.Fill(pDS, 0, maxRecords, "WS")
                    End Try
                Else
                    Try
                        pDA.Fill(pDS, "WS")
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(1000)
                        pDA.Fill(pDS, "WS")
                    End Try

                End If
                pTable = pDS.Tables("WS")
            Else
                Try
                    ' pCurrentPage is zero-based: with pPageSize 20, page 0 returns rows 1-20 and
                    ' page 2 returns rows 41-60 (pRowStart 40). Fill still reads the skipped rows
                    ' from the server and discards them, so later pages take longer to load.
                    pDA.Fill(pDS, pRowStart, pPageSize, "WS")
                Catch ex As Exception
                    System.Threading.Thread.Sleep(1000)
                    pDA.Fill(pDS, pRowStart, pPageSize, "WS")
                End Try

                pTable = pDS.Tables("WS")
            End If

            Return pTable

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            Return Nothing

        Finally
            'destroy objects
            pDS.Dispose()
            pDA.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Loads the whole result of pSQL without paging. pcnGlobal is not used; the command gets its
    ''' own OleDbConnection from gs_ConnectString, which Fill opens and closes around the load.
    ''' There is no retry as in gf_GetDataTable, so a single failed Fill goes to gp_ExceptionHandler
    ''' and returns Nothing.
    ''' </summary>
    Function gf_GetDataTable2(ByRef pcnGlobal As OleDbConnection, ByVal pSQL As String, Optional ByVal pAddToDataset As Boolean = True) As Data.DataTable
        'PURPOSE:
        'get data table from database and load it to passed dataset

        'PARAMETERS:
        'pSQL - SQL command

        Dim pDA As OleDbDataAdapter
        Dim pDS As DataSet
        Dim pTable As DataTable
        Dim pComm As OleDbCommand

        'return if there is no command
        If pSQL.Trim = "" Then Return Nothing


        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ' Under "SQL" the whole-result SqlClient version is used, and pcnGlobal is not passed
            ' on.
            Return gf_GetDataTable2SQLNative(CType(HttpContext.Current.Session("cnGlobalSQLNative"), SqlClient.SqlConnection), pSQL, pAddToDataset)
        End If

        'create a new data adapter
        pComm = New OleDbCommand(pSQL, New OleDbConnection(HttpContext.Current.Session("gs_ConnectString")))
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        pDA = New OleDbDataAdapter(pComm)

        'create a dataset
        pDS = New DataSet

        'create a datatable
        pTable = New DataTable

        Try
            'load the dataset
            pDS.EnforceConstraints = False
            pComm.Connection.ConnectionString = HttpContext.Current.Session("gs_ConnectString")
            ' With pAddToDataset, the table is created inside the DataSet and named "WS".
            ' Otherwise Fill loads the standalone pTable, whose TableName stays empty, so callers
            ' find the table by the name "WS" only in the first case.
            If pAddToDataset Then
                pDA.Fill(pDS, "WS")
                pTable = pDS.Tables("WS")
            Else
                pDA.Fill(pTable)
            End If

            Return pTable

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            Return Nothing

        Finally
            'destroy objects
            pDS.Dispose()
            pDA.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' SqlClient version of gf_GetDataTable with the same paging rules, reached when the provider
    ''' is "SQL". pcnGlobalSQLNative is not read; the command runs on a new SqlConnection from
    ''' gs_ConnectStringSQLNative, which Fill opens and closes. Unlike the OLE DB version, there is
    ''' no one-second retry.
    ''' </summary>
    Function gf_GetDataTableSQLNative(ByRef pcnGlobalSQLNative As SqlClient.SqlConnection, ByVal pSQL As String, ByVal pCurrentPage As Short, ByVal pPageSize As Short, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As Data.DataTable
        'PURPOSE:
        'get data table from database and load it to passed dataset

        'PARAMETERS:
        'pSQL - SQL command
        'pCurrentPage - page currently viewable
        'pPageSize - number of rows in a page

        'RETURN:
        'Data table

        Dim pDA As SqlClient.SqlDataAdapter
        Dim pDS As DataSet
        Dim pTable As DataTable

        Dim pComm As SqlClient.SqlCommand
        Dim pRowStart As Integer

        'return if there is no command
        If pSQL.Trim = "" Then Return Nothing

        'create a new data adapter
        pComm = New SqlClient.SqlCommand(pSQL, New SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative")))
        pComm.CommandText = pSQL
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        ' The adapter wraps the prepared command, so the timeout set above applies to every Fill.
        pDA = New SqlClient.SqlDataAdapter(pComm)

        'create a dataset
        pDS = New DataSet()

        'create a datatable
        pTable = New DataTable()

        ' This multiplication runs before the Try. The page index is widened to Integer so
        ' start rows above 32767 do not overflow.
        pRowStart = CInt(pCurrentPage) * pPageSize

        Try
            'load the dataset
            pDS.EnforceConstraints = False
            ' Same branches as the OLE DB version. With GetAllRows, a maxRecords above 0 takes the
            ' first maxRecords rows and 0 or less takes all rows. Otherwise the rows are
            ' pRowStart+1 to pRowStart+pPageSize, so page 1 at 25 rows gives rows 26-50.
            If GetAllRows Then
                If maxRecords > 0 Then
                    pDA.Fill(pDS, 0, maxRecords, "WS")
                Else
                    pDA.Fill(pDS, "WS")
                End If
                pTable = pDS.Tables("WS")
            Else
                pDA.Fill(pDS, pRowStart, pPageSize, "WS")
                pTable = pDS.Tables("WS")
            End If

            ' Returns the "WS" table of a DataSet that is disposed in Finally; the table keeps its
            ' rows for the caller.
            Return pTable

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            Return Nothing

        Finally
            'destroy objects
            pDS.Dispose()
            pDA.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Whole-result SqlClient load on a new connection from gs_ConnectStringSQLNative;
    ''' pcnGlobalSQLNative is not read. There is no blank-command check, so an empty SQL reaches
    ''' Fill, whose exception goes to gp_ExceptionHandler and yields Nothing. gf_GetDataTable2
    ''' rejects blank text before forwarding here.
    ''' </summary>
    Function gf_GetDataTable2SQLNative(ByRef pcnGlobalSQLNative As SqlClient.SqlConnection, ByVal SQL As String, Optional ByVal pAddToDataset As Boolean = True) As Data.DataTable
        'PURPOSE:
        'get data table from database and load it to passed dataset

        'PARAMETERS:
        'SQL - SQL command

        Dim pDA As SqlClient.SqlDataAdapter
        Dim pDS As DataSet
        Dim pTable As DataTable
        Dim pComm As SqlClient.SqlCommand

        'create a new data adapter
        pComm = New SqlClient.SqlCommand(SQL, New SqlClient.SqlConnection(HttpContext.Current.Session("gs_ConnectStringSQLNative")))
        pComm.CommandText = SQL
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            pComm.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        pDA = New SqlClient.SqlDataAdapter(pComm)

        'create a dataset
        pDS = New DataSet

        'create a datatable
        pTable = New DataTable

        Try
            'load the dataset
            pDS.EnforceConstraints = False
            ' pAddToDataset chooses between a "WS" table inside the DataSet and the unnamed
            ' standalone pTable, as in gf_GetDataTable2.
            If pAddToDataset Then
                pDA.Fill(pDS, "WS")
                pTable = pDS.Tables("WS")
            Else
                pDA.Fill(pTable)
            End If

            Return pTable

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            Return Nothing

        Finally
            'destroy objects
            pDS.Dispose()
            pDA.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader that the caller must close or dispose, which also closes the
    ''' connection because of CommandBehavior.CloseConnection. The connection is a new one from
    ''' gs_ConnectString, and pCN is not read. Failures are not passed to gp_ExceptionHandler: a
    ''' failed open throws directly, and a failed ExecuteReader closes the connection and rethrows.
    ''' </summary>
    Function gf_ExecuteReader(ByVal sSQL As String, ByVal pCN As OleDbConnection) As IDataReader
        Dim drxTemp As IDataReader
        Dim pConnection As OleDbConnection
        Dim cmd1 As OleDbCommand

        ' A blank command returns Nothing, as does the SQL path for blank text, so callers must
        ' check for Nothing before reading.
        If sSQL.Trim() = "" Then Return Nothing  'return if there is no command 

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            Return gf_ExecuteReaderSQLNative(sSQL, HttpContext.Current.Session("cnGlobalSQLNative"))
        End If

        'New a connection object
        pConnection = New OleDbConnection()

        'initialize the Connectionstring of the connection
        pConnection.ConnectionString = HttpContext.Current.Session("gs_ConnectString")
        ' Open is outside any Try, so a connection failure throws straight to the caller, with
        ' nothing left open.
        pConnection.Open()
        'New a command object
        cmd1 = New OleDbCommand

        cmd1.CommandText = sSQL
        cmd1.Connection = pConnection
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            cmd1.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        'execute the ExecuteReader function and store it to the drxTemp object
        Try
            ' CloseConnection ties the connection's lifetime to the reader, since nothing else
            ' keeps a reference to pConnection after return.
            drxTemp = cmd1.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            ' Without this close, the connection opened above would stay open after a failed
            ' ExecuteReader. Throw then rethrows the original exception with its stack trace
            ' intact.
            pConnection.Close()
            Throw
        End Try

        Return drxTemp

    End Function

    ''' <summary>
    ''' SqlClient twin of gf_ExecuteReader. pCN is not read; a new SqlConnection from
    ''' gs_ConnectStringSQLNative is opened per call and closed with the reader through
    ''' CommandBehavior.CloseConnection. Failures propagate to the caller.
    ''' </summary>
    Function gf_ExecuteReaderSQLNative(ByVal pSQL As String, ByVal pCN As SqlClient.SqlConnection) As IDataReader
        Dim drxTemp As IDataReader
        Dim pConnection As SqlClient.SqlConnection
        Dim cmd1 As SqlClient.SqlCommand

        If pSQL.Trim() = "" Then Return Nothing  'return if there is no command 

        pConnection = New SqlClient.SqlConnection()
        pConnection.ConnectionString = HttpContext.Current.Session("gs_ConnectStringSQLNative")
        ' As in the OLE DB version, a failed open throws to the caller directly.
        pConnection.Open()
        'New a command object
        cmd1 = New SqlClient.SqlCommand

        cmd1.CommandText = pSQL
        cmd1.Connection = pConnection
        'WA07688 - apply the Command Timeout if defined
        If HttpContext.Current.Session("BQCommandTimeOut") IsNot Nothing Then
            cmd1.CommandTimeout = CInt(HttpContext.Current.Session("BQCommandTimeOut"))
        End If
        'execute the ExecuteReader function and store it to the drxTemp object
        Try
            drxTemp = cmd1.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            pConnection.Close()
            Throw
        End Try

        Return drxTemp

    End Function

    ''' <summary>
    ''' Returns 1 when any argument is empty, the value fails to parse for its type or the DELETE
    ''' fails. Returns 0 once the DELETE has run. The affected-row count is not returned, so 0 does
    ''' not mean a row was removed.
    ''' </summary>
    Function gf_DeleteRecord(ByVal ls_FieldValue As String, ByVal ls_FieldType As String, ByVal ls_FieldName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As OleDbConnection) As Short
        'PURPOSE:
        'Form ER531 - Delete record
        'OUTPUT:
        '       0 = Successful 
        '       1 = UnSuccessful
        Dim ls_SQL As String

        ' Or evaluates every comparison. A Nothing argument also compares equal to "" under VB
        ' string comparison, so missing values return 1 as well.
        If ls_FieldValue = "" Or ls_FieldType = "" Or ls_FieldName = "" Or ls_TableName = "" Or ls_DataProvider = "" Then
            Return (1)
        End If

        ' Table and field names are concatenated as given, so they must already be valid
        ' identifiers for the target database.
        ls_SQL = "DELETE FROM " & ls_TableName & " "

        ' Only the exact, case-sensitive strings "GUID" and "Integer" add a WHERE clause. Any
        ' other type value returns 1 without issuing the DELETE.
        Select Case ls_FieldType
            Case "GUID"
                Dim lg_Value As Guid
                ' TryParse only validates the value; the original text, not lg_Value, is what goes
                ' into the SQL.
                If Not Guid.TryParse(ls_FieldValue, lg_Value) Then
                    Return (1)
                End If

                ' ls_DataProvider picks only the GUID literal syntax; which connection runs the
                ' DELETE still follows Session("gs_DataProvider") inside gf_ExecuteQuery. For a
                ' value X and field ID, Jet gets "WHERE ID = {guid {X}};" and other providers get
                ' "WHERE ID = '{X}';".
                If UCase(ls_DataProvider) = "JET" Then
                    ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = " & "{guid {" & ls_FieldValue & "}};"
                Else
                    ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = " & "'{" & ls_FieldValue & "}';"
                End If

            Case "Integer"
                Dim ll_Value As Long
                ' Long.TryParse accepts an optional sign and surrounding whitespace, so " -5 "
                ' passes. The text is used unquoted: "42" gives "DELETE FROM T WHERE ID = 42;".
                If Not Long.TryParse(ls_FieldValue, ll_Value) Then
                    Return (1)
                End If
                ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = " & ls_FieldValue & ";"
            Case Else
                Return (1)
        End Select

        ' gf_ExecuteQuery yields -1 when the command fails, and that maps to 1. Under "SQL", pCN
        ' is not used by that call.
        If gf_ExecuteQuery(pCN, ls_SQL) < 0 Then Return (1)

        Return (0)

    End Function

    ''' <summary>
    ''' Text-key variant: the value is always quoted as a string literal, and ls_DataProvider is
    ''' accepted but not read. Returns 1 for an empty value, field name or table name or for a
    ''' failed DELETE, and 0 otherwise.
    ''' </summary>
    Function gf_DeleteRecord(ByVal ls_FieldValue As String, ByVal ls_FieldName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As OleDbConnection) As Short
        'PURPOSE:
        'Form ER531 - Delete record
        'OUTPUT:
        '       0 = Successful 
        '       1 = UnSuccessful
        Dim ls_SQL As String

        If ls_FieldValue = "" Or ls_FieldName = "" Or ls_TableName = "" Then
            Return (1)
        End If

        ls_SQL = "DELETE FROM " & ls_TableName & " "

        ' Single quotes are doubled so the value stays one literal: O'Brien becomes 'O''Brien'.
        ls_SQL = ls_SQL & "WHERE " & ls_FieldName & " = " & "'" & ls_FieldValue.Replace("'", "''") & "';"

        If gf_ExecuteQuery(pCN, ls_SQL) < 0 Then Return (1)

        Return (0)

    End Function

    ''' <summary>
    ''' Runs a scalar query on the caller's SqlConnection and returns the result as text, without a
    ''' per-call connection. A closed connection is opened and left open for the caller; a Nothing
    ''' connection returns String.Empty. BQCommandTimeOut is not applied, so the SqlCommand default
    ''' of 30 seconds holds. A failed Open throws to the caller, while a failed query goes to
    ''' gp_ExceptionHandler and returns String.Empty.
    ''' </summary>
    Function gf_ExecuteQueryScalarNativeCore(ByVal pString As String, ByVal pCN As SqlClient.SqlConnection) As String
        'PURPOSE:
        'Execute the command sent as string and returns a scalar value

        'PARAMETERS:
        'pCN = connection to use 
        'pString = query string or SQL statement

        'return if there is no command
        If pString.Trim = String.Empty Then
            Return String.Empty
        End If
        Dim pValue As Object

        Dim pReturn As String
        If Not (pCN Is Nothing) Then
            'For all SQL command, Open it
            If pCN.State = ConnectionState.Closed Then
                'open connection
                pCN.Open()
            End If
            Dim pComm As SqlClient.SqlCommand
            pComm = New SqlClient.SqlCommand(pString, pCN)
            Try

                'execute command
                pValue = pComm.ExecuteScalar
                If IsDBNull(pValue) Or pValue Is Nothing Then
                    pValue = ""
                End If
                pReturn = pValue.ToString
            Catch ex As Exception
                Call gp_ExceptionHandler(ex, False)
                pReturn = String.Empty
            Finally
                'destroy object
                pComm = Nothing

            End Try
        Else
            Return String.Empty
        End If
        Return pReturn

    End Function

    ''' <summary>
    ''' Runs a non-query on the given SqlConnection or, when given Nothing, on a temporary
    ''' connection to gs_HostConnectString. Returns the affected-row count, or -1 for a blank
    ''' command. Failures are not passed to gp_ExceptionHandler but rethrown to the caller. A passed
    ''' connection is opened if it is closed and then left open.
    ''' </summary>
    Function gf_ExecuteQueryNativeCore(ByVal pcnGlobal As SqlClient.SqlConnection, ByVal pString As String) As Integer
        'PURPOSE:
        'Execute the command sent as string

        'PARAMETERS:
        'pcnGlobal = connection to use (leave empty to open own connection)
        'pString = query string / SQL statement
        'Return:
        'Affected Row integer
        Dim pNoRows As Integer

        pNoRows = -1

        'return if there is no command
        If pString.Trim <> "" Then
            'Check if connection was passed
            Dim lb_OwnConnection As Boolean = (pcnGlobal Is Nothing)
            If pcnGlobal Is Nothing Then
                ' With no connection passed, a new one is built from gs_HostConnectString. It is
                ' opened below and closed again after the command runs.
                Dim tmpConnection As New SqlClient.SqlConnection
                tmpConnection.ConnectionString = HttpContext.Current.Session("gs_HostConnectString")
                pcnGlobal = tmpConnection
            End If
            If Not (pcnGlobal Is Nothing) Then
                If pcnGlobal.State = ConnectionState.Closed Then
                    ' Only a Closed connection is opened. A failed Open throws to the caller
                    ' before any command is built.
                    pcnGlobal.Open()
                End If
                Dim pComm As SqlClient.SqlCommand
                pComm = New SqlClient.SqlCommand(pString, pcnGlobal)
                Try

                    'execute command
                    pNoRows = pComm.ExecuteNonQuery
                Catch ex As Exception
                    Throw ex
                Finally
                    'destroy object
                    pComm = Nothing
                    If lb_OwnConnection Then pcnGlobal.Close()

                End Try
            End If
        End If
        ' Returns ExecuteNonQuery's count, or -1 when pString is blank; a Nothing pString throws
        ' from Trim.
        Return pNoRows
    End Function

    ''' <summary>
    ''' Wraps gf_ExecuteQueryScalarNativeCore so that exceptions it lets through, such as a failed
    ''' Open of pCN, go to gp_ExceptionHandler and give String.Empty. ConnectionDBType is not read.
    ''' </summary>
    Function gf_ExecuteQueryScalarNative(ByVal pString As String, ByVal pCN As SqlClient.SqlConnection, Optional ByVal ConnectionDBType As String = "HOSTDB") As String
        'PURPOSE:
        'Execute the command sent as string and returns a scalar value

        'PARAMETERS:
        'pCN = connection to use 
        'pString = query string or SQL statement

        Dim pValue As Object
        pValue = String.Empty

        'return if there is no command
        If pString.Trim <> "" Then
            Try
                pValue = gf_ExecuteQueryScalarNativeCore(pString, pCN)
            Catch ex As Exception
                Call gp_ExceptionHandler(ex, False)
            End Try
        End If
        ' pValue starts as String.Empty, so a blank command and an exception from the core both
        ' return an empty string.
        Return pValue

    End Function

    ''' <summary>
    ''' Paged or full load on the caller's SqlConnection, with the same paging rules as
    ''' gf_GetDataTable. Fill opens a closed pcnGlobal and closes it afterwards, and leaves an open
    ''' one open. ConnectionDBType is not read and BQCommandTimeOut is not applied. Failures go to
    ''' gp_ExceptionHandler and return Nothing.
    ''' </summary>
    Function gf_GetDataTableNativeCore(ByVal pcnGlobal As SqlClient.SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Short, ByVal pPageSize As Short, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False, Optional ByVal ConnectionDBType As String = "HOSTDB") As Data.DataTable
        'PURPOSE:
        'get data table from database and load it to passed dataset

        'PARAMETERS:
        'SQL - SQL command
        'pCurrentPage - page currently viewable
        'pPageSize - number of rows in a page

        'RETURN:
        'Data table

        Dim pDA As SqlClient.SqlDataAdapter
        Dim pDS As DataSet
        Dim pTable As DataTable

        Dim pRowStart As Integer

        'return if there is no command
        If SQL.Trim = "" Then Return Nothing

        'create a new data adapter
        pDS = New DataSet()
        pTable = New DataTable()

        ' This product is computed before the Try. The page index is widened to Integer so
        ' start rows above 32767 do not overflow.
        pRowStart = CInt(pCurrentPage) * pPageSize

        ' The adapter builds its select command from the SQL text and the passed connection. A
        ' Nothing pcnGlobal makes Fill throw inside the Try, which yields Nothing.
        pDA = New SqlClient.SqlDataAdapter(SQL, pcnGlobal)

        Try
            'load the dataset
            pDS.EnforceConstraints = False
            ' With GetAllRows, a maxRecords of 0 or less loads every row. For paging, page 3 at 10
            ' rows skips 30 and returns rows 31-40.
            If GetAllRows Then
                If maxRecords > 0 Then
                    pDA.Fill(pDS, 0, maxRecords, "WS")
                Else
                    pDA.Fill(pDS, "WS")
                End If
                pTable = pDS.Tables("WS")
                Return pTable
            Else
                pDA.Fill(pDS, pRowStart, pPageSize, "WS")
                pTable = pDS.Tables("WS")
                Return pTable
            End If

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False)
            Return Nothing

        Finally
            'destroy objects
            pTable.Dispose()
            pDS.Dispose()
            pDA.Dispose()

        End Try
    End Function
End Module
