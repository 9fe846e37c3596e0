' Applies staged harmonised-system code changes to the main code records. It reads every staging
' row whose EffectiveDate is before the cutoff, then acts on each row's OperationCode through a
' HarmoniseSystemCodeDC instance: it adds a record that does not yet exist, overlays non-blank
' staging values onto an existing record, or deletes one. After each handled row it deletes the
' staging rows with that short code and the same cutoff, so handled changes are consumed. The
' staging rows are read once into a DataSet, and the connection stays closed during the per-row
' work except around each staging delete. Work is done only when the configured database type is
' SQLEXPRESS, and True is returned only when the whole pass finishes without an exception.
Imports TradEConnectUC.DateConvertion
Imports CalnoRix.Utilities

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Returns True once every loaded staging row has been handled. It returns False, the Boolean
    ''' default, when the database type is not SQLEXPRESS or when any exception is raised. After an
    ''' exception, rows handled before it stay applied and their staging rows stay deleted, while
    ''' the remaining rows stay staged for another run. mdteDateTo is an exclusive cutoff: a staging
    ''' row effective exactly at mdteDateTo is neither loaded nor deleted.
    ''' </summary>
    Private Shared Function PerformUpdateHSCode(ByVal mdteDateFrom As Date, ByVal mdteDateTo As Date) As Boolean
        ' The database type read from the registry reader picks the branch below. Only SQLEXPRESS
        ' has a branch, so any other value falls through the Select and the function returns False
        ' without reading or writing any data.
        Dim mstrConnString As String, mstrDBType As String = CalnoRixRegReader.getDatabaseType
        Select Case mstrDBType
            Case "SQLEXPRESS"
                mstrConnString = CalnoRixRegReader.getConnString(mstrDBType, "")
                Dim cnDB As New SqlClient.SqlConnection(mstrConnString)
                Dim cmdDB As New SqlClient.SqlCommand
                ' The adapter is bound to cmdDB when it is created, so the command's connection,
                ' text and parameter must all be set before Fill is called.
                Dim daDB As New SqlClient.SqlDataAdapter(cmdDB)
                Dim dstDB As New DataSet
                Try
                    ' The connection is opened for the single read and closed right after Fill.
                    ' From then on the rows are worked from the in-memory DataSet, and the
                    ' connection is reopened only for each staging delete.
                    cnDB.Open()
                    With cmdDB
                        .Connection = cnDB
                        .CommandTimeout = 120 'seconds
                        ' Every column is read because the ADD branch copies nearly all of them.
                        ' Under SQL comparison rules a row with a null EffectiveDate does not
                        ' satisfy the condition, so such rows are never loaded by this query.
                        .CommandText = "SELECT * FROM ttec_harmonise_system_code_temp " & _
                                        "WHERE EffectiveDate < @Date_To"
                        .Parameters.AddWithValue("@Date_To", mdteDateTo)
                    End With
                    ' Fill puts the result rows into dstDB.Tables(0). The query has no ORDER BY,
                    ' so rows are handled in whatever order the server returns them. This matters
                    ' when several rows share one short code, for example an ADD and a later UPD
                    ' for the same code.
                    daDB.Fill(dstDB)
                    cnDB.Close()
                    ' The read command and adapter are released here. cmdDB is later given a fresh
                    ' command for each staging delete, so this first command is never used again.
                    cmdDB.Dispose()
                    daDB.Dispose()

                    ' Row index into Tables(0). The For bound is taken once at loop start, and the
                    ' database deletes below do not change the in-memory table, so every loaded
                    ' row is visited.
                    Dim lngCtr As Integer = 0
                    ' Both checks cover the empty case: with no table or no rows the loop is
                    ' skipped, and the function still returns True.
                    If dstDB.Tables.Count > 0 Then
                        If dstDB.Tables(0).Rows.Count > 0 Then
                            For lngCtr = 0 To dstDB.Tables(0).Rows.Count - 1
                                ' A fresh structure and data-access object are made for each row,
                                ' so no values from an earlier row carry over. In ADD and UPD the
                                ' structure is then replaced by whatever LoadRecordByShCd returns.
                                Dim struDetail As New TradEConnectShared.Structures.structHarmoniseSystemCode
                                Dim DBDetail As New TradEConnectDC.HarmoniseSystemCodeDC

                                ' OperationCode is trimmed before matching, so surrounding spaces
                                ' do not stop a match. A code that matches none of ADD, UPD or DEL
                                ' runs no record call, but the staging delete below still runs for
                                ' that row.
                                Select Case Trim(dstDB.Tables(0).Rows(lngCtr).Item("OperationCode").ToString)
                                    Case "ADD"
                                        ' The existing record is looked up by the trimmed short
                                        ' code, and the result decides whether this ADD inserts or
                                        ' is skipped.
                                        struDetail = DBDetail.LoadRecordByShCd(Convert.ToString(dstDB.Tables(0).Rows(lngCtr).Item("Inhouse_Short_Code")).Trim)
                                        ' A record counts as existing only when the loaded short
                                        ' code is not Nothing and equals the trimmed staging code
                                        ' exactly. In that case the GoTo also jumps past the
                                        ' staging delete, so this staging row stays in the table
                                        ' unless another handled row with the same code removes
                                        ' it.
                                        If struDetail.InhouseShortCode IsNot Nothing AndAlso struDetail.InhouseShortCode = Convert.ToString(dstDB.Tables(0).Rows(lngCtr).Item("Inhouse_Short_Code")).Trim Then
                                            GoTo Continuing_Loop
                                        Else
                                            With dstDB.Tables(0).Rows(lngCtr)
                                                ' The short code is stored as read, without the Trim
                                                ' used for the lookup and the staging delete, so any
                                                ' surrounding spaces in the staging value are passed
                                                ' to Save.
                                                struDetail.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code"))
                                                struDetail.HSCode = Convert.ToString(.Item("HS_Code"))
                                                struDetail.SITCCode = Convert.ToString(.Item("SITC_Code"))
                                                struDetail.Description1 = Convert.ToString(.Item("Description_1"))
                                                struDetail.Description2 = Convert.ToString(.Item("Description_2"))
                                                struDetail.Description3 = Convert.ToString(.Item("Description_3"))
                                                struDetail.Description4 = Convert.ToString(.Item("Description_4"))
                                                struDetail.Description5 = Convert.ToString(.Item("Description_5"))
                                                struDetail.Description6 = Convert.ToString(.Item("Description_6"))
                                                struDetail.Description7 = Convert.ToString(.Item("Description_7"))
                                                struDetail.Description8 = Convert.ToString(.Item("Description_8"))
                                                struDetail.Description9 = Convert.ToString(.Item("Description_9"))
                                                struDetail.Description10 = Convert.ToString(.Item("Description_10"))
                                                struDetail.Description11 = Convert.ToString(.Item("Description_11"))
                                                struDetail.HSUOM = Convert.ToString(.Item("HS_UOM"))
                                                struDetail.HSType = Convert.ToString(.Item("HS_Type"))

                                                ' Each indicator maps only the exact text "0" to
                                                ' False. Any other text becomes True, including "1",
                                                ' " 0" or the empty string that Convert.ToString
                                                ' gives for a null column. The comparison is on the
                                                ' value's string form, so that form must be exactly
                                                ' "0" for the flag to be False.
                                                If Convert.ToString(.Item("Six_Digit_AHTN_Indicator")) = "0" Then
                                                    struDetail.SixDigitAHTNIndicator = False
                                                Else
                                                    struDetail.SixDigitAHTNIndicator = True
                                                End If

                                                ' Brand and Model are copied as they are, and a null
                                                ' column becomes an empty string.
                                                struDetail.Brand = Convert.ToString(.Item("Brand"))
                                                struDetail.Model = Convert.ToString(.Item("Model"))

                                                If Convert.ToString(.Item("Controlled_Indicator")) = "0" Then
                                                    struDetail.ControlledIndicator = False
                                                Else
                                                    struDetail.ControlledIndicator = True
                                                End If
                                                If Convert.ToString(.Item("Import_Indicator")) = "0" Then
                                                    struDetail.ImportIndicator = False
                                                Else
                                                    struDetail.ImportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("Export_Indicator")) = "0" Then
                                                    struDetail.ExportIndicator = False
                                                Else
                                                    struDetail.ExportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("Transhipment_Indicator")) = "0" Then
                                                    struDetail.TranshipmentIndicator = False
                                                Else
                                                    struDetail.TranshipmentIndicator = True
                                                End If

                                                ' In ADD every text column is taken from the staging
                                                ' row with no blank check, so blank staging text is
                                                ' saved as blank. UPD instead keeps the stored value
                                                ' when the staging text is blank.
                                                struDetail.DutyRateDescription = Convert.ToString(.Item("Duty_Rate_Description"))
                                                struDetail.DutyRateUOM = Convert.ToString(.Item("Duty_Rate_UOM"))
                                                struDetail.DutyRateType = Convert.ToString(.Item("Duty_Rate_Type"))
                                                ' In an ADD a null rate is stored as 0.0, as the UPD
                                                ' branch does.
                                                struDetail.DutyRate1Full = If(IsDBNull(.Item("Duty_Rate_1_Full")), 0.0, Convert.ToDouble(.Item("Duty_Rate_1_Full")))
                                                struDetail.DutyRate2Excise = If(IsDBNull(.Item("Duty_Rate_2_Excise")), 0.0, Convert.ToDouble(.Item("Duty_Rate_2_Excise")))
                                                struDetail.DutyRate3 = If(IsDBNull(.Item("Duty_Rate_3")), 0.0, Convert.ToDouble(.Item("Duty_Rate_3")))
                                                struDetail.OtherTaxRate = If(IsDBNull(.Item("Other_Tax_Rate")), 0.0, Convert.ToDouble(.Item("Other_Tax_Rate")))
                                                struDetail.PreferentialRate = If(IsDBNull(.Item("Preferential_Rate")), 0.0, Convert.ToDouble(.Item("Preferential_Rate")))

                                                If Convert.ToString(.Item("PO_Import_Indicator")) = "0" Then
                                                    struDetail.POImportIndicator = False
                                                Else
                                                    struDetail.POImportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("PO_Export_Indicator")) = "0" Then
                                                    struDetail.POExportIndicator = False
                                                Else
                                                    struDetail.POExportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("PO_Both_Indicator")) = "0" Then
                                                    struDetail.POBothIndicator = False
                                                Else
                                                    struDetail.POBothIndicator = True
                                                End If

                                                struDetail.PODescription = Convert.ToString(.Item("PO_Description"))
                                                struDetail.ImportCADescription = Convert.ToString(.Item("IM_CA_Description"))
                                                struDetail.ExportCADescription = Convert.ToString(.Item("EX_CA_Description"))
                                                struDetail.TranshipmentCADescription = Convert.ToString(.Item("TP_CA_Description"))
                                                struDetail.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                                ' A null release date is stored as
                                                ' CalnoRixConstant.MinDate rather than keeping
                                                ' whatever the loaded structure held. The three
                                                ' other date columns below follow the same rule.
                                                If IsDBNull(.Item("ReleaseDate")) Then
                                                    struDetail.ReleaseDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                                End If

                                                struDetail.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))

                                                If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                    struDetail.PreviousReleaseDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                                End If

                                                struDetail.ReferenceID = Convert.ToString(.Item("ReferenceID"))

                                                If IsDBNull(.Item("EffectiveDate")) Then
                                                    struDetail.EffectiveDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                                End If

                                                If IsDBNull(.Item("ExpiryDate")) Then
                                                    struDetail.ExpiryDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                                End If
                                            End With

                                            ' Save receives the filled structure and the untrimmed
                                            ' short code as its key. Control then falls through to
                                            ' the staging delete for this row.
                                            DBDetail.Save(struDetail, struDetail.InhouseShortCode)
                                        End If

                                    Case "UPD"
                                        ' UPD looks the record up the same way as ADD, but here a
                                        ' missing record is the case that gets skipped.
                                        struDetail = DBDetail.LoadRecordByShCd(Convert.ToString(dstDB.Tables(0).Rows(lngCtr).Item("Inhouse_Short_Code")).Trim)
                                        ' Only a Nothing short code counts as missing, and unlike
                                        ' ADD the loaded code is not compared with the staging
                                        ' code. A skipped UPD also jumps past the staging delete,
                                        ' so its staging row remains staged.
                                        If struDetail.InhouseShortCode Is Nothing Then
                                            GoTo Continuing_Loop
                                        Else
                                            With dstDB.Tables(0).Rows(lngCtr)
                                                ' The short code is always overwritten with the
                                                ' untrimmed staging value before the overlay starts.
                                                struDetail.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code"))
                                                ' Len returns an Integer, which VB converts to
                                                ' Boolean as nonzero-is-True. A value is therefore
                                                ' copied only when it has at least one
                                                ' non-whitespace character, and blank or null text
                                                ' keeps the stored value. For example, HS_Code "  "
                                                ' leaves HSCode unchanged, while " 0101 " is copied
                                                ' with its spaces.
                                                If Len(Convert.ToString(.Item("HS_Code")).Trim) Then
                                                    struDetail.HSCode = Convert.ToString(.Item("HS_Code"))
                                                End If
                                                If Len(Convert.ToString(.Item("SITC_Code")).Trim) Then
                                                    struDetail.SITCCode = Convert.ToString(.Item("SITC_Code"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_1")).Trim) Then
                                                    struDetail.Description1 = Convert.ToString(.Item("Description_1"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_2")).Trim) Then
                                                    struDetail.Description2 = Convert.ToString(.Item("Description_2"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_3")).Trim) Then
                                                    struDetail.Description3 = Convert.ToString(.Item("Description_3"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_4")).Trim) Then
                                                    struDetail.Description4 = Convert.ToString(.Item("Description_4"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_5")).Trim) Then
                                                    struDetail.Description5 = Convert.ToString(.Item("Description_5"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_6")).Trim) Then
                                                    struDetail.Description6 = Convert.ToString(.Item("Description_6"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_7")).Trim) Then
                                                    struDetail.Description7 = Convert.ToString(.Item("Description_7"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_8")).Trim) Then
                                                    struDetail.Description8 = Convert.ToString(.Item("Description_8"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_9")).Trim) Then
                                                    struDetail.Description9 = Convert.ToString(.Item("Description_9"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_10")).Trim) Then
                                                    struDetail.Description10 = Convert.ToString(.Item("Description_10"))
                                                End If
                                                If Len(Convert.ToString(.Item("Description_11")).Trim) Then
                                                    struDetail.Description11 = Convert.ToString(.Item("Description_11"))
                                                End If
                                                If Len(Convert.ToString(.Item("HS_UOM")).Trim) Then
                                                    struDetail.HSUOM = Convert.ToString(.Item("HS_UOM"))
                                                End If
                                                If Len(Convert.ToString(.Item("HS_Type")).Trim) Then
                                                    struDetail.HSType = Convert.ToString(.Item("HS_Type"))
                                                End If

                                                ' Unlike the text fields, indicators are always
                                                ' overwritten with no blank check. A null indicator
                                                ' in an UPD row therefore sets the flag to True,
                                                ' because its empty string is not "0".
                                                If Convert.ToString(.Item("Six_Digit_AHTN_Indicator")) = "0" Then
                                                    struDetail.SixDigitAHTNIndicator = False
                                                Else
                                                    struDetail.SixDigitAHTNIndicator = True
                                                End If

                                                ' Brand and Model skip the blank check that the
                                                ' other text fields use, so a blank or null staging
                                                ' value clears the stored Brand and Model.
                                                struDetail.Brand = Convert.ToString(.Item("Brand"))
                                                struDetail.Model = Convert.ToString(.Item("Model"))

                                                If Convert.ToString(.Item("Controlled_Indicator")) = "0" Then
                                                    struDetail.ControlledIndicator = False
                                                Else
                                                    struDetail.ControlledIndicator = True
                                                End If
                                                If Convert.ToString(.Item("Import_Indicator")) = "0" Then
                                                    struDetail.ImportIndicator = False
                                                Else
                                                    struDetail.ImportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("Export_Indicator")) = "0" Then
                                                    struDetail.ExportIndicator = False
                                                Else
                                                    struDetail.ExportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("Transhipment_Indicator")) = "0" Then
                                                    struDetail.TranshipmentIndicator = False
                                                Else
                                                    struDetail.TranshipmentIndicator = True
                                                End If

                                                ' The three duty rate text fields keep their stored
                                                ' values when the staging text is blank, in the same
                                                ' way as the description fields.
                                                If Len(Convert.ToString(.Item("Duty_Rate_Description")).Trim) Then
                                                    struDetail.DutyRateDescription = Convert.ToString(.Item("Duty_Rate_Description"))
                                                End If
                                                If Len(Convert.ToString(.Item("Duty_Rate_UOM")).Trim) Then
                                                    struDetail.DutyRateUOM = Convert.ToString(.Item("Duty_Rate_UOM"))
                                                End If
                                                If Len(Convert.ToString(.Item("Duty_Rate_Type")).Trim) Then
                                                    struDetail.DutyRateType = Convert.ToString(.Item("Duty_Rate_Type"))
                                                End If

                                                ' Numeric rates are always overwritten. A null rate
                                                ' in an UPD row does not keep the stored rate; it
                                                ' replaces it with 0.0.
                                                If IsDBNull(.Item("Duty_Rate_1_Full")) Then
                                                    struDetail.DutyRate1Full = 0.0
                                                Else
                                                    struDetail.DutyRate1Full = Convert.ToDouble(.Item("Duty_Rate_1_Full"))
                                                End If

                                                If IsDBNull(.Item("Duty_Rate_2_Excise")) Then
                                                    struDetail.DutyRate2Excise = 0.0
                                                Else
                                                    struDetail.DutyRate2Excise = Convert.ToDouble(.Item("Duty_Rate_2_Excise"))
                                                End If

                                                If IsDBNull(.Item("Duty_Rate_3")) Then
                                                    struDetail.DutyRate3 = 0.0
                                                Else
                                                    struDetail.DutyRate3 = Convert.ToDouble(.Item("Duty_Rate_3"))
                                                End If

                                                If IsDBNull(.Item("Other_Tax_Rate")) Then
                                                    struDetail.OtherTaxRate = 0.0
                                                Else
                                                    struDetail.OtherTaxRate = Convert.ToDouble(.Item("Other_Tax_Rate"))
                                                End If

                                                If IsDBNull(.Item("Preferential_Rate")) Then
                                                    struDetail.PreferentialRate = 0.0
                                                Else
                                                    struDetail.PreferentialRate = Convert.ToDouble(.Item("Preferential_Rate"))
                                                End If

                                                If Convert.ToString(.Item("PO_Import_Indicator")) = "0" Then
                                                    struDetail.POImportIndicator = False
                                                Else
                                                    struDetail.POImportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("PO_Export_Indicator")) = "0" Then
                                                    struDetail.POExportIndicator = False
                                                Else
                                                    struDetail.POExportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("PO_Both_Indicator")) = "0" Then
                                                    struDetail.POBothIndicator = False
                                                Else
                                                    struDetail.POBothIndicator = True
                                                End If

                                                If Len(Convert.ToString(.Item("PO_Description")).Trim) Then
                                                    struDetail.PODescription = Convert.ToString(.Item("PO_Description"))
                                                End If

                                                If Len(Convert.ToString(.Item("IM_CA_Description")).Trim) Then
                                                    struDetail.ImportCADescription = Convert.ToString(.Item("IM_CA_Description"))
                                                End If

                                                If Len(Convert.ToString(.Item("EX_CA_Description")).Trim) Then
                                                    struDetail.ExportCADescription = Convert.ToString(.Item("EX_CA_Description"))
                                                End If

                                                If Len(Convert.ToString(.Item("TP_CA_Description")).Trim) Then
                                                    struDetail.TranshipmentCADescription = Convert.ToString(.Item("TP_CA_Description"))
                                                End If

                                                If Len(Convert.ToString(.Item("ReleaseNumber")).Trim) Then
                                                    struDetail.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))
                                                End If

                                                ' Dates are also always overwritten. A null
                                                ' ReleaseDate resets the stored date to
                                                ' CalnoRixConstant.MinDate instead of keeping the
                                                ' previous value.
                                                If IsDBNull(.Item("ReleaseDate")) Then
                                                    struDetail.ReleaseDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                                End If

                                                ' The number keeps its stored value when blank, but
                                                ' its date does not. A row with a blank
                                                ' PreviousReleaseNumber and a null
                                                ' PreviousReleaseDate keeps the old number and sets
                                                ' the date to CalnoRixConstant.MinDate.
                                                If Len(Convert.ToString(.Item("PreviousReleaseNumber")).Trim) Then
                                                    struDetail.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))
                                                End If

                                                If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                    struDetail.PreviousReleaseDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                                End If

                                                ' ReferenceID follows the text rule: a blank staging
                                                ' value keeps the stored ReferenceID.
                                                If Len(Convert.ToString(.Item("ReferenceID")).Trim) Then
                                                    struDetail.ReferenceID = Convert.ToString(.Item("ReferenceID"))
                                                End If

                                                If IsDBNull(.Item("EffectiveDate")) Then
                                                    struDetail.EffectiveDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                                End If

                                                If IsDBNull(.Item("ExpiryDate")) Then
                                                    struDetail.ExpiryDate = CalnoRixConstant.MinDate
                                                Else
                                                    struDetail.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                                End If
                                            End With

                                            ' UpdateHSOnly receives the overlaid structure and the
                                            ' untrimmed short code. Which fields it actually
                                            ' writes is decided inside that method.
                                            DBDetail.UpdateHSOnly(struDetail, struDetail.InhouseShortCode)
                                        End If

                                    Case "DEL"
                                        ' DEL deletes by the trimmed short code with no existence
                                        ' check first. This branch has no skip path, so the
                                        ' staging delete always follows it.
                                        DBDetail.Delete(Convert.ToString(dstDB.Tables(0).Rows(lngCtr).Item("Inhouse_Short_Code")).Trim)
                                End Select

                                ' The connection closed after the initial read is reopened for
                                ' this one statement and closed again below, so each handled row
                                ' costs one open and one close.
                                cnDB.Open()
                                ' A new command is built for each delete because the previous
                                ' command has already been disposed.
                                cmdDB = New SqlClient.SqlCommand
                                With cmdDB
                                    .Connection = cnDB
                                    .CommandTimeout = 120 'seconds
                                    ' The delete matches on short code and the load cutoff. It
                                    ' therefore also removes other loaded staging rows with the
                                    ' same code, including rows later in this snapshot (which are
                                    ' still processed from memory), but keeps rows effective on or
                                    ' after mdteDateTo.
                                    .CommandText = "DELETE FROM ttec_harmonise_system_code_temp " & _
                                                    "WHERE Inhouse_Short_Code = @Inhouse_Short_Code AND EffectiveDate < @Date_To"
                                    ' The code is trimmed in the same way as the lookups, and
                                    ' @Date_To is the same cutoff as the initial SELECT.
                                    .Parameters.AddWithValue("@Inhouse_Short_Code", Convert.ToString(dstDB.Tables(0).Rows(lngCtr).Item("Inhouse_Short_Code")).Trim)
                                    .Parameters.AddWithValue("@Date_To", mdteDateTo)
                                    ' If this delete fails, the exception ends the whole pass even
                                    ' though the record call for this row has already run.
                                    .ExecuteNonQuery()
                                End With
                                cnDB.Close()
                                ' The command is disposed after each delete, and the connection is
                                ' left closed for the next row's record work.
                                cmdDB.Dispose()

' Rows skipped by the GoTo jumps resume here with neither a record change nor a staging delete,
' and lngCtr advances as usual.
Continuing_Loop:
                            Next
                        End If
                    End If
                    ' Set only after every loaded row has been handled. An exception raised
                    ' earlier leaves the return value at False.
                    PerformUpdateHSCode = True
                Catch ex As Exception
                    ' The exception is logged only when the current user is in the Administrator
                    ' role. For any other user the error is swallowed, and the only sign of it is
                    ' the False return value.
                    If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                        CalnoRixExceptionEvent.LogNoPrompt(ex)
                    End If
                Finally
                    ' This runs on success and on failure alike, so a connection left open by an
                    ' exception during a staging delete is released here.
                    cnDB.Dispose()
                End Try

        End Select
    End Function


End Class
