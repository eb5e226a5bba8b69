' Works out the bill and cost rate for one employee's time on an activity and project, and hands
' them back through ByRef parameters together with fee-schedule extras: classification, memo,
' minimum hours and three tax rates. Employee rates come first. When the project's ACRateSwitch is
' set, nonzero activity rates can replace them, and overtime reads the OT columns instead. If
' pFSID or the project names a fee schedule, the matching schedule row with the lowest
' PriorityNumber then overrides or rescales those rates. Every lookup runs on the session
' connection cnGlobal, and the GENERAL_ALLOW_ZERO_RATES_IN_SFS setting decides whether a zero in
' the schedule counts as a real value.
Imports BQ.TimeLock
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Partial Public Module mdlTimeExpense

	''' <summary>
	''' With no As clause the function returns Object: True when a schedule applies but no row
	''' matches, otherwise Nothing. Callers read the real outcome from the ByRef arguments. Optional
	''' outputs are left as passed unless a matching schedule row sets them.
	''' </summary>
	Public Function gp_GetCorrectTimeRates(ByVal pEmployeeID As String, ByVal pActivityID As String, ByVal pProjectID As String, ByVal pIsOT As Boolean, ByRef pBillRate As Decimal, ByRef pCostRate As Decimal, ByRef pRuleName As String, Optional ByRef pSFSClassification As String = "", Optional ByVal pFSID As String = "", Optional ByRef pMemo As String = "", Optional ByRef pMinHrs As Double = 0, Optional ByRef pSFSTax1 As Double = -9999, Optional ByRef pSFSTax2 As Double = -9999, Optional ByRef pSFSTax3 As Double = -9999)
		'DESCRIPTION: This function finds the Bill / Cost rates for the employee.
		Try

			'Looks at the employee's default rates.
			'If this turns out to be zero, it then uses the bill rules that have been set up in bill rate table.

			Dim S As String = ""
			Dim lvEmployeeID As String = ""
			Dim lvProjectID As String = ""
			Dim lvFSID As String = ""
			Dim lvFSBillRate As String = ""
			Dim lvFSCostRate As String = ""

			Dim lvActivityID As String = ""

			Dim lvFSBRMarkup As String = "" ' Bill Rate Markup
			Dim lvDRMulti As String = ""	' Direct Rate muliplier
			Dim lvFSOTMulti As String = ""
            Dim NewBR As String = ""

            Dim lvACSwitch As String = ""
            Dim lvSwitchSQL As String = ""

            Dim lvUseACRates As Boolean = False
            Dim lvAllowZeroRateinFS As Boolean = False

            ' Read once and reused throughout. When true, a schedule zero is a real rate and zero
            ' taxes stay 0; when false, zero means "not set".
            lvAllowZeroRateinFS = gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")

            lvSwitchSQL = "SELECT ACRateSwitch FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
            lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
            ' A blank or "0" switch means employee rates only. Any other value lets nonzero
            ' activity rates replace them below.
            If lvACSwitch.Trim() = "" Or lvACSwitch.Trim() = "0" Then
                lvUseACRates = False
            Else
                lvUseACRates = True
            End If

			If pIsOT = True Then	'This is from timecard entry, where an employee clocks OT.
				If lvUseACRates = False Then

					' Without activity rates, the OT bill rate is the employee's OT rate, then the
					' regular bill rate, then 0. Only a blank result falls through, so a stored 0
					' is kept.
					lvSwitchSQL = "SELECT EmpOTBillRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
					lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
					If lvACSwitch <> "" Then
						pBillRate = lvACSwitch
					Else
						lvSwitchSQL = "SELECT EmpBillRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
						lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
						If lvACSwitch <> "" Then
							pBillRate = lvACSwitch
						Else
							pBillRate = 0
						End If
					End If
				Else
					lvSwitchSQL = "SELECT OTBR FROM Activity WHERE ActivityID = '" & Replace(pActivityID, "'", "''") & "' "
						' When FRMTIMECARD_IGNORE_OT is on, the query also excludes the four
						' activity IDs held in the session's gs_DefaultGEN* values. For those
						' activities it finds nothing, so the employee OT bill rate is used.
						Dim lvIgnoreOT As Boolean = gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_IGNORE_OT", "0", False, "")
						If lvIgnoreOT = True Then
							lvSwitchSQL += "AND (ActivityID <> '" & Replace(Current.Session("gs_DefaultGENHOL") & "", "'", "''") & "' "
							lvSwitchSQL += "AND ActivityID <> '" & Replace(Current.Session("gs_DefaultGENVAC") & "", "'", "''") & "' "
							lvSwitchSQL += "AND ActivityID <> '" & Replace(Current.Session("gs_DefaultGENSICK") & "", "'", "''") & "' "
							lvSwitchSQL += "AND ActivityID <> '" & Replace(Current.Session("gs_DefaultGENCOMP") & "", "'", "''") & "')"
						End If
						lvSwitchSQL += ";"

					lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
					' Unlike the employee lookups, a zero OTBR also counts as missing. The
					' fallback here skips EmpBillRate, so a blank employee OT rate gives 0.
					If lvACSwitch <> "" And Val(lvACSwitch) <> 0 Then
						pBillRate = lvACSwitch
					Else
						lvSwitchSQL = "SELECT EmpOTBillRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
						lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
						If lvACSwitch <> "" Then
							pBillRate = lvACSwitch
						Else
							pBillRate = 0
						End If
					End If
				End If
			Else
					' Regular time takes the employee bill rate first. A nonzero AC_BillRate then
					' replaces it when activity rates are on.
					lvSwitchSQL = "SELECT EmpBillRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"

					lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
					If lvACSwitch <> "" Then
						pBillRate = lvACSwitch
					Else
						pBillRate = 0
					End If

					If lvUseACRates = True Then
						lvSwitchSQL = "SELECT AC_BillRate FROM Activity WHERE ActivityID = '" & Replace(pActivityID, "'", "''") & "';"

						lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
						If lvACSwitch <> "" AndAlso CDec(lvACSwitch) <> 0 Then
							pBillRate = lvACSwitch
						End If
					End If
			End If
			If pIsOT = True Then 'This is from timecard entry, where an employee clocks OT. Change to OT cost rate if an employee clocks OT.
				' Employee cost rates are loaded with OverheadFactor; e.g. EmpOTCostRate 40 × 1.25
				' gives 50. OT uses this only when it is positive, else the loaded regular cost.
				lvSwitchSQL = "SELECT EmpOTCostRate*OverheadFactor AS EmpOTCostRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
				lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
				If lvACSwitch <> "" AndAlso CDec(lvACSwitch) > 0 Then
					pCostRate = lvACSwitch
				Else
					lvSwitchSQL = "SELECT EmpCostRate*OverheadFactor AS EmpCostRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"

					lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
					If lvACSwitch <> "" Then
						pCostRate = lvACSwitch
					Else
						pCostRate = 0
					End If
				End If
			Else
				lvSwitchSQL = "SELECT EmpCostRate*OverheadFactor AS EmpCostRate FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
				lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
				If lvACSwitch <> "" Then
					pCostRate = lvACSwitch
				Else
					pCostRate = 0
				End If

				lvSwitchSQL = "SELECT ACRateSwitch FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
				lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))

				' A nonzero AC_CostRate replaces the loaded employee cost as stored, with no
				' overhead factor applied.
				If lvUseACRates = True Then
					lvSwitchSQL = "SELECT AC_CostRate FROM Activity WHERE ActivityID = '" & Replace(pActivityID, "'", "''") & "';"
					lvACSwitch = mdlGDataAccess.gf_ExecuteQueryScalar(lvSwitchSQL, Current.Session("cnGlobal"))
					If lvACSwitch <> "" AndAlso CDec(lvACSwitch) <> 0 Then
						pCostRate = lvACSwitch
					End If
				End If
			End If

			' An explicit pFSID wins over the project's own schedule. A blank result skips all
			' schedule logic and leaves the rates found above.
			If pFSID = "" Then 'This function is being called from frmtimeCard.aspx, which has not yet saved project to timesheet datarow.
				S = "SELECT FSID FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
				lvFSID = mdlGDataAccess.gf_ExecuteQueryScalar(S, Current.Session("cnGlobal"))
			Else
				lvFSID = pFSID
			End If

			If lvFSID <> "" Then
				lvEmployeeID = pEmployeeID
				lvProjectID = pProjectID
				lvActivityID = pActivityID

				' A row for this schedule matches when the activity is named directly or through
				' its activity group, and the employee directly or through its employee group.
				' Employee is joined through the employee group and Employee_1 through the row's
				' own EmployeeID, so one column of each rate pair can be null depending on how the
				' row matched.
				S = "SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate, fsd.FSCostRate, fsd.FSOTMulti,fsd.FSMemo,fsd.FSMinHours,"
				S += " fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup,  fsd.Classification,"
				S += " ActivityGroupDetail.ActivityID AS ActivityID_1 , EmployeeGroupDetail.EmployeeID,"
				S += "fsd.Tax1_Rate,fsd.Tax2_Rate,fsd.Tax3_Rate,"
				S += " Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,"
				S += " Employee.EmpOTBillRate, Employee_1.EmpBillRate as EmpBillRate_1, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate,"
				S += " Employee_1.EmpCostRate*Employee_1.OverheadFactor AS EmpCostRate_1,"
				S += " Employee_1.EmpOTBillRate AS EmpOTBillRate_1,"
				S += " Employee_1.EmpCostRate AS EmpPayRate_1,"
				S += " Employee.EmpCostRate AS EmpPayRate,"
				S += " Employee.EmpOTCostRate*Employee.OverheadFactor AS EmpOTCostRate_1"
				S += " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail"
				S += " ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON"
				S += " fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON"
				S += " fsd.EmployeeID = Employee_1.EmployeeID) ON "
				S += " Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
				S += " WHERE ((FSID = '" & Replace(lvFSID, "'", "''") & "') "

				S += " AND ((fsd.ActivityID = '" & Replace(Trim(lvActivityID), "'", "''") & "' OR "
				S += " ActivityGroupDetail.ActivityID = '" & Replace(Trim(lvActivityID), "'", "''") & "') AND "
				S += " (fsd.EmployeeID = '" & Replace(Trim(lvEmployeeID), "'", "''") & "' OR "
				S += " EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(lvEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"


                Dim ds As DataTable = Nothing
                Dim ds1 As DataTable = Nothing
                Dim ds2 As DataTable = Nothing
                ' Rows come back by ascending PriorityNumber and only the first is read, so the
                ' lowest number wins when several rules match.
                ds = gf_GetDataTable2(CType(Current.Session("cnGlobal"), OleDbConnection), S, False)
                ' With no matching rule the function returns True early, and the rates from the
                ' earlier steps stand.
                If ds IsNot Nothing Then
                    If ds.Rows.Count = 0 Then
                        ' No rule / fields has been Found!
                        Return True
                    End If
                End If
                With ds
                    lvFSBillRate = .Rows(0)("FSBillRate") & ""
                    lvFSCostRate = .Rows(0)("FSCostRate") & ""
                    lvFSOTMulti = .Rows(0)("FSOTMulti") & ""
                    lvDRMulti = .Rows(0)("FSDirectMulti") & ""
                    lvFSBRMarkup = .Rows(0)("FSBRMarkup") & ""
                    pSFSClassification = .Rows(0)("Classification") & ""
                    pMemo = .Rows(0)("FSMemo") & ""

                    ' With zero rates allowed, a blank tax becomes 0 and a stored 0 stays 0.
                    ' Otherwise a blank or 0 becomes -9999, the same value as the parameters'
                    ' default.
                    If lvAllowZeroRateinFS = True Then
                        pSFSTax1 = If(.Rows(0)("Tax1_Rate") & "" = "", 0, .Rows(0)("Tax1_Rate"))
                        pSFSTax2 = If(.Rows(0)("Tax2_Rate") & "" = "", 0, .Rows(0)("Tax2_Rate"))
                        pSFSTax3 = If(.Rows(0)("Tax3_Rate") & "" = "", 0, .Rows(0)("Tax3_Rate"))
                    Else

                        pSFSTax1 = If(.Rows(0)("Tax1_Rate") & "" = "" OrElse .Rows(0)("Tax1_Rate") = 0, -9999, .Rows(0)("Tax1_Rate"))
                        pSFSTax2 = If(.Rows(0)("Tax2_Rate") & "" = "" OrElse .Rows(0)("Tax2_Rate") = 0, -9999, .Rows(0)("Tax2_Rate"))
                        pSFSTax3 = If(.Rows(0)("Tax3_Rate") & "" = "" OrElse .Rows(0)("Tax3_Rate") = 0, -9999, .Rows(0)("Tax3_Rate"))
                    End If
                    pMinHrs = If(.Rows(0)("FSMinHours") & "" = "", 0, .Rows(0)("FSMinHours"))
                    ' This Val result replaces the one just assigned; a blank column gives 0.
                    pMinHrs = Val(.Rows(0)("FSMinHours") & "")
                    ' Turns any zero form, such as "0.00", into "0" so the string tests against
                    ' "0" below catch it.
                    If lvFSBillRate <> "" AndAlso Val(lvFSBillRate) = 0 Then lvFSBillRate = "0"
                    ' Each rate is copied between its group-matched and direct-matched column, so
                    ' the branches below can read either name. A column stays null only when both
                    ' were null.
                    If .Rows(0)("EmpBillRate_1") Is DBNull.Value Then .Rows(0)("EmpBillRate_1") = .Rows(0)("EmpBillRate")
                    If .Rows(0)("EmpBillRate") Is DBNull.Value Then .Rows(0)("EmpBillRate") = .Rows(0)("EmpBillRate_1")
                    If .Rows(0)("EmpCostRate_1") Is DBNull.Value Then .Rows(0)("EmpCostRate_1") = .Rows(0)("EmpCostRate")
                    If .Rows(0)("EmpCostRate") Is DBNull.Value Then .Rows(0)("EmpCostRate") = .Rows(0)("EmpCostRate_1")
                    If .Rows(0)("EmpPayRate_1") Is DBNull.Value Then .Rows(0)("EmpPayRate_1") = .Rows(0)("EmpPayRate")
                    If .Rows(0)("EmpPayRate") Is DBNull.Value Then .Rows(0)("EmpPayRate") = .Rows(0)("EmpPayRate_1")
                    If .Rows(0)("EmpOTCostRate_1") Is DBNull.Value Then .Rows(0)("EmpOTCostRate_1") = .Rows(0)("EmpOTCostRate")
                    If .Rows(0)("EmpOTCostRate") Is DBNull.Value Then .Rows(0)("EmpOTCostRate") = .Rows(0)("EmpOTCostRate_1")

                    ' There are three cases. First, the schedule gives a usable bill rate
                    ' (nonzero, or zero when allowed). Second, it does not, but this is OT with a
                    ' multiplier. Third, neither holds, and markup or a direct multiplier derives
                    ' the rate from employee rates.
                    If (lvFSBillRate <> "" _
                            And (lvFSBillRate <> "0" _
                            Or lvFSBillRate = "0" And lvAllowZeroRateinFS = True)) Then
                        If (pIsOT = True) Then
                            ' A multiplier of "0" counts as none. Example: FSBillRate 100 and
                            ' FSOTMulti 1.5 give a bill of 150, and FSCostRate 40 gives a cost of
                            ' 60.
                            If (lvFSOTMulti <> "" And lvFSOTMulti <> "0") Then
                                NewBR = .Rows(0)("FSBillRate") & ""
                                If NewBR = "" Then
                                    NewBR = .Rows(0)("EmpBillRate_1")
                                End If
                                pBillRate = NewBR * CDbl(.Rows(0)("FSOTMulti"))


                                lvFSCostRate = .Rows(0)("FSCostRate") & ""
                                If lvFSCostRate = "" Then
                                    lvFSCostRate = 0
                                End If
                                lvFSCostRate = CDec(lvFSCostRate * CDbl(.Rows(0)("FSOTMulti")))


                                ' When the scaled schedule cost is 0 and zeros are not allowed,
                                ' the EmpOTCostRate column is used, then EmpOTCostRate_1, and
                                ' neither is scaled by the multiplier.
                                If (lvFSCostRate = "" OrElse (lvFSCostRate = 0 AndAlso lvAllowZeroRateinFS = False)) Then
                                    lvFSCostRate = .Rows(0)("EmpOTCostRate") & ""
                                    If lvFSCostRate = "" Then lvFSCostRate = .Rows(0)("EmpOTCostRate_1") & ""
                                End If

                                lvFSCostRate = Trim(lvFSCostRate) & ""
                                If lvFSCostRate <> "" Then pCostRate = CDbl(lvFSCostRate)
                            Else
                                ' Without an OT multiplier the schedule bill rate is used
                                ' unscaled, even for OT. The schedule cost replaces the earlier
                                ' cost only when it is non-null and either nonzero or an allowed
                                ' zero.
                                pBillRate = .Rows(0)("FSBillRate")
                                If Not IsDBNull(.Rows(0)("FSCostRate")) _
                                AndAlso (CDec(.Rows(0)("FSCostRate")) <> 0 Or Convert.ToDouble(CDec(.Rows(0)("FSCostRate"))) = "0" And lvAllowZeroRateinFS = True) Then
                                    pCostRate = .Rows(0)("FSCostRate")
                                End If
                            End If
                        Else
                            ' Regular time follows the same rule: the schedule bill rate as is,
                            ' and the schedule cost when it is non-null and nonzero or an allowed
                            ' zero.
                            pBillRate = .Rows(0)("FSBillRate")
                            If Not IsDBNull(.Rows(0)("FSCostRate")) _
                            AndAlso (CDec(.Rows(0)("FSCostRate")) <> 0 Or Convert.ToDouble(CDec(.Rows(0)("FSCostRate"))) = "0" And lvAllowZeroRateinFS = True) Then
                                pCostRate = .Rows(0)("FSCostRate")
                            End If
                        End If
                    ElseIf (pIsOT = True And lvFSOTMulti <> "") Then
                        ' This branch is reached only when the schedule bill rate is blank or a
                        ' disallowed zero, so NewBR ends up as the employee's EmpBillRate_1.
                        NewBR = .Rows(0)("FSBillRate") & ""
                        If NewBR <> "" AndAlso Val(NewBR) = 0 Then NewBR = "0"
                        If NewBR = "" Or NewBR = "0" Then NewBR = .Rows(0)("EmpBillRate_1")
                        If lvDRMulti <> "" Then 'Bill rate on FS = Pay rate ALWAYS.
                            ' Pay rate is EmpCostRate without overhead. Example: pay 30 ×
                            ' FSOTMulti 1.5 × FSDirectMulti 2 gives a bill of 90.
                            pBillRate = CDbl(.Rows(0)("EmpPayRate_1")) * CDbl(.Rows(0)("FSOTMulti")) * CDbl(.Rows(0)("FSDirectMulti"))
                        Else
                            pBillRate = NewBR * CDbl(.Rows(0)("FSOTMulti"))
                        End If

                        lvFSCostRate = .Rows(0)("FSCostRate") & ""
                        If lvFSCostRate <> "" AndAlso Val(lvFSCostRate) = 0 Then lvFSCostRate = "0"
                        ' A blank or zero schedule cost falls back to the loaded EmpCostRate_1.
                        ' Either way the cost is then scaled by FSOTMulti; e.g. 40 × 1.5 gives 60.
                        ' If both are blank, the earlier cost stays.
                        If (lvFSCostRate = "" Or lvFSCostRate = "0") Then
                            lvFSCostRate = .Rows(0)("EmpCostRate_1") & ""
                        End If

                        lvFSCostRate = Trim(lvFSCostRate) & ""
                        If lvFSCostRate <> "" Then pCostRate = lvFSCostRate * CDbl(.Rows(0)("FSOTMulti"))
                    Else
                        ' Markup is applied to the employee's bill rate column; e.g. EmpBillRate
                        ' 80 × FSBRMarkup 1.25 gives 100. Markup wins over the direct multiplier,
                        ' and with neither set the bill rate from the earlier steps stays.
                        If (lvFSBRMarkup <> "") Then 'Bill rate on this FS = Cost Rate * Markup ALWAYS.
                            pBillRate = CDbl(.Rows(0)("EmpBillRate")) * CDbl(.Rows(0)("FSBRMarkup"))
                        ElseIf (lvDRMulti <> "") Then 'Bill rate on FS = Pay rate ALWAYS.
                            ' EmpPayRate is EmpCostRate without overhead, so a pay rate of 30 ×
                            ' FSDirectMulti 2 gives a bill of 60.
                            pBillRate = CDbl(.Rows(0)("EmpPayRate")) * CDbl(.Rows(0)("FSDirectMulti"))
                        End If
                        ' Here the schedule cost replaces the earlier cost when it is nonzero, or
                        ' when zero rates are allowed. A cost still at 0 then takes the employee's
                        ' regular or OT cost.
                        If Not IsDBNull(.Rows(0)("FSCostRate")) _
                        AndAlso (pIsOT = False) Then
                            If (CDec(.Rows(0)("FSCostRate")) <> 0 Or lvAllowZeroRateinFS = True) Then
                                pCostRate = .Rows(0)("FSCostRate")
                            End If
                        End If
                        If pCostRate = 0 Then
                            If (pIsOT = False) Then
                                pCostRate = .Rows(0)("EmpCostRate")
                            Else
                                pCostRate = .Rows(0)("EmpOTCostRate")
                            End If
                        End If
                    End If
                End With 'Rule matches
            End If
        Catch ex As Exception
            ' Any failure, such as a null or non-numeric value in a column converted above, goes
            ' to the shared handler. Outputs keep whatever was assigned before the failure.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

End Module
