' Applies pending reference-data changes from two staging tables to the application's master
' records, one table per shared function: country codes and customs procedure code links. Each
' function reads staging rows whose EffectiveDate is before the cut-off, then handles one row at a
' time. It dispatches on the row's OperationCode to the matching data-class call (load, then save,
' update or delete) and then removes that row's staging entry. One SqlConnection per function is
' opened and closed repeatedly: once for the read, then once per row for the staging delete. Both
' functions act only when the configured database type is SQLEXPRESS.
Imports CalnoRix.Utilities
Imports System.Data.SqlClient
Imports TradEPermit.UC
Imports TradEConnectDC
Imports TradEConnectShared
Imports TradEConnectShared.Structures

Partial Public Class NewTradeNetResponseXML

#Region "UpdateCountryCodeSQLTable_FromSN3Response"

    ''' <summary>
    ''' Moves country-code changes from ttec_country_code_temp into the country master through
    ''' CountryDC. Only rows dated before mdteDateTo are taken. Each row is applied and its staging
    ''' entry deleted before the next row starts, so an exception stops the run part-way: rows
    ''' already handled stay applied, and the failing row and all later rows stay in staging for the
    ''' next call.
    ''' </summary>
    Private Shared Function PerformUpdateCountryCode(ByVal mdteDateFrom As Date, ByVal mdteDateTo As Date) As Boolean

        ' Only the "SQLEXPRESS" case is handled, so for any other database type the function reads
        ' nothing and changes nothing.
        Dim mstrDBType As String = CalnoRixRegReader.getDatabaseType()

        Select Case (mstrDBType)

            Case "SQLEXPRESS"

                Dim mstrConnection As String = CalnoRixRegReader.getConnString(mstrDBType, "")
                Dim msqlConAccess As New SqlConnection(mstrConnection)
                Dim msqlCmdAccess As New SqlCommand
                ' The adapter is bound to the command object before the command's text and
                ' parameters are set. Fill runs the command as it stands at the time of the call,
                ' so the setup in the With block must finish before Fill.
                Dim msqlAdapt As New SqlClient.SqlDataAdapter(msqlCmdAccess)
                Dim mdstDataSet As DataSet = New DataSet()

                Try

                    With msqlCmdAccess
                        msqlConAccess.Open()
                        .Connection = msqlConAccess
                        .CommandTimeout = 120
                        ' The comparison is strict, so a row dated exactly on mdteDateTo waits for
                        ' a later run. In SQL a NULL EffectiveDate never satisfies "<", so rows
                        ' with no EffectiveDate are never read.
                        .CommandText = "SELECT * FROM ttec_country_code_temp WHERE EffectiveDate < @Date_To"
                        .Parameters.AddWithValue("@Date_To", mdteDateTo)
                    End With

                    ' The connection is already open here, and Fill leaves it in the state it
                    ' found it. The explicit Close below is therefore what releases it before the
                    ' per-row loop.
                    msqlAdapt.Fill(mdstDataSet)

                    ' The first command is disposed here, and a fresh SqlCommand is created for
                    ' each staging delete. The read command's parameters are never reused.
                    msqlConAccess.Close()
                    msqlCmdAccess.Dispose()
                    msqlAdapt.Dispose()

                    Dim mintCounter As Integer = 0
                    Dim mstruCountry As New structCountry
                    Dim mintlCountry As New CountryDC

                    If mdstDataSet.Tables.Count > 0 Then
                        If mdstDataSet.Tables(0).Rows.Count > 0 Then

                            ' The row count is taken from the DataSet snapshot, so deleting
                            ' staging rows inside the loop does not change which rows are visited.
                            For mintCounter = 0 To mdstDataSet.Tables(0).Rows.Count - 1
                                ' New instances are made for every row so that fields loaded or
                                ' set for one country cannot carry over to the next.
                                mstruCountry = New structCountry
                                mintlCountry = New CountryDC

                                ' The trimmed OperationCode picks the action. A code other than
                                ' ADD, UPD or DEL matches no Case, so the master is untouched, but
                                ' the staging delete after the Select still runs and the row is
                                ' discarded.
                                Select Case Trim(mdstDataSet.Tables(0).Rows(mintCounter).Item("OperationCode").ToString)

                                    Case "ADD"

                                        ' The lookup result decides between insert and skip. The
                                        ' check below treats a returned CountryCode of Nothing as
                                        ' "no such country".
                                        mstruCountry = mintlCountry.LoadRecord(Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Country_Code")).Trim)

                                        ' An ADD for a code that already exists is skipped.
                                        ' Continue For jumps straight to Next, past the staging
                                        ' delete, so this row stays in ttec_country_code_temp and
                                        ' is read again on every later run.
                                        If (Not mstruCountry.CountryCode Is Nothing) AndAlso mstruCountry.CountryCode = Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Country_Code")).Trim Then Continue For

                                        With mdstDataSet.Tables(0).Rows(mintCounter)
                                            ' Convert.ToString turns a NULL column into an empty
                                            ' string, so NULL text columns become "" rather than
                                            ' Nothing in the saved record.
                                            mstruCountry.CountryCode = Convert.ToString(.Item("Country_Code")).Trim
                                            mstruCountry.CountryName = Convert.ToString(.Item("Country_Name")).Trim

                                            ' Only the exact string "0" gives False. A NULL column
                                            ' (converted to ""), "1", "Y" or an untrimmed " 0" all
                                            ' give True. For example, a staging value of NULL sets
                                            ' POImportIndicator to True.
                                            If Convert.ToString(.Item("PO_Import_Indicator")) = "0" Then
                                                mstruCountry.POImportIndicator = False
                                            Else
                                                mstruCountry.POImportIndicator = True
                                            End If

                                            If Convert.ToString(.Item("PO_Export_Indicator")) = "0" Then
                                                mstruCountry.POExportIndicator = False
                                            Else
                                                mstruCountry.POExportIndicator = True
                                            End If

                                            If Convert.ToString(.Item("PO_Both_Indicator")) = "0" Then
                                                mstruCountry.POBothIndicator = False
                                            Else
                                                mstruCountry.POBothIndicator = True
                                            End If

                                            mstruCountry.PODescription = Convert.ToString(.Item("PO_Description")).Trim

                                            ' Release and reference text fields are copied without
                                            ' Trim, unlike the code, name and description fields.
                                            mstruCountry.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                            ' A NULL date is stored as CalnoRixConstant.MinDate
                                            ' rather than left empty. The same applies to every
                                            ' date column below.
                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                mstruCountry.ReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If

                                            mstruCountry.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))

                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                mstruCountry.PreviousReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If

                                            mstruCountry.ReferenceID = Convert.ToString(.Item("ReferenceID"))

                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                mstruCountry.EffectiveDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If

                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                mstruCountry.ExpiryDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            If IsDBNull(.Item("Time_Stamp")) Then
                                                mstruCountry.TimeStamp = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))
                                            End If
                                        End With
                                        ' The new record is saved with its own CountryCode as the
                                        ' key.
                                        mintlCountry.Save(mstruCountry, mstruCountry.CountryCode)

                                    Case "UPD"

                                        ' UPD loads the existing record first, so any field this
                                        ' branch does not overwrite keeps its stored value.
                                        mstruCountry = mintlCountry.LoadRecord(Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Country_Code")).Trim)

                                        ' An UPD for a code that is not in the master is skipped,
                                        ' and Continue For again bypasses the staging delete. The
                                        ' row therefore stays in staging until the country exists
                                        ' or the row is removed some other way.
                                        If mstruCountry.CountryCode Is Nothing Then Continue For

                                        With mdstDataSet.Tables(0).Rows(mintCounter)
                                            mstruCountry.CountryCode = Convert.ToString(.Item("Country_Code")).Trim
                                            ' Len returns an Integer, and any non-zero length
                                            ' counts as True. A name that trims to "" (for example
                                            ' "   ", length 0) leaves the stored name unchanged,
                                            ' so a blank staging name never erases the master
                                            ' value.
                                            If Len(Convert.ToString(.Item("Country_Name")).Trim) Then mstruCountry.CountryName = Convert.ToString(.Item("Country_Name")).Trim

                                            ' The indicator flags get no blank check. They are
                                            ' always overwritten, so a NULL staging value turns a
                                            ' stored False into True.
                                            If Convert.ToString(.Item("PO_Import_Indicator")) = "0" Then
                                                mstruCountry.POImportIndicator = False
                                            Else
                                                mstruCountry.POImportIndicator = True
                                            End If

                                            If Convert.ToString(.Item("PO_Export_Indicator")) = "0" Then
                                                mstruCountry.POExportIndicator = False
                                            Else
                                                mstruCountry.POExportIndicator = True
                                            End If

                                            If Convert.ToString(.Item("PO_Both_Indicator")) = "0" Then
                                                mstruCountry.POBothIndicator = False
                                            Else
                                                mstruCountry.POBothIndicator = True
                                            End If

                                            ' The description follows the same rule as the name:
                                            ' it is replaced only when the trimmed staging value
                                            ' is non-empty.
                                            If Len(Convert.ToString(.Item("PO_Description")).Trim) Then mstruCountry.PODescription = Convert.ToString(.Item("PO_Description")).Trim

                                            ' The release, reference and date fields are always
                                            ' overwritten. A NULL date in staging replaces the
                                            ' stored date with CalnoRixConstant.MinDate.
                                            mstruCountry.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                mstruCountry.ReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If

                                            mstruCountry.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))

                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                mstruCountry.PreviousReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If

                                            mstruCountry.ReferenceID = Convert.ToString(.Item("ReferenceID"))

                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                mstruCountry.EffectiveDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If

                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                mstruCountry.ExpiryDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            If IsDBNull(.Item("Time_Stamp")) Then
                                                mstruCountry.TimeStamp = CalnoRixConstant.MinDate
                                            Else
                                                mstruCountry.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))
                                            End If
                                        End With

                                        ' The update is keyed by the CountryCode taken from the
                                        ' staging row. That is the same trimmed value used for the
                                        ' lookup above.
                                        mintlCountry.Update(mstruCountry, mstruCountry.CountryCode)

                                    Case "DEL"
                                        ' DEL removes the country by code without loading it
                                        ' first, so deleting a code that is not present reaches
                                        ' the data class as-is.
                                        mintlCountry.Delete(Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Country_Code")).Trim)
                                End Select

                                ' This step runs after every row that reaches the end of the
                                ' Select: applied ADD and UPD rows, DEL rows, and rows with an
                                ' unrecognised OperationCode. The connection is reopened here
                                ' because it was closed after the read and after the previous row.
                                msqlConAccess.Open()
                                msqlCmdAccess = New SqlCommand()
                                With msqlCmdAccess
                                    .Connection = msqlConAccess
                                    .CommandTimeout = 120
                                    ' The match is on country code and the same cut-off as the
                                    ' read. All staging rows for this code dated before the cut-off
                                    ' are removed at once; rows dated on or after it stay for a
                                    ' later run. Later in-memory rows with the same code are
                                    ' still processed, but their delete finds nothing.
                                    .CommandText = "DELETE FROM ttec_country_code_temp WHERE Country_Code = @Country_Code AND EffectiveDate < @Date_To"
                                    ' The code value is converted and trimmed the same way as for
                                    ' the master operations, so the staging match uses the same
                                    ' key.
                                    .Parameters.AddWithValue("@Country_Code", Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Country_Code")).Trim)
                                    .Parameters.AddWithValue("@Date_To", mdteDateTo)
                                    .ExecuteNonQuery()
                                End With
                                ' Closing after each row means that at any point outside a single
                                ' delete, no connection is held open across the data-class calls.
                                msqlConAccess.Close()
                                msqlCmdAccess.Dispose()

                            Next

                        End If
                    End If

                Catch ex As Exception

                    ' The exception is logged only when the current Windows user is in the
                    ' Administrators role; for other users it is swallowed silently. In both cases
                    ' the exception is not rethrown, so the caller gets no signal that the run
                    ' stopped early.
                    If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then CalnoRixExceptionEvent.LogNoPrompt(ex)
                    ' Dispose is called whether the failure happened with the connection open or
                    ' closed, so an open connection is released here.
                    msqlConAccess.Dispose()

                End Try

        End Select
    End Function

#End Region 'UpdateCountryCodeSQLTable_FromSN3Response

#Region "UpdateCustomsProcedureCodeLinkHSSQLTable_FromSN3Response"

    ''' <summary>
    ''' Moves customs procedure code link changes from ttec_customs_procedure_code_link_hs_temp into
    ''' the master through CustomsProcedureCodeLinkHSDC. The flow is the same as the country
    ''' function: dated read, per-row dispatch on OperationCode, staging delete, one shared
    ''' connection, and the same partial-progress behaviour on error. The key differs: the lookup
    ''' uses two codes, while the deletes use three.
    ''' </summary>
    Private Shared Function PerformUpdateCustomsProcedureCodeLinkHS(ByVal mdteDateFrom As Date, ByVal mdteDateTo As Date) As Boolean

        Dim mstrDBType As String = CalnoRixRegReader.getDatabaseType()

        Select Case (mstrDBType)

            Case "SQLEXPRESS"

                Dim mstrConnection As String = CalnoRixRegReader.getConnString(mstrDBType, "")
                Dim msqlConAccess As New SqlConnection(mstrConnection)
                Dim msqlCmdAccess As New SqlCommand
                Dim msqlAdapt As New SqlClient.SqlDataAdapter(msqlCmdAccess)
                Dim mdstDataSet As DataSet = New DataSet()

                Try

                    With msqlCmdAccess
                        msqlConAccess.Open()
                        .Connection = msqlConAccess
                        .CommandTimeout = 120
                        ' As with countries, only rows with a non-NULL EffectiveDate strictly
                        ' before mdteDateTo are read.
                        .CommandText = "SELECT * FROM ttec_customs_procedure_code_link_hs_temp WHERE EffectiveDate < @Date_To"
                        .Parameters.AddWithValue("@Date_To", mdteDateTo)
                    End With

                    msqlAdapt.Fill(mdstDataSet)

                    msqlConAccess.Close()
                    msqlCmdAccess.Dispose()
                    msqlAdapt.Dispose()

                    Dim mintCounter As Integer = 0
                    Dim mstruCustomsProcedureCodeLinkHSTemp As New structCustomsProcedureCodeLinkHSTemp
                    Dim mintlCustomsProcedureCodeLinkHS As New CustomsProcedureCodeLinkHSDC

                    If mdstDataSet.Tables.Count > 0 Then
                        If mdstDataSet.Tables(0).Rows.Count > 0 Then

                            For mintCounter = 0 To mdstDataSet.Tables(0).Rows.Count - 1
                                mstruCustomsProcedureCodeLinkHSTemp = New structCustomsProcedureCodeLinkHSTemp
                                mintlCustomsProcedureCodeLinkHS = New CustomsProcedureCodeLinkHSDC()

                                ' Any OperationCode other than ADD, UPD or DEL applies nothing to
                                ' the master, but the staging delete after the Select still
                                ' removes the row.
                                Select Case Trim(mdstDataSet.Tables(0).Rows(mintCounter).Item("OperationCode").ToString)

                                    Case "ADD"

                                        ' The existing link is looked up by Inhouse_Short_Code and
                                        ' CustomsProcedureCode only. AdditionalProcedureCode plays
                                        ' no part in the lookup.
                                        mstruCustomsProcedureCodeLinkHSTemp = mintlCustomsProcedureCodeLinkHS.LoadRecordCusCom(Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Inhouse_Short_Code")).Trim, Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("CustomsProcedureCode")).Trim)

                                        ' The skip happens only when both lookup codes match the
                                        ' staging row. A skipped ADD bypasses the staging delete
                                        ' and stays in staging for later runs. Two staging rows
                                        ' that differ only in AdditionalProcedureCode therefore
                                        ' count as the same existing link.
                                        If (Not mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode Is Nothing) AndAlso (mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode = Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Inhouse_Short_Code")).Trim _
                                        And mstruCustomsProcedureCodeLinkHSTemp.CustomsProcedureCode = Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("CustomsProcedureCode")).Trim) Then Continue For

                                        With mdstDataSet.Tables(0).Rows(mintCounter)
                                            mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code")).Trim
                                            ' AdditionalProcedureCode is stored from staging but
                                            ' is not passed as a key to SaveCusCom below.
                                            mstruCustomsProcedureCodeLinkHSTemp.AdditionalProcedureCode = Convert.ToString(.Item("AdditionalProcedureCode")).Trim
                                            mstruCustomsProcedureCodeLinkHSTemp.CustomsProcedureCode = Convert.ToString(.Item("CustomsProcedureCode")).Trim
                                            mstruCustomsProcedureCodeLinkHSTemp.Description = Convert.ToString(.Item("Description")).Trim
                                            mstruCustomsProcedureCodeLinkHSTemp.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                            ' Release, previous release, effective and expiry
                                            ' dates follow the country rule for NULL. This table
                                            ' has no Time_Stamp handling.
                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.ReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If

                                            mstruCustomsProcedureCodeLinkHSTemp.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))

                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.PreviousReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If

                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.EffectiveDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If

                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.ExpiryDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            mstruCustomsProcedureCodeLinkHSTemp.ReferenceID = Convert.ToString(.Item("ReferenceID"))

                                        End With

                                        ' The save is keyed by the two trimmed lookup codes,
                                        ' matching the LoadRecordCusCom call above.
                                        mintlCustomsProcedureCodeLinkHS.SaveCusCom(mstruCustomsProcedureCodeLinkHSTemp, mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode, mstruCustomsProcedureCodeLinkHSTemp.CustomsProcedureCode)

                                    Case "UPD"
                                        mstruCustomsProcedureCodeLinkHSTemp = mintlCustomsProcedureCodeLinkHS.LoadRecordCusCom(Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Inhouse_Short_Code")).Trim, Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("CustomsProcedureCode")).Trim)

                                        ' An UPD with no matching link is skipped and left in
                                        ' staging, as in the country function.
                                        If mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode Is Nothing Then Continue For

                                        With mdstDataSet.Tables(0).Rows(mintCounter)
                                            mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code")).Trim
                                            ' AdditionalProcedureCode is always overwritten, even
                                            ' when blank. Only Description is protected by the
                                            ' non-empty check on the next line.
                                            mstruCustomsProcedureCodeLinkHSTemp.AdditionalProcedureCode = Convert.ToString(.Item("AdditionalProcedureCode")).Trim
                                            mstruCustomsProcedureCodeLinkHSTemp.CustomsProcedureCode = Convert.ToString(.Item("CustomsProcedureCode")).Trim
                                            ' A description that trims to "" keeps the stored
                                            ' description; any other value replaces it.
                                            If Len(Convert.ToString(.Item("Description")).Trim) Then mstruCustomsProcedureCodeLinkHSTemp.Description = Convert.ToString(.Item("Description")).Trim
                                            mstruCustomsProcedureCodeLinkHSTemp.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.ReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If

                                            mstruCustomsProcedureCodeLinkHSTemp.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))

                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.PreviousReleaseDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If

                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.EffectiveDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If

                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                mstruCustomsProcedureCodeLinkHSTemp.ExpiryDate = CalnoRixConstant.MinDate
                                            Else
                                                mstruCustomsProcedureCodeLinkHSTemp.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            mstruCustomsProcedureCodeLinkHSTemp.ReferenceID = Convert.ToString(.Item("ReferenceID"))
                                        End With

                                        ' The update uses the same two-code key as the lookup.
                                        ' Changing AdditionalProcedureCode here does not change
                                        ' which master row is targeted.
                                        mintlCustomsProcedureCodeLinkHS.UpdateCusCom(mstruCustomsProcedureCodeLinkHSTemp, mstruCustomsProcedureCodeLinkHSTemp.InhouseShortCode, mstruCustomsProcedureCodeLinkHSTemp.CustomsProcedureCode)

                                    Case "DEL"
                                        ' DEL passes all three codes, including
                                        ' AdditionalProcedureCode, so its key is wider than the
                                        ' two-code key used by ADD and UPD.
                                        mintlCustomsProcedureCodeLinkHS.Delete(Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Inhouse_Short_Code")).Trim, Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("AdditionalProcedureCode")).Trim, Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("CustomsProcedureCode")).Trim)
                                End Select

                                msqlConAccess.Open()
                                msqlCmdAccess = New SqlCommand()
                                With msqlCmdAccess
                                    .Connection = msqlConAccess
                                    .CommandTimeout = 120
                                    ' This staging delete matches on all three codes and has no
                                    ' EffectiveDate condition, unlike the country staging delete.
                                    ' A staging row with the same three codes dated on or after
                                    ' the cut-off is removed as well, even though the read never
                                    ' picked it up.
                                    .CommandText = "DELETE FROM ttec_customs_procedure_code_link_hs_temp WHERE Inhouse_Short_Code = @Inhouse_Short_Code" & _
                                        " AND AdditionalProcedureCode = @AdditionalProcedureCode" & _
                                        " AND CustomsProcedureCode = @CustomsProcedureCode"
                                    ' The parameter values come from the row just processed,
                                    ' trimmed the same way as for the master calls. A staging
                                    ' column holding untrimmed text would therefore not equal the
                                    ' trimmed parameter.
                                    .Parameters.AddWithValue("@Inhouse_Short_Code", Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("Inhouse_Short_Code")).Trim)
                                    .Parameters.AddWithValue("@AdditionalProcedureCode", Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("AdditionalProcedureCode")).Trim)
                                    .Parameters.AddWithValue("@CustomsProcedureCode", Convert.ToString(mdstDataSet.Tables(0).Rows(mintCounter).Item("CustomsProcedureCode")).Trim)
                                    .ExecuteNonQuery()
                                End With
                                ' The connection is closed after each row's delete and reopened
                                ' for the next, as in the country function.
                                msqlConAccess.Close()
                                msqlCmdAccess.Dispose()

                            Next

                        End If
                    End If

                Catch ex As Exception

                    ' Logging depends on the Administrators role here too. The exception ends the
                    ' loop without being rethrown, and later rows remain in staging.
                    If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then CalnoRixExceptionEvent.LogNoPrompt(ex)
                    ' The connection is released whether or not it was open when the exception was
                    ' thrown.
                    msqlConAccess.Dispose()

                End Try

        End Select
    End Function

#End Region 'UpdateCustomsProcedureCodeLinkHSSQLTable_FromSN3Response

End Class
