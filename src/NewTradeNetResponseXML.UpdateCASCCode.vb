' Applies staged CASC product-code link changes from a SQL Server staging table to the link
' records handled by CASCProductLinkHSDC. PerformUpdateCASCCode reads every staged row whose
' EffectiveDate is before the given end date into a disconnected DataSet. It then walks those rows
' in order and dispatches on OperationCode to add, update or delete the link record keyed by the
' in-house short code and CASC product code pair. After each row that is not skipped, the staged
' rows for that pair inside the same date window are deleted, so a skipped row stays staged for a
' later run. Work happens only when the registry reports the SQLEXPRESS database type. The
' function returns True once every fetched row is handled and False otherwise.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO.Path
Imports CalnoRix.Utilities
Imports System.Convert
Imports TradEConnectUC.UltraComboEditor
Imports CalnoRixError

Imports TradEConnectDC
Imports TradEConnectShared.Structures
Imports TradEPermit.UC

Imports System.Data.SqlClient
Imports System.Data.SQLite

Partial Public Class NewTradeNetResponseXML
#Region "Functions"

#Region "Product Code Mapping"
    ''' <summary>
    ''' Returns True only after the loop over all fetched rows completes; any other database type,
    ''' or an exception, leaves the function's default False. mdteDateTo is an exclusive upper bound
    ''' on EffectiveDate in both the select and the per-row delete, so a row effective exactly on
    ''' mdteDateTo is neither read nor removed.
    ''' </summary>
    Private Shared Function PerformUpdateCASCCode(ByVal mdteDateFrom As Date, ByVal mdteDateTo As Date) As Boolean
        Dim objCmd As SqlCommand
        Dim objConn As SqlConnection
        Dim objAdp As SqlDataAdapter
        Dim objDS As DataSet
        Dim mStrCSSql As String

        Dim mintCtr As Integer

        Dim objDC As CASCProductLinkHSDC
        Dim objR As structCASCProductLinkHS

        ' Only the SQLEXPRESS branch exists; for any other value returned here the Select Case
        ' matches nothing, no row is touched and the function returns False.
        Dim konfig As String = CalnoRixRegReader.getDatabaseType()
        Select Case konfig
            Case "SQLEXPRESS"
                mStrCSSql = CalnoRixRegReader.getConnString(konfig, "")
                objConn = New SqlConnection(mStrCSSql)
                objCmd = New SqlCommand
                objAdp = New SqlDataAdapter(objCmd)
                objDS = New DataSet
                ' One connection object serves the initial fill and every per-row delete; it is
                ' opened and closed around each use and closed again in the Catch.
                Try
                    objConn.Open()
                    With objCmd
                        .Connection = objConn
                        .CommandTimeout = 120
                        ' SELECT * brings every staged column, and the loop reads columns by name,
                        ' so each column named below must exist in the staging table or Item
                        ' throws and the whole run drops into the Catch.
                        .CommandText = "SELECT * FROM TTEC_CASC_PRODUCT_CODE_LINK_HS_TEMP WHERE EffectiveDate < @Date_To"
                        .Parameters.AddWithValue("@Date_To", mdteDateTo)
                    End With
                    ' Once filled, the loop works on this in-memory snapshot, so deletes made to
                    ' the staging table during the loop do not change which rows are visited.
                    objAdp.Fill(objDS)
                    ' The reading objects are released and the connection closed before the loop,
                    ' because each row later reopens the connection for its own staging delete.
                    objConn.Close()
                    objCmd.Dispose()
                    objAdp.Dispose()

                    mintCtr = 0
                    ' An empty result leaves these checks false, skips the loop and still returns
                    ' True.
                    If objDS.Tables.Count > 0 Then
                        If objDS.Tables(0).Rows.Count > 0 Then
                            For mintCtr = 0 To objDS.Tables(0).Rows.Count - 1
                                ' Resets objR so no field from the previous row's record can leak
                                ' into this row.
                                objR = Nothing
                                ' A fresh data-access object is made for each row and used only
                                ' for that row's LoadRecord, Save, Update or Delete.
                                objDC = New CASCProductLinkHSDC
                                ' OperationCode is trimmed and compared case-sensitively against
                                ' ADD, UPD and DEL; any other value, including an empty or NULL
                                ' code, matches no case but still reaches the staging delete
                                ' below, so such a row is discarded without changing any link
                                ' record.
                                Select Case Trim(objDS.Tables(0).Rows(mintCtr).Item("OperationCode").ToString())
                                    Case "ADD"
                                        ' Looks up an existing link for the trimmed pair; the code
                                        ' treats a Nothing InhouseShortCode on the result as no
                                        ' existing record.
                                        objR = objDC.LoadRecord(Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("Inhouse_Short_Code")).Trim(), Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("CASC_Product_Code")).Trim())
                                        ' When a record with the same in-house short code already
                                        ' exists, the ADD is skipped with Continue For, which also
                                        ' bypasses the staging delete, so the staged ADD row
                                        ' remains and is read again on the next run. If the loaded
                                        ' code differs from the row's trimmed code, the loaded
                                        ' record is overwritten with the row's values and saved.
                                        If Not objR.InhouseShortCode Is Nothing Then
                                            If objR.InhouseShortCode = Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("Inhouse_Short_Code")).Trim() Then
                                                Continue For
                                            End If
                                        End If
                                        With objDS.Tables(0).Rows(mintCtr)
                                            objR.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code")).Trim
                                            objR.CASCProductCode = Convert.ToString(.Item("CASC_Product_Code")).Trim
                                            objR.CASCProductQuantity = Convert.ToDouble(.Item("CASC_Product_Quantity"))
                                            objR.CASCProductUOM = Convert.ToString(.Item("CASC_Product_UOM")).Trim()
                                            objR.Description1 = Convert.ToString(.Item("Description_1")).Trim()
                                            ' Each indicator is False only when the column text is
                                            ' exactly 0; any other text, including a NULL that
                                            ' converts to an empty string, makes it True. For
                                            ' example, a staged value of " 0" with a leading space
                                            ' is not trimmed here and becomes True.
                                            If Convert.ToString(.Item("Import_Indicator")) = "0" Then
                                                objR.ImportIndicator = False
                                            Else
                                                objR.ImportIndicator = True
                                            End If
                                            If Convert.ToString(.Item("Export_Indicator")) = "0" Then
                                                objR.ExportIndicator = False
                                            Else
                                                objR.ExportIndicator = True
                                            End If
                                            If Convert.ToString(.Item("Transhipment_Indicator")) = "0" Then
                                                objR.TranshipmentIndicator = False
                                            Else
                                                objR.TranshipmentIndicator = True
                                            End If
                                            objR.ImportControlDepartement = Convert.ToString(.Item("IM_Control_Departement")).Trim()
                                            objR.ExportControlDepartement = Convert.ToString(.Item("EX_Control_Departement")).Trim()
                                            objR.TranshipmentControlDepartement = Convert.ToString(.Item("TP_Control_Departement")).Trim()
                                            objR.ImportCDDescription = Convert.ToString(.Item("IM_CD_Description")).Trim()
                                            objR.ExportCDDescription = Convert.ToString(.Item("EX_CD_Description")).Trim()
                                            objR.TranshipmentCDDescription = Convert.ToString(.Item("TP_CD_Description")).Trim()
                                            objR.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber")).Trim()
                                            ' NULL dates are stored as CalnoRixConstant.MinDate()
                                            ' rather than left empty. The same rule applies to
                                            ' every date column below.
                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                objR.ReleaseDate = CalnoRixConstant.MinDate()
                                            Else
                                                objR.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If
                                            objR.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber")).Trim()
                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                objR.PreviousReleaseDate = CalnoRixConstant.MinDate()
                                            Else
                                                objR.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If
                                            objR.ReferenceID = Convert.ToString(.Item("ReferenceID")).Trim()
                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                objR.EffectiveDate = CalnoRixConstant.MinDate()
                                            Else
                                                objR.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If
                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                objR.ExpiryDate = CalnoRixConstant.MinDate()
                                            Else
                                                objR.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            If IsDBNull(.Item("Time_Stamp")) Then
                                                objR.TimeStamp = CalnoRixConstant.MinDate()
                                            Else
                                                objR.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))
                                            End If
                                        End With
                                        ' Save receives the record together with the key pair just
                                        ' copied into it from the trimmed row values.
                                        objDC.Save(objR, objR.InhouseShortCode, objR.CASCProductCode)
                                    ' UPD merges the staged row into the existing record instead
                                    ' of replacing it: most text columns overwrite only when
                                    ' non-empty after trimming, while the indicators,
                                    ' ReleaseNumber, ReferenceID and every date column are always
                                    ' overwritten, and CASCProductQuantity keeps its stored value.
                                    Case "UPD"
                                        objR = objDC.LoadRecord(Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("Inhouse_Short_Code")).Trim(), Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("CASC_Product_Code")).Trim())
                                        ' Without an existing record there is nothing to merge, so
                                        ' the Else branch skips the row.
                                        If Not objR.InhouseShortCode Is Nothing Then
                                            With objDS.Tables(0).Rows(mintCtr)
                                                ' An empty or whitespace-only staged value keeps the
                                                ' stored one; for example a staged UOM of two spaces
                                                ' trims to length 0 and leaves the current UOM in
                                                ' place, and NULL converts to an empty string with
                                                ' the same effect.
                                                If Len(Convert.ToString(.Item("CASC_Product_UOM")).Trim()) <> 0 Then
                                                    objR.CASCProductUOM = Convert.ToString(.Item("CASC_Product_UOM")).Trim()
                                                End If

                                                If Len(Convert.ToString(.Item("Description_1")).Trim()) <> 0 Then
                                                    objR.Description1 = Convert.ToString(.Item("Description_1")).Trim()
                                                End If

                                                ' Indicators follow the same exact-0 rule as in ADD
                                                ' with no emptiness check, so a NULL indicator in an
                                                ' UPD row switches the stored flag to True.
                                                If Convert.ToString(.Item("Import_Indicator")) = "0" Then
                                                    objR.ImportIndicator = False
                                                Else
                                                    objR.ImportIndicator = True
                                                End If
                                                If Convert.ToString(.Item("Export_Indicator")) = "0" Then
                                                    objR.ExportIndicator = False
                                                Else
                                                    objR.ExportIndicator = True
                                                End If
                                                If Convert.ToString(.Item("Transhipment_Indicator")) = "0" Then
                                                    objR.TranshipmentIndicator = False
                                                Else
                                                    objR.TranshipmentIndicator = True
                                                End If

                                                If Len(Convert.ToString(.Item("IM_Control_Departement")).Trim()) <> 0 Then
                                                    objR.ImportControlDepartement = Convert.ToString(.Item("IM_Control_Departement")).Trim()
                                                End If

                                                If Len(Convert.ToString(.Item("EX_Control_Departement")).Trim()) <> 0 Then
                                                    objR.ExportControlDepartement = Convert.ToString(.Item("EX_Control_Departement")).Trim()
                                                End If

                                                If Len(Convert.ToString(.Item("TP_Control_Departement")).Trim()) <> 0 Then
                                                    objR.TranshipmentControlDepartement = Convert.ToString(.Item("TP_Control_Departement")).Trim()
                                                End If

                                                If Len(Convert.ToString(.Item("IM_CD_Description")).Trim()) <> 0 Then
                                                    objR.ImportCDDescription = Convert.ToString(.Item("IM_CD_Description")).Trim()
                                                End If

                                                If Len(Convert.ToString(.Item("EX_CD_Description")).Trim()) <> 0 Then
                                                    objR.ExportCDDescription = Convert.ToString(.Item("EX_CD_Description")).Trim()
                                                End If

                                                If Len(Convert.ToString(.Item("TP_CD_Description")).Trim()) <> 0 Then
                                                    objR.TranshipmentCDDescription = Convert.ToString(.Item("TP_CD_Description")).Trim()
                                                End If

                                                ' Unlike the guarded text fields above,
                                                ' ReleaseNumber is always overwritten, so an empty
                                                ' staged value clears the stored release number.
                                                objR.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber")).Trim()
                                                If IsDBNull(.Item("ReleaseDate")) Then
                                                    objR.ReleaseDate = CalnoRixConstant.MinDate()
                                                Else
                                                    objR.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                                End If

                                                ' PreviousReleaseNumber is guarded but
                                                ' PreviousReleaseDate below is not, so a row with an
                                                ' empty number and a NULL date keeps the old number
                                                ' while the date is reset.
                                                If Len(Convert.ToString(.Item("PreviousReleaseNumber")).Trim()) <> 0 Then
                                                    objR.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber")).Trim()
                                                End If

                                                If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                    objR.PreviousReleaseDate = CalnoRixConstant.MinDate()
                                                Else
                                                    objR.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                                End If
                                                ' ReferenceID is always overwritten, even with an
                                                ' empty string.
                                                objR.ReferenceID = Convert.ToString(.Item("ReferenceID")).Trim()
                                                If IsDBNull(.Item("EffectiveDate")) Then
                                                    objR.EffectiveDate = CalnoRixConstant.MinDate()
                                                Else
                                                    objR.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                                End If
                                                If IsDBNull(.Item("ExpiryDate")) Then
                                                    objR.ExpiryDate = CalnoRixConstant.MinDate()
                                                Else
                                                    objR.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                                End If
                                                If IsDBNull(.Item("Time_Stamp")) Then
                                                    objR.TimeStamp = CalnoRixConstant.MinDate()
                                                Else
                                                    objR.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))
                                                End If
                                            End With
                                            ' Update is keyed by the pair held in the loaded
                                            ' record, which LoadRecord found using the row's
                                            ' trimmed keys.
                                            objDC.Update(objR, objR.InhouseShortCode, objR.CASCProductCode)
                                        Else
                                            ' Skipping here also bypasses the staging delete, so
                                            ' an UPD for a pair with no link record stays staged
                                            ' and is read again on every later run whose end date
                                            ' is after its EffectiveDate.
                                            Continue For
                                        End If
                                    Case "DEL"
                                        ' The link is not loaded first; the code does not check
                                        ' whether a link existed before deleting, and the staging
                                        ' row is removed afterwards either way.
                                        objDC.Delete(Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("Inhouse_Short_Code")).Trim(), Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("CASC_Product_Code")).Trim())
                                End Select

                                ' Reached for every row that was not skipped. The delete matches
                                ' on the two keys and the same EffectiveDate window as the select,
                                ' so staged rows for the same pair whose EffectiveDate is on or
                                ' after mdteDateTo stay for a later run. A later duplicate in
                                ' this batch is still processed from the DataSet, and its own
                                ' delete then affects no rows.
                                objConn.Open()
                                ' A new command is built for each row so the parameters of the
                                ' previous row's delete are not carried over.
                                objCmd = New SqlCommand
                                With objCmd
                                    .Connection = objConn
                                    .CommandTimeout = 120
                                    ' All staged rows for the pair within the window are removed,
                                    ' whatever OperationCode each of them carries, not only the
                                    ' row just processed.
                                    .CommandText = "DELETE FROM TTEC_CASC_PRODUCT_CODE_LINK_HS_TEMP WHERE Inhouse_Short_Code = @Inhouse_Short_Code AND CASC_Product_Code = @CASC_Product_Code AND EffectiveDate < @Date_To"
                                    .Parameters.AddWithValue("@Date_To", mdteDateTo)
                                    .Parameters.AddWithValue("@Inhouse_Short_Code", Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("Inhouse_Short_Code")).Trim())
                                    .Parameters.AddWithValue("@CASC_Product_Code", Convert.ToString(objDS.Tables(0).Rows(mintCtr).Item("CASC_Product_Code")).Trim())
                                    .ExecuteNonQuery()
                                End With
                                objConn.Close()
                                objCmd.Dispose()
                            Next
                        End If
                    End If
                    ' Set only after the loop finishes, so True means every fetched row was
                    ' handled, including rows deliberately skipped.
                    PerformUpdateCASCCode = True
                Catch ex As Exception
                    ' Closes the shared connection whether the failure came during the fill or
                    ' during a per-row delete; rows handled before the failure keep their changes
                    ' and their staging rows stay deleted, while the remaining rows stay staged.
                    objConn.Close()
                    ' The exception is logged only for a user in the built-in Administrator role;
                    ' for anyone else nothing is recorded and the caller sees only the False
                    ' result.
                    If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                        CalnoRixExceptionEvent.LogNoPrompt(ex)
                    End If
                End Try
        End Select
    End Function
#End Region

#End Region

End Class
