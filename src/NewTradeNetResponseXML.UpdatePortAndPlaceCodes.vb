' Applies staged reference-code changes from two staging tables to the live international port and
' Singapore place records, and also provides a helper that collapses runs of spaces. Each Perform
' function reads the database type and acts only for SQLEXPRESS. It loads every staged row whose
' EffectiveDate is before the end date into a DataSet, then walks those rows in EffectiveDate
' order. Each row's OperationCode picks an add, update or delete through the matching data-access
' class, and after each row the staged rows for that code up to the end date are deleted from the
' staging table. A caught exception stops the walk at that row and makes the function return
' False.
Imports System.Data.SqlClient
Imports CalnoRix.Utilities.CalnoRixRegWriter
Imports CalnoRix.Utilities.CalnoRixSecurity
Imports CalnoRix.Utilities.CalnoRixConstant
Imports CalnoRix.Utilities.CalnoRixEncrypt
Imports CalnoRix.Utilities.CalnoRixExceptionEvent
Imports TradEConnectDC.PlaceCodeDC
Imports CalnoRix.Utilities.CalnoRixPrintDocument
Imports CalnoRix.Utilities.CalnoRixRegReader
Imports CalnoRix.Utilities.CalnoRixFile
Imports CalnoRix.Reports.pdfCrowdTSCReport
Imports CalnoRix.Utilities.CalnoRixBarcodeScanner
Imports TradEConnectDC.StatusDC
Imports TradEConnectDC

Partial Public Class NewTradeNetResponseXML

#Region "PerformUpdateInternationalPort"

    ''' <summary>
    ''' Applies staged international port changes keyed by Port_Code. mdteDateTo bounds both the
    ''' staged rows that are read and the staged rows that are cleared. The result is True when the
    ''' walk finishes, and also when the database type is not SQLEXPRESS, because nothing runs in
    ''' that case. It is False when an exception is caught; rows handled before the failure stay
    ''' applied, and rows after it stay in the staging table for a later run.
    ''' </summary>
    Private Shared Function PerformUpdateInternationalPort(ByVal mdteDateFrom As Date, ByVal mdteDateTo As Date) As Boolean
        Dim blnProceed As Boolean
        Dim strDBType As String

        ' Only the value SQLEXPRESS is matched below; any other type falls through the Select with
        ' blnProceed still True.
        strDBType = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseType
        blnProceed = True

        Select Case strDBType
            Case "SQLEXPRESS"
                Dim objSqlCommand As SqlCommand
                Dim objSqlConn As SqlConnection
                Dim objSqlDataAdapter As SqlDataAdapter
                Dim objDataSet As DataSet
                Dim strConnString As String
                Dim i As Integer
                Dim objInternationalPortDC As InternationalPortDC
                Dim objInternationalPort As TradEConnectShared.Structures.structInternationalPort

                ' One connection object serves the whole method: it is opened for the read and
                ' then opened and closed again for every per-row staging delete.
                strConnString = CalnoRix.Utilities.CalnoRixRegReader.getConnString(strDBType, "")
                objSqlConn = New SqlClient.SqlConnection(strConnString)
                objSqlCommand = New SqlClient.SqlCommand
                ' The adapter is bound to this command, so Fill runs whatever CommandText and
                ' parameters are set on it below.
                objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)
                objDataSet = New DataSet

                Try
                    objSqlConn.Open()

                    With objSqlCommand
                        .Connection = objSqlConn
                        .CommandTimeout = 120
                        ' The comparison is strict, so a row effective exactly at mdteDateTo
                        ' waits for a later run. Rows are ordered by EffectiveDate, so several
                        ' staged rows for one code are applied oldest first.
                        .CommandText = "SELECT * FROM ttec_international_port_code_temp WHERE EffectiveDate < @Date_To ORDER BY EffectiveDate"
                        ' mdteDateTo is passed as a parameter rather than concatenated into the
                        ' SQL text.
                        .Parameters.AddWithValue("@Date_To", mdteDateTo)
                    End With
                    ' Fill copies the selected rows into objDataSet, and the loop reads only from
                    ' this in-memory copy, never from the staging table itself.
                    objSqlDataAdapter.Fill(objDataSet)

                    ' The connection is closed before the loop because each row reopens it for its
                    ' own staging delete.
                    objSqlConn.Close()
                    objSqlCommand.Dispose()
                    objSqlDataAdapter.Dispose()

                    i = 0

                    If objDataSet.Tables.Count > 0 Then
                        If objDataSet.Tables(0).Rows.Count > 0 Then
                            ' Example: code X is staged as ADD at an earlier EffectiveDate and as
                            ' UPD at a later one, both before mdteDateTo. The ADD row saves X, and
                            ' its staging delete then removes both staged rows from the table. The
                            ' UPD row is still in objDataSet, so it finds X through LoadRecord and
                            ' applies the update.
                            For i = 0 To objDataSet.Tables(0).Rows.Count - 1
                                ' A fresh struct and data-access object are made for each row so
                                ' values from the previous row cannot leak in; for ADD and UPD the
                                ' struct is then replaced by what LoadRecord returns.
                                objInternationalPort = New TradEConnectShared.Structures.structInternationalPort
                                objInternationalPortDC = New InternationalPortDC
                                ' OperationCode is trimmed and compared with ADD, UPD and DEL. Any
                                ' other value changes no record, but the staging delete at the end
                                ' of the loop body still runs for that row.
                                Select Case Trim(objDataSet.Tables(0).Rows(i)("OperationCode").ToString)
                                    Case "ADD"
                                        ' The code treats a loaded record whose PortCode is
                                        ' Nothing as a port that does not exist yet.
                                        objInternationalPort = objInternationalPortDC.LoadRecord(Convert.ToString(objDataSet.Tables(0).Rows(i)("Port_Code")).Trim)
                                        If objInternationalPort.PortCode IsNot Nothing Then
                                            If objInternationalPort.PortCode = Convert.ToString(objDataSet.Tables(0).Rows(i)("Port_Code")).Trim Then
                                                ' The port already exists under the same code, so
                                                ' the ADD is skipped. Continue For also skips the
                                                ' staging delete at the end of the loop body, so
                                                ' this staged row stays in the table unless a later
                                                ' row for the same code clears it.
                                                Continue For
                                            End If
                                        End If
                                        ' Every field is taken from the staged row. Text fields
                                        ' are trimmed, except ReleaseNumber, PreviousReleaseNumber
                                        ' and ReferenceID, which are stored as read.
                                        With objDataSet.Tables(0).Rows(i)
                                            objInternationalPort.PortCode = Convert.ToString(.Item("Port_Code")).Trim
                                            objInternationalPort.PortName = Convert.ToString(.Item("Port_Name")).Trim

                                            ' Indicator columns are compared as text: only the
                                            ' exact string 0 gives False. Any other value,
                                            ' including 1 or a null column, gives True.
                                            If Convert.ToString(.Item("PO_Import_Indicator")) = "0" Then
                                                objInternationalPort.POImportIndicator = False
                                            Else
                                                objInternationalPort.POImportIndicator = True
                                            End If

                                            If Convert.ToString(.Item("PO_Export_Indicator")) = "0" Then
                                                objInternationalPort.POExportIndicator = False
                                            Else
                                                objInternationalPort.POExportIndicator = True
                                            End If

                                            If Convert.ToString(.Item("PO_Both_Indicator")) = "0" Then
                                                objInternationalPort.POBothIndicator = False
                                            Else
                                                objInternationalPort.POBothIndicator = True
                                            End If

                                            objInternationalPort.PODescription = Convert.ToString(.Item("PO_Description")).Trim
                                            ' Convert.ToString is used so that a null column does
                                            ' not throw here.
                                            objInternationalPort.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                            ' A null date column is stored as the MinDate() value
                                            ' instead of being left unset; the same rule applies
                                            ' to every date field below.
                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                objInternationalPort.ReleaseDate = MinDate()
                                            Else
                                                objInternationalPort.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If
                                            objInternationalPort.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))
                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                objInternationalPort.PreviousReleaseDate = MinDate()
                                            Else
                                                objInternationalPort.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If
                                            objInternationalPort.ReferenceID = Convert.ToString(.Item("ReferenceID"))
                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                objInternationalPort.EffectiveDate = MinDate()
                                            Else
                                                objInternationalPort.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If
                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                objInternationalPort.ExpiryDate = MinDate()
                                            Else
                                                objInternationalPort.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            If IsDBNull(.Item("Time_Stamp")) Then
                                                objInternationalPort.TimeStamp = MinDate()
                                            Else
                                                objInternationalPort.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))

                                            End If

                                        End With
                                        ' Save is given the trimmed port code as its key.
                                        objInternationalPortDC.Save(objInternationalPort, objInternationalPort.PortCode)

                                    ' UPD changes only a port that LoadRecord finds. If none
                                    ' exists, nothing is applied, yet the staging delete below
                                    ' still runs, so the staged UPD row is discarded.
                                    Case "UPD"
                                        objInternationalPort = objInternationalPortDC.LoadRecord(Convert.ToString(objDataSet.Tables(0).Rows(i)("Port_Code")).Trim)

                                        If objInternationalPort.PortCode IsNot Nothing Then
                                            With objDataSet.Tables(0).Rows(i)
                                                objInternationalPort.PortCode = Convert.ToString(.Item("Port_Code")).Trim
                                                ' Port_Name and PO_Description keep their stored
                                                ' values when the staged text is blank after
                                                ' trimming. The indicators, release data,
                                                ' ReferenceID and dates are always overwritten.
                                                If Len(Convert.ToString(.Item("Port_Name")).Trim) <> 0 Then
                                                    objInternationalPort.PortName = Convert.ToString(.Item("Port_Name")).Trim
                                                End If

                                                If Convert.ToString(.Item("PO_Import_Indicator")) = "0" Then
                                                    objInternationalPort.POImportIndicator = False
                                                Else
                                                    objInternationalPort.POImportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("PO_Export_Indicator")) = "0" Then
                                                    objInternationalPort.POExportIndicator = False
                                                Else
                                                    objInternationalPort.POExportIndicator = True
                                                End If

                                                If Convert.ToString(.Item("PO_Both_Indicator")) = "0" Then
                                                    objInternationalPort.POBothIndicator = False
                                                Else
                                                    objInternationalPort.POBothIndicator = True
                                                End If

                                                If Len(Convert.ToString(.Item("PO_Description")).Trim) <> 0 Then
                                                    objInternationalPort.PODescription = Convert.ToString(.Item("PO_Description")).Trim
                                                End If


                                                objInternationalPort.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))

                                                ' Unlike the blank-text rule above, a null date here
                                                ' replaces a stored date with the MinDate() value.
                                                If IsDBNull(.Item("ReleaseDate")) Then
                                                    objInternationalPort.ReleaseDate = MinDate()
                                                Else
                                                    objInternationalPort.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                                End If
                                                objInternationalPort.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))
                                                If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                    objInternationalPort.PreviousReleaseDate = MinDate()
                                                Else
                                                    objInternationalPort.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                                End If
                                                objInternationalPort.ReferenceID = Convert.ToString(.Item("ReferenceID"))

                                                If IsDBNull(.Item("EffectiveDate")) Then
                                                    objInternationalPort.EffectiveDate = MinDate()
                                                Else
                                                    objInternationalPort.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                                End If
                                                If IsDBNull(.Item("ExpiryDate")) Then
                                                    objInternationalPort.ExpiryDate = MinDate()
                                                Else
                                                    objInternationalPort.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                                End If

                                                If IsDBNull(.Item("Time_Stamp")) Then
                                                    objInternationalPort.TimeStamp = MinDate()
                                                Else
                                                    objInternationalPort.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))

                                                End If

                                            End With
                                            ' Update is keyed by the trimmed port code, which is
                                            ' the same code that LoadRecord matched.
                                            objInternationalPortDC.Update(objInternationalPort, objInternationalPort.PortCode)
                                        End If
                                    Case "DEL"
                                        ' Delete is called by code whether or not the port exists;
                                        ' this branch does not load the record first.
                                        objInternationalPortDC.Delete(Convert.ToString(objDataSet.Tables(0).Rows(i)("Port_Code")).Trim)
                                End Select
                                ' This delete matches on Port_Code and EffectiveDate before
                                ' mdteDateTo, so staged rows not yet effective are kept.
                                ' Later rows for the same code already in objDataSet are still
                                ' processed in this loop.
                                objSqlConn.Open()
                                ' A new command is created because the read command was disposed;
                                ' it carries only the two parameters added here.
                                objSqlCommand = New SqlClient.SqlCommand
                                With objSqlCommand
                                    .Connection = objSqlConn
                                    .CommandTimeout = 120
                                    .CommandText = "DELETE FROM ttec_international_port_code_temp WHERE Port_Code = @Port_Code AND EffectiveDate < @Date_To"
                                    .Parameters.AddWithValue("@Date_To", mdteDateTo)
                                    ' Port_Code is trimmed here the same way as in the data-access
                                    ' calls above.
                                    .Parameters.AddWithValue("@Port_Code", Convert.ToString(objDataSet.Tables(0).Rows(i)("Port_Code")).Trim)
                                    .ExecuteNonQuery()
                                End With
                                objSqlConn.Close()
                                objSqlCommand.Dispose()

                            Next i
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception ends the walk at the current row. Changes and staging deletes
                    ' made for earlier rows have already run through their own calls.
                    blnProceed = False
                    ' The exception is logged through LogNoPrompt only when the current user is
                    ' not in the Administrator role. For administrators, the failure shows only in
                    ' the False return value.
                    If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                        'Do nothing
                    Else
                        Call CalnoRix.Utilities.CalnoRixExceptionEvent.LogNoPrompt(ex)
                    End If
                End Try

        End Select

        ' This is False after a caught exception and True otherwise.
        Return blnProceed
    End Function

#End Region

#Region "PerformUpdateSingaporePlace"
    ''' <summary>
    ''' Applies staged Singapore place changes keyed by Inhouse_Short_Code. It follows the same
    ''' order as the port function: it acts only for SQLEXPRESS, reads rows with EffectiveDate
    ''' before mdteDateTo oldest first, clears staged rows per row, and returns False after a caught
    ''' exception.
    ''' </summary>
    Private Shared Function PerformUpdateSingaporePlace(ByVal mdteDateFrom As Date, ByVal mdteDateTo As Date) As Boolean
        Dim blnProceed As Boolean
        Dim strDBType As String

        strDBType = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseType
        blnProceed = True

        Select Case strDBType
            Case "SQLEXPRESS"
                Dim objSqlCommand As SqlCommand
                Dim objSqlConn As SqlConnection
                Dim objSqlDataAdapter As SqlDataAdapter
                Dim objDataSet As DataSet
                Dim strConnString As String
                Dim i As Integer
                Dim objSingaporePlaceDC As SingaporePlaceDC
                Dim objSingaporePlace As TradEConnectShared.Structures.structSingaporePlace


                ' As in the port function, this single connection is reused for the read and for
                ' every per-row staging delete.
                strConnString = CalnoRix.Utilities.CalnoRixRegReader.getConnString(strDBType, "")
                objSqlConn = New SqlClient.SqlConnection(strConnString)
                objSqlCommand = New SqlClient.SqlCommand
                objSqlDataAdapter = New SqlClient.SqlDataAdapter(objSqlCommand)
                objDataSet = New DataSet

                Try
                    objSqlConn.Open()

                    With objSqlCommand
                        .Connection = objSqlConn
                        .CommandTimeout = 120
                        ' The comparison is strict and rows are ordered by EffectiveDate, as
                        ' with the port staging query.
                        .CommandText = "SELECT * FROM ttec_singapore_place_code_temp WHERE EffectiveDate < @Date_To ORDER BY EffectiveDate"
                        .Parameters.AddWithValue("@Date_To", mdteDateTo)
                    End With
                    ' The loop below works only on this in-memory copy of the selected staged
                    ' rows.
                    objSqlDataAdapter.Fill(objDataSet)

                    objSqlConn.Close()
                    objSqlCommand.Dispose()
                    objSqlDataAdapter.Dispose()

                    i = 0

                    If objDataSet.Tables.Count > 0 Then
                        If objDataSet.Tables(0).Rows.Count > 0 Then
                            ' Rows are walked in EffectiveDate order, so an ADD followed by an UPD
                            ' for the same short code within the window are applied in that order.
                            For i = 0 To objDataSet.Tables(0).Rows.Count - 1
                                objSingaporePlace = New TradEConnectShared.Structures.structSingaporePlace
                                objSingaporePlaceDC = New SingaporePlaceDC
                                Select Case Trim(objDataSet.Tables(0).Rows(i)("OperationCode").ToString)
                                    Case "ADD"
                                        ' LoadRecordByShCd looks the place up by its in-house
                                        ' short code. A Nothing InhouseShortCode is treated as no
                                        ' existing place.
                                        objSingaporePlace = objSingaporePlaceDC.LoadRecordByShCd(Convert.ToString(objDataSet.Tables(0).Rows(i)("Inhouse_Short_Code")).Trim)
                                        If objSingaporePlace.InhouseShortCode IsNot Nothing Then
                                            If objSingaporePlace.InhouseShortCode = Convert.ToString(objDataSet.Tables(0).Rows(i)("Inhouse_Short_Code")).Trim Then
                                                ' An existing place turns the ADD into a no-op, and
                                                ' Continue For also skips this row's staging delete.
                                                Continue For
                                            End If
                                        End If

                                        ' All fields come from the staged row. Place_Code is
                                        ' stored alongside the short code, but the short code is
                                        ' the key for Save, Update and Delete.
                                        With objDataSet.Tables(0).Rows(i)
                                            objSingaporePlace.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code")).Trim
                                            objSingaporePlace.PlaceCode = Convert.ToString(.Item("Place_Code")).Trim
                                            objSingaporePlace.PlaceDescription = Convert.ToString(.Item("Place_Description")).Trim
                                            objSingaporePlace.PlaceNameAddress1 = Convert.ToString(.Item("Place_Name_Address_1")).Trim
                                            objSingaporePlace.PlaceNameAddress2 = Convert.ToString(.Item("Place_Name_Address_2")).Trim
                                            objSingaporePlace.PlaceNameAddress3 = Convert.ToString(.Item("Place_Name_Address_3")).Trim
                                            ' A null Place_Category is explicitly set to an empty
                                            ' string; the other text columns go through
                                            ' Convert.ToString and Trim.
                                            If IsDBNull(.Item("Place_Category")) Then
                                                objSingaporePlace.PlaceCategory = ""
                                            Else
                                                objSingaporePlace.PlaceCategory = Convert.ToString(.Item("Place_Category")).Trim
                                            End If
                                            objSingaporePlace.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))
                                            ' Null date columns are stored as the MinDate() value,
                                            ' as in the port function.
                                            If IsDBNull(.Item("ReleaseDate")) Then
                                                objSingaporePlace.ReleaseDate = MinDate()
                                            Else
                                                objSingaporePlace.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                            End If

                                            objSingaporePlace.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))
                                            If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                objSingaporePlace.PreviousReleaseDate = MinDate()
                                            Else
                                                objSingaporePlace.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                            End If
                                            objSingaporePlace.ReferenceID = Convert.ToString(.Item("ReferenceID"))
                                            If IsDBNull(.Item("EffectiveDate")) Then
                                                objSingaporePlace.EffectiveDate = MinDate()
                                            Else
                                                objSingaporePlace.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                            End If
                                            If IsDBNull(.Item("ExpiryDate")) Then
                                                objSingaporePlace.ExpiryDate = MinDate()
                                            Else
                                                objSingaporePlace.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                            End If
                                            If IsDBNull(.Item("Time_Stamp")) Then
                                                objSingaporePlace.TimeStamp = MinDate()
                                            Else
                                                objSingaporePlace.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))
                                            End If
                                        End With
                                        ' The place is saved under InhouseShortCode, not
                                        ' Place_Code.
                                        objSingaporePlaceDC.Save(objSingaporePlace, objSingaporePlace.InhouseShortCode)

                                    Case "UPD"
                                        ' UPD applies only to a place that exists. When none is
                                        ' found, nothing is changed, but the staged row is still
                                        ' cleared below.
                                        objSingaporePlace = objSingaporePlaceDC.LoadRecordByShCd(Convert.ToString(objDataSet.Tables(0).Rows(i)("Inhouse_Short_Code")).Trim)

                                        If objSingaporePlace.InhouseShortCode IsNot Nothing Then
                                            With objDataSet.Tables(0).Rows(i)
                                                objSingaporePlace.InhouseShortCode = Convert.ToString(.Item("Inhouse_Short_Code")).Trim
                                                ' Place_Code is always overwritten, even when it is
                                                ' blank. The description, the three address lines
                                                ' and the category keep their stored values when the
                                                ' staged text is blank after trimming.
                                                objSingaporePlace.PlaceCode = Convert.ToString(.Item("Place_Code")).Trim
                                                If Len(Convert.ToString(.Item("Place_Description")).Trim) <> 0 Then
                                                    objSingaporePlace.PlaceDescription = Convert.ToString(.Item("Place_Description")).Trim
                                                End If

                                                If Len(Convert.ToString(.Item("Place_Name_Address_1")).Trim) <> 0 Then
                                                    objSingaporePlace.PlaceNameAddress1 = Convert.ToString(.Item("Place_Name_Address_1")).Trim
                                                End If
                                                If Len(Convert.ToString(.Item("Place_Name_Address_2")).Trim) <> 0 Then
                                                    objSingaporePlace.PlaceNameAddress2 = Convert.ToString(.Item("Place_Name_Address_2")).Trim
                                                End If
                                                If Len(Convert.ToString(.Item("Place_Name_Address_3")).Trim) <> 0 Then
                                                    objSingaporePlace.PlaceNameAddress3 = Convert.ToString(.Item("Place_Name_Address_3")).Trim
                                                End If

                                                If Len(Convert.ToString(.Item("Place_Category")).Trim) <> 0 Then
                                                    objSingaporePlace.PlaceCategory = Convert.ToString(.Item("Place_Category")).Trim
                                                End If

                                                ' Release data, ReferenceID and dates are always
                                                ' replaced, and null dates become the MinDate()
                                                ' value.
                                                objSingaporePlace.ReleaseNumber = Convert.ToString(.Item("ReleaseNumber"))
                                                If IsDBNull(.Item("ReleaseDate")) Then
                                                    objSingaporePlace.ReleaseDate = MinDate()
                                                Else
                                                    objSingaporePlace.ReleaseDate = Convert.ToDateTime(.Item("ReleaseDate"))
                                                End If

                                                objSingaporePlace.PreviousReleaseNumber = Convert.ToString(.Item("PreviousReleaseNumber"))
                                                If IsDBNull(.Item("PreviousReleaseDate")) Then
                                                    objSingaporePlace.PreviousReleaseDate = MinDate()
                                                Else
                                                    objSingaporePlace.PreviousReleaseDate = Convert.ToDateTime(.Item("PreviousReleaseDate"))
                                                End If

                                                objSingaporePlace.ReferenceID = Convert.ToString(.Item("ReferenceID"))
                                                If IsDBNull(.Item("EffectiveDate")) Then
                                                    objSingaporePlace.EffectiveDate = MinDate()
                                                Else
                                                    objSingaporePlace.EffectiveDate = Convert.ToDateTime(.Item("EffectiveDate"))
                                                End If
                                                If IsDBNull(.Item("ExpiryDate")) Then
                                                    objSingaporePlace.ExpiryDate = MinDate()
                                                Else
                                                    objSingaporePlace.ExpiryDate = Convert.ToDateTime(.Item("ExpiryDate"))
                                                End If

                                                If IsDBNull(.Item("Time_Stamp")) Then
                                                    objSingaporePlace.TimeStamp = MinDate()
                                                Else
                                                    objSingaporePlace.TimeStamp = Convert.ToDateTime(.Item("Time_Stamp"))
                                                End If
                                            End With
                                            ' Update is keyed by the short code that
                                            ' LoadRecordByShCd matched.
                                            objSingaporePlaceDC.Update(objSingaporePlace, objSingaporePlace.InhouseShortCode)
                                        End If
                                    Case "DEL"
                                        ' The place is deleted by short code without being loaded
                                        ' first.
                                        objSingaporePlaceDC.Delete(Convert.ToString(objDataSet.Tables(0).Rows(i)("Inhouse_Short_Code")).Trim)
                                End Select

                                ' The staging delete matches on Inhouse_Short_Code and removes
                                ' only staged rows with that code whose EffectiveDate is
                                ' before mdteDateTo.
                                objSqlConn.Open()
                                ' A new command is created because the read command was disposed;
                                ' only the parameters added here are sent.
                                objSqlCommand = New SqlClient.SqlCommand
                                With objSqlCommand
                                    .Connection = objSqlConn
                                    .CommandTimeout = 120
                                    .CommandText = "DELETE FROM ttec_singapore_place_code_temp WHERE Inhouse_Short_Code = @Inhouse_Short_Code AND EffectiveDate < @Date_To"
                                    .Parameters.AddWithValue("@Date_To", mdteDateTo)
                                    ' The short code is trimmed the same way as in the data-access
                                    ' calls above.
                                    .Parameters.AddWithValue("@Inhouse_Short_Code", Convert.ToString(objDataSet.Tables(0).Rows(i)("Inhouse_Short_Code")).Trim)
                                    .ExecuteNonQuery()
                                End With
                                objSqlConn.Close()
                                objSqlCommand.Dispose()

                            Next i
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception stops the walk at the current row. Rows already handled keep
                    ' their changes, and later rows stay staged.
                    blnProceed = False
                    ' Logging is skipped for users in the Administrator role, who see the failure
                    ' only through the False result.
                    If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                        'Do nothing
                    Else
                        Call CalnoRix.Utilities.CalnoRixExceptionEvent.LogNoPrompt(ex)
                    End If
                End Try

        End Select

        ' This is False after a caught exception, so it signals that a row failed.
        Return blnProceed

    End Function

#End Region

    ''' <summary>
    ''' Trims the string and collapses each run of inner spaces into one space; only the space
    ''' character is treated this way. Example: "  a   b " trims to "a   b" (length 5). The a is
    ''' copied, the first space is copied, the inner loop skips positions 3 and 4, and then b is
    ''' copied, giving "a b".
    ''' </summary>
    Public Shared Function RemoveExtraSpaces(ByVal str As String) As String
        Dim intPosition As Integer
        Dim strLetter As String, intLen As Integer
        Dim strTemp As String

        ' Trimming first matters because the inner loop stops while intPosition < intLen and never
        ' examines the last character, which after Trim cannot be a space.
        str = Trim(str)
        strTemp = ""
        intLen = Len(str)
        intPosition = 1

        ' The body runs at least once. For an empty input, Mid returns nothing to append,
        ' intPosition becomes 2, the loop ends and the result is empty.
        Do
            ' Each pass copies exactly one character at intPosition into strTemp.
            strLetter = Mid(str, intPosition, 1)
            intPosition += 1
            strTemp = strTemp & strLetter
            If strLetter = " " Then
                ' This skips the rest of a run of spaces, so only the first space of the run,
                ' already copied into strTemp, survives.
                Do While intPosition < intLen And Mid(str, intPosition, 1) = " "
                    intPosition += 1
                Loop
            End If
        Loop Until intPosition > intLen
        str = strTemp
        ' The result is returned through the function name.
        RemoveExtraSpaces = strTemp
    End Function

End Class
