Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Partial Public Module mdlGProc






    Public Sub gp_SetCultureSessions()
        HttpContext.Current.Session("cultureSetting") = RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper
        HttpContext.Current.Session("currencyDecimalSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString
        HttpContext.Current.Session("CurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol.ToString
        HttpContext.Current.Session("CurrencyGroupSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString
        HttpContext.Current.Session("CurrencyFormat") = ""
        HttpContext.Current.Session("NumberFormat") = ""
        HttpContext.Current.Session("NumberFormat") = "0" & HttpContext.Current.Session("currencyDecimalSeparator")
        Dim i As Short
        For i = 0 To CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits - 1
            HttpContext.Current.Session("NumberFormat") = HttpContext.Current.Session("NumberFormat") & "0"
        Next
        HttpContext.Current.Session("CurrencyFormat") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & HttpContext.Current.Session("NumberFormat")
        HttpContext.Current.Session("ShortDateTimePattern") = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
    End Sub

    Public Function gf_ConvertNumToUSDecimal(ByVal objNumValue As String) As String
        'Note: Replaces all Currency Symbol, Group Separator, Decimal Character with 'Nothing'
        '      And Changes the Decimal Character if default is not '.' to '.'
        'Input:  Number in any format (e.g. 678.987,00 ; 678د.إ.987;00)
        'Return: Only the number with valid US decimal (e.g. 678987.00)

        Dim ret As String

        If objNumValue = "" Then
            ret = ""
        Else
            ret = objNumValue.Replace(gs_decCurrSym, "").Replace(gs_decGroupSep, "").Replace(gs_decChar, ".")
        End If
        Return ret
    End Function

    Public Function gf_ConvertUSNumToGlobalDecimal(ByVal objNumValue As String) As String
        'Note: Changes the Decimal Character in US Format(.) from your locale decimal character
        '      Cultures where decimal character is used instead of (,)
        'Arguments:  objNumValue - Number with US Decimal Character 
        'Returns:   Number with Local Decimal Separator Character
        '           Nothing - if value passed is nothing
        'Assumptions:
        '         All data is passed to this fucntion should be converted already to US Format
        '* gf_AppendSQLEditItem
        '* vBC - all queries
        '* gp_LoadData - QueryLoc

        Dim ret As String

        If objNumValue = "" Then
            ret = ""
        Else
            ret = objNumValue.Replace(".", gs_decChar)

        End If

        Return ret
    End Function


    Public Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET") As String

        Dim SNewData As String = ""
        Dim strCurNum As String

        SNewData = pValue

        Select Case pDataType.ToLower
            Case "guid"     'GUID data type
                If SNewData = "" Then
                    SNewData = "NULL"
                ElseIf pDataProvider = "JET" Then
                    SNewData = "{guid {" & SNewData & "}}"

                Else
                    SNewData = "'{" & SNewData & "}'"
                End If

            Case "number"

                If SNewData = "" Then
                    SNewData = "NULL"
                Else
                    strCurNum = ""

                    'Cast Value into gf_ConvertUSNumToGlobalDecimal (US decimal value)
                    strCurNum = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(SNewData)))

                    If IsNumeric(strCurNum) Then

                        'Cast strCurNum into gf_ConvertNumToUSDecimal (US decimal value)
                        strCurNum = gf_ConvertNumToUSDecimal(strCurNum)

                        SNewData = "" & strCurNum & ""
                    Else
                        SNewData = ""
                        GoTo Exit_Function

                    End If

                End If

            Case "currency"
                If SNewData = "" Then
                    SNewData = "NULL"
                Else
                    SNewData = gf_ConvertNumToUSDecimal(FormatNumber(CDec(gf_ConvertUSNumToGlobalDecimal(SNewData)), 2, False, False, False))
                End If

            Case "date" ' Date dattype supports LongDate
                If pFieldName.ToLower = "lastupdated" Then
                    SNewData = MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
                End If
                If SNewData = "" Then
                    SNewData = "NULL"
                Else
                    If pDataProvider = "JET" Then
                        SNewData = "#" & SNewData & "#"

                    Else
                        SNewData = "'" & SNewData & "'"
                    End If
                End If

            Case Else 'Default: String data type
                If SNewData = "" Then
                    SNewData = "NULL"      ' No Record
                Else
                    SNewData = gf_CleanString(SNewData)
                    SNewData = "'" & SNewData & "'"
                End If
        End Select

        SNewData = pFieldName & " = " & SNewData
Exit_Function:
        Return SNewData

    End Function


    Public Function gf_AppendSQLInsertString(ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET") As String
        '********************************************************************************
        ' Description:  Change pValue to Specific Data Type.
        ' Parameters:   Value to be changed to pDataType.
        ' Returns:      string
        '********************************************************************************

        Dim sNewData As String = ""
        Dim strCurNum As String

        sNewData = pValue

        Select Case pDataType.ToLower
            Case "guid"     'GUID data type
                If sNewData = "" Then
                    sNewData = "NULL"
                ElseIf pDataProvider = "JET" Then
                    sNewData = "{guid {" & sNewData & "}}"

                Else
                    sNewData = "'{" & sNewData & "}'"

                End If

            Case "number" '[# added: case to change Number Format to US Dec]
                If sNewData = "" Then
                    sNewData = "NULL"
                Else
                    strCurNum = ""

                    strCurNum = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(sNewData)))

                    If IsNumeric(strCurNum) Then

                        'Cast strCurNum into gf_ConvertNumToUSDecimal (US decimal value)
                        strCurNum = gf_ConvertNumToUSDecimal(strCurNum)

                        sNewData = "" & strCurNum & ""
                    Else
                        sNewData = ""

                    End If

                End If

            Case "currency"
                If sNewData = "" Then
                    sNewData = "NULL"
                Else
                    sNewData = gf_ConvertNumToUSDecimal(FormatNumber(CDec(gf_ConvertUSNumToGlobalDecimal(sNewData)), 2, False, False, False))
                End If


            Case "date", "date2"
                If sNewData = "" Then
                    sNewData = "NULL"
                Else
                    If pDataType.ToLower = "date2" Then

                        sNewData = System.TimeZone.CurrentTimeZone.ToUniversalTime(CDate(sNewData)).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)

                    End If
                    If pDataProvider = "JET" Then
                        sNewData = "#" & sNewData & "#"
                    Else
                        sNewData = "'" & sNewData & "'"
                    End If
                End If


            Case Else 'Default: String data type
                If sNewData = "" Then
                    sNewData = "NULL"      ' No Record
                Else
                    sNewData = gf_CleanString(sNewData)
                    sNewData = "'" & sNewData & "'"
                End If
        End Select
        Return sNewData

    End Function
End Module
