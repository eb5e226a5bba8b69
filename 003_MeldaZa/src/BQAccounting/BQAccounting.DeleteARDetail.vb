' Removes accounts-receivable detail rows whose LinkedRecordID matches one ID or a list of IDs.
' Before removing them, it logs each TransactionDetailID into ChangeIDHistory with the current
' user, a UTC timestamp and operation 1. One WHERE clause is built once and shared by the INSERT
' and the DELETE, so both statements cover the same rows. SQL providers get quoted text keys and a
' formatted date, while other providers get GUID literals and a #-delimited date.
Namespace BQAccounting
Partial Public Class BQAccounting

    Public Sub DeleteARTransactionDetail(ByVal pTransactionID As String, Optional ByVal pTransactionIds As ArrayList = Nothing)
        Try
            SetDefaultAccounts()
            ' SetDefaultAccounts runs before this check, so the defaults are set even when neither
            ' argument names a record and nothing is deleted.
            If pTransactionID = "" AndAlso (pTransactionIds Is Nothing OrElse pTransactionIds.Count = 0) Then Exit Sub
            Dim lsUpdateCL As String
            Dim lsWhere As String
            ' A non-empty single ID takes precedence, and the list is then ignored.
            If pTransactionID <> "" Then
                If gs_DataProvider.ToUpper = "SQL" Then
                    lsWhere = " LinkedRecordID='" & SqlText(pTransactionID) & "' "
                Else

                    lsWhere = " LinkedRecordID={guid {" & GuidText(pTransactionID) & "}} "

                End If
            Else
                If pTransactionIds IsNot Nothing Then
                    Dim lsb As New Text.StringBuilder
                    Dim lsid As String
                    For Each lsid In pTransactionIds
                        If gs_DataProvider.ToUpper = "SQL" Then
                            ' An empty builder marks the first ID, so IDs A and B give
                            ' LinkedRecordID='A' OR LinkedRecordID='B'.
                            If lsb.ToString = "" Then
                                lsb.Append(" LinkedRecordID='" & SqlText(lsid) & "'")
                            Else
                                lsb.Append(" OR LinkedRecordID=")
                                lsb.Append("'" & SqlText(lsid) & "'")
                            End If
                        Else

                            If lsb.ToString = "" Then
                                lsb.Append(" LinkedRecordID={guid {" & GuidText(lsid) & "}}")
                            Else
                                lsb.Append(" OR LinkedRecordID=")
                                lsb.Append("{guid {" & GuidText(lsid) & "}}")
                            End If

                        End If
                    Next
                    lsWhere = lsb.ToString
                End If
            End If
            ' The history INSERT must run before the DELETE, because its SELECT reads the very
            ' rows that are about to be removed.
            lsUpdateCL = "INSERT INTO ChangeIDHistory "
            lsUpdateCL &= " SELECT  'ARTransactionDetails' AS BQTableName,TransactionDetailID AS OriginalID,TransactionDetailID AS NewID, '" & SqlText(gs_UserID) & "' AS LastUpdatedBy, "
            If gs_DataProvider.ToUpper = "SQL" Then
                lsUpdateCL &= " '" & MakeUSDATE(Date.UtcNow, True) & "' AS LastUpdated, 1 AS OperationID"
            Else
                lsUpdateCL &= " #" & Date.UtcNow.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#  AS LastUpdated, 1 AS OperationID"
            End If

            lsUpdateCL &= " FROM ARTransactionDetails "
            lsUpdateCL &= " WHERE " & lsWhere
            gf_ExecuteQuery(lsUpdateCL, Nothing, 90)
            lsUpdateCL = "DELETE FROM  ARTransactionDetails WHERE " & lsWhere
            gf_ExecuteQuery(lsUpdateCL, Nothing, 90)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Normalises an ID for use in a GUID literal; text that does not parse as a GUID yields the
    ''' text of Guid.Empty instead of raising an error.
    ''' </summary>
    Private Shared Function GuidText(ByVal pValue As String) As String
        Dim lgID As Guid
        If Guid.TryParse(pValue, lgID) Then
            Return lgID.ToString
        End If
        Return Guid.Empty.ToString
    End Function
End Class
End Namespace
