' Turns a Cargo record and its transport equipment collection into XML text in two forms,
' returning the markup as a string. WriteCargo builds a prefixed Cargo element for one of five
' message codes. It escapes each text field and includes an element only when it has a value and
' the code allows it. WriteCargoReport builds a flat report fragment in which every element
' appears even when empty. In it, the packing type is replaced by a description from an XML lookup
' file, and place descriptions for short codes come from a SQL Server Express or SQLite database
' chosen by CalnoRixRegReader. Location names are cut into numbered 32-character lines with
' SplitBySize and padded to eight.
Imports TradEPermit.UC
Imports TradEConnectDC
Imports System.Text
Imports CalnoRix.Utilities
Imports System.Text.RegularExpressions

''' <summary>
''' Has only shared functions, so it is called without an instance, and no state is kept between
''' calls.
''' </summary>
Public Class CargoXML

    ''' <summary>
    ''' Compose Cargo Information in to Core Component XML
    ''' </summary>
    Public Shared Function WriteCargo(ByVal objCargo As Cargo, ByVal objCargoTransportEquipments As CargoTransportEquipments, ByVal strCode As String,
                                      Optional ByVal strDeclarationType As String = "") As String
        ' Elements are appended in a fixed order, so moving a block reorders the resulting XML. A
        ' Nothing Cargo, equipment collection or string property raises an exception at its first
        ' use, since each is dereferenced without a check.
        Dim iCount As Integer = 0
        ' Lowercasing first makes the check case-insensitive: "IPT" is accepted, and the prefix is
        ' always written in lowercase, as in <ipt:Cargo>, matching the closing tag built from the
        ' same variable.
        strCode = strCode.ToLower
        ' Any other code stops the call with an exception before anything is built. The five
        ' accepted values drive every later include-or-skip choice.
        If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
        Dim objStringBuilder As New System.Text.StringBuilder
        objStringBuilder.Append("<" & strCode & ":Cargo>")
        Dim strData As String
        ' The test runs on the trimmed value, so a whitespace-only packing type produces no
        ' element.
        If Len(objCargo.CargoPackingType.Trim) > 0 Then
            ' The ampersand must be escaped first. Doing it after the other replacements would
            ' turn "&lt;" into "&amp;lt;". Every escape sequence in this file keeps this order.
            strData = objCargo.CargoPackingType.Replace("&", "&amp;")
            strData = strData.Replace("""", "&quot;")
            strData = strData.Replace("'", "&apos;")
            strData = strData.Replace("<", "&lt;")
            strData = strData.Replace(">", "&gt;")
            strData = strData.Trim
            objStringBuilder.Append("<cbc:CargoPackingType>" & strData & "</cbc:CargoPackingType>")
        End If
        ' The ReleaseLocation wrapper depends on the code alone, so a name without a code is not
        ' written.
        If Len(objCargo.ReleaseLocationCode.Trim) > 0 Then
            objStringBuilder.Append("<cac:ReleaseLocation>")
            If Len(objCargo.ReleaseLocationCode.Trim) > 0 Then
                strData = objCargo.ReleaseLocationCode.Replace("&", "&amp;")
                strData = strData.Replace("""", "&quot;")
                strData = strData.Replace("'", "&apos;")
                strData = strData.Replace("<", "&lt;")
                strData = strData.Replace(">", "&gt;")
                strData = strData.Trim
                objStringBuilder.Append("<cbc:LocationCode>" & strData & "</cbc:LocationCode>")
            End If
            If Len(objCargo.ReleaseLocationNameAddress.Trim()) > 0 Then
                strData = objCargo.ReleaseLocationNameAddress.Replace("&", "&amp;").Trim()
                strData = strData.Replace("""", "&quot;")
                strData = strData.Replace("'", "&apos;")
                strData = strData.Replace("<", "&lt;")
                strData = strData.Replace(">", "&gt;")
                strData = strData.Trim
                objStringBuilder.Append("<cbc:LocationName>" & strData & "</cbc:LocationName>")
            End If

            objStringBuilder.Append("</cac:ReleaseLocation>")
        End If
        ' As with release, the ReceiptLocation wrapper and its name appear only when the receipt
        ' code is non-blank.
        If Len(objCargo.ReceiptLocationCode.Trim) > 0 Then
            objStringBuilder.Append("<cac:ReceiptLocation>")
            If Len(objCargo.ReceiptLocationCode.Trim) > 0 Then
                strData = objCargo.ReceiptLocationCode.Replace("&", "&amp;")
                strData = strData.Replace("""", "&quot;")
                strData = strData.Replace("'", "&apos;")
                strData = strData.Replace("<", "&lt;")
                strData = strData.Replace(">", "&gt;")
                strData = strData.Trim
                objStringBuilder.Append("<cbc:LocationCode>" & strData & "</cbc:LocationCode>")
            End If
            If Len(objCargo.ReceiptLocationNameAddress.Trim()) > 0 Then
                strData = objCargo.ReceiptLocationNameAddress.Replace("&", "&amp;").Trim
                strData = strData.Replace("""", "&quot;")
                strData = strData.Replace("'", "&apos;")
                strData = strData.Replace("<", "&lt;")
                strData = strData.Replace(">", "&gt;")
                strData = strData.Trim
                objStringBuilder.Append("<cbc:LocationName>" & strData & "</cbc:LocationName>")
            End If
            objStringBuilder.Append("</cac:ReceiptLocation>")
        End If
        ' Storage location is left out for ipt only; the other four codes write it when present.
        If strCode <> "ipt" Then
            If Len(objCargo.StorageLocationCode.Trim) > 0 Then
                strData = objCargo.StorageLocationCode.Replace("&", "&amp;")
                strData = strData.Replace("""", "&quot;")
                strData = strData.Replace("'", "&apos;")
                strData = strData.Replace("<", "&lt;")
                strData = strData.Replace(">", "&gt;")
                strData = strData.Trim
                objStringBuilder.Append("<cac:StorageLocation><cbc:LocationCode>" & strData & "</cbc:LocationCode></cac:StorageLocation>")
            End If
        End If
        ' iCount is still 0 at this point, so this block runs on every call, and each equipment
        ' item becomes one TransportEquipment element in collection order.
        If iCount < 99 Then
            If objCargoTransportEquipments.Count > 0 Then
                For Each objCargoTransportEquipment As CargoTransportEquipment In objCargoTransportEquipments
                    objStringBuilder.Append("<cac:TransportEquipment>")
                    ' A sequence number of zero or below counts as unset, and its element is
                    ' omitted.
                    If objCargoTransportEquipment.SequenceNumber > 0 Then
                        objStringBuilder.Append("<cbc:SequenceNumeric>" & objCargoTransportEquipment.SequenceNumber & "</cbc:SequenceNumeric>")
                    End If
                    If Len(objCargoTransportEquipment.EquipmentID.Trim) > 0 Then
                        strData = objCargoTransportEquipment.EquipmentID.Replace("&", "&amp;")
                        strData = strData.Replace("""", "&quot;")
                        strData = strData.Replace("'", "&apos;")
                        strData = strData.Replace("<", "&lt;")
                        strData = strData.Replace(">", "&gt;")
                        strData = strData.Trim
                        objStringBuilder.Append("<cbc:EquipmentID>" & strData & "</cbc:EquipmentID>")
                    End If
                    ' Only SizeCode is tested, but the written value is TypeCode followed by
                    ' SizeCode: TypeCode "G1" and SizeCode "22" give "G122". Each half has its
                    ' ampersands escaped before joining, and the other escapes run on the joined
                    ' text.
                    If Len(objCargoTransportEquipment.SizeCode) > 0 Then
                        strData = objCargoTransportEquipment.TypeCode.Replace("&", "&amp;") & objCargoTransportEquipment.SizeCode.Replace("&", "&amp;")
                        strData = strData.Replace("""", "&quot;")
                        strData = strData.Replace("'", "&apos;")
                        strData = strData.Replace("<", "&lt;")
                        strData = strData.Replace(">", "&gt;")
                        strData = strData.Trim
                        objStringBuilder.Append("<cbc:SizeTypeCode>" & strData & "</cbc:SizeTypeCode>")
                    End If
                    ' A weight of zero or below is treated as absent and not written.
                    If objCargoTransportEquipment.EquipmentWeightMeasureNumeric > 0 Then
                        objStringBuilder.Append("<cbc:EquipmentWeightMeasureNumeric>" & objCargoTransportEquipment.EquipmentWeightMeasureNumeric & "</cbc:EquipmentWeightMeasureNumeric>")
                    End If
                    If Len(objCargoTransportEquipment.TransportEquipmentSealID) > 0 Then
                        strData = objCargoTransportEquipment.TransportEquipmentSealID.Replace("&", "&amp;")
                        strData = strData.Replace("""", "&quot;")
                        strData = strData.Replace("'", "&apos;")
                        strData = strData.Replace("<", "&lt;")
                        strData = strData.Replace(">", "&gt;")
                        strData = strData.Trim
                        objStringBuilder.Append("<cac:TransportEquipmentSeal><cbc:SealID>" & strData & "</cbc:SealID></cac:TransportEquipmentSeal>")
                    End If

                    objStringBuilder.Append("</cac:TransportEquipment>")
                Next
            End If
            iCount += 1
        End If
        ' SupplyIndicator is written only as true and only for ipt, inp and coo. A false value
        ' leaves the element out rather than writing false.
        If strCode <> "out" And strCode <> "tnp" And objCargo.SupplyIndicator = True Then
            objStringBuilder.Append("<cbc:SupplyIndicator>true</cbc:SupplyIndicator>")
        End If

        ' Len returns an Integer that VB converts to Boolean, so any non-empty declaration type
        ' enters the Select. The match with "BKT" is case-sensitive.
        If Len(strDeclarationType) Then
            Select Case strDeclarationType
                Case "BKT"
                    If strCode <> "tnp" And strCode <> "coo" Then
                        ' Under BKT no end date is written. inp gets an
                        ' ExhibitionTemporaryImportPeriod wrapper holding only StartDate, and ipt
                        ' gets a bare BlanketStartDate. out passes the outer test but matches
                        ' neither code, so it writes nothing here.
                        If objCargo.ExhibitionTemporaryImportPeriodStart <> CalnoRixConstant.MinDate Then
                            If strCode = "inp" Then
                                objStringBuilder.Append("<cac:ExhibitionTemporaryImportPeriod>")
                                If objCargo.ExhibitionTemporaryImportPeriodStart <> CalnoRixConstant.MinDate Then
                                    ' Dates are written as the year followed by a two-digit month
                                    ' and day, each padded with a leading zero when below 10, so a
                                    ' year Y with month 3 and day 5 becomes Y0305.
                                    objStringBuilder.Append("<cbc:StartDate>" & DatePart(DateInterval.Year, objCargo.ExhibitionTemporaryImportPeriodStart))
                                    If DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriodStart) < 10 Then objStringBuilder.Append("0")
                                    objStringBuilder.Append(DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriodStart))
                                    If DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriodStart) < 10 Then objStringBuilder.Append("0")
                                    objStringBuilder.Append(DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriodStart) & "</cbc:StartDate>")
                                End If

                                objStringBuilder.Append("</cac:ExhibitionTemporaryImportPeriod>")
                            ElseIf strCode = "ipt" Then
                                If objCargo.ExhibitionTemporaryImportPeriodStart <> CalnoRixConstant.MinDate Then
                                    objStringBuilder.Append("<cbc:BlanketStartDate>" & DatePart(DateInterval.Year, objCargo.ExhibitionTemporaryImportPeriodStart))
                                    If DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriodStart) < 10 Then objStringBuilder.Append("0")
                                    objStringBuilder.Append(DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriodStart))
                                    If DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriodStart) < 10 Then objStringBuilder.Append("0")
                                    objStringBuilder.Append(DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriodStart) & "</cbc:BlanketStartDate>")
                                End If
                            End If


                        End If
                    End If
                Case Else
                    ' Only inp and coo reach this branch. The wrapper opens when either date
                    ' differs from MinDate, and each date inside is written only if set, so a
                    ' period with only an end date gives a wrapper holding just EndDate.
                    If strCode <> "out" And strCode <> "tnp" And strCode <> "ipt" Then
                        If objCargo.ExhibitionTemporaryImportPeriod <> CalnoRixConstant.MinDate Or objCargo.ExhibitionTemporaryImportPeriodStart <> CalnoRixConstant.MinDate Then
                            objStringBuilder.Append("<cac:ExhibitionTemporaryImportPeriod>")
                            If objCargo.ExhibitionTemporaryImportPeriodStart <> CalnoRixConstant.MinDate Then
                                objStringBuilder.Append("<cbc:StartDate>" & DatePart(DateInterval.Year, objCargo.ExhibitionTemporaryImportPeriodStart))
                                If DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriodStart) < 10 Then objStringBuilder.Append("0")
                                objStringBuilder.Append(DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriodStart))
                                If DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriodStart) < 10 Then objStringBuilder.Append("0")
                                objStringBuilder.Append(DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriodStart) & "</cbc:StartDate>")
                            End If

                            If objCargo.ExhibitionTemporaryImportPeriod <> CalnoRixConstant.MinDate Then
                                objStringBuilder.Append("<cbc:EndDate>" & DatePart(DateInterval.Year, objCargo.ExhibitionTemporaryImportPeriod))
                                If DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriod) < 10 Then objStringBuilder.Append("0")
                                objStringBuilder.Append(DatePart(DateInterval.Month, objCargo.ExhibitionTemporaryImportPeriod))
                                If DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriod) < 10 Then objStringBuilder.Append("0")
                                objStringBuilder.Append(DatePart(DateInterval.Day, objCargo.ExhibitionTemporaryImportPeriod) & "</cbc:EndDate>")
                            End If
                            objStringBuilder.Append("</cac:ExhibitionTemporaryImportPeriod>")

                        End If
                    End If
            End Select
        End If

        ' RemovalStartDate is written only for tnp and coo, in the same year, month, day form as
        ' the exhibition dates.
        If strCode <> "out" And strCode <> "inp" And strCode <> "ipt" Then
            If Len(objCargo.RemovalStartDate) > 0 Then
                If objCargo.RemovalStartDate <> CalnoRixConstant.MinDate Then
                    objStringBuilder.Append("<cbc:RemovalStartDate>" & DatePart(DateInterval.Year, objCargo.RemovalStartDate))
                    If DatePart(DateInterval.Month, objCargo.RemovalStartDate) < 10 Then objStringBuilder.Append("0")
                    objStringBuilder.Append(DatePart(DateInterval.Month, objCargo.RemovalStartDate))
                    If DatePart(DateInterval.Day, objCargo.RemovalStartDate) < 10 Then objStringBuilder.Append("0")
                    objStringBuilder.Append(DatePart(DateInterval.Day, objCargo.RemovalStartDate) & "</cbc:RemovalStartDate>")
                End If
            End If
        End If

        objStringBuilder.Append("</" & strCode & ":Cargo>")
        Return objStringBuilder.ToString

    End Function
    ''' <summary>
    ''' Function to split the string
    ''' </summary>
    ''' <param name="strInput">Any string that needs to be splitted</param>
    ''' <param name="iSize">The size in which to split</param>
    ''' <returns>An array of splitted string</returns>
    Public Shared Function SplitBySize(ByVal strInput As String, ByVal iSize As Integer) As String()
        ' Cuts strInput into consecutive pieces of iSize characters, with the last one shorter
        ' when the length is not a multiple. An iSize of 0 raises a division error at the Mod. The
        ' array has spare room, so trailing slots stay Nothing and callers skip them.
        Dim iLength As Integer = strInput.Length
        Dim iModResult As Integer = iLength Mod iSize
        ' The / operator divides as Double, and the sum is rounded back to Integer. The array then
        ' gets iDiv as its upper bound, which means iDiv+1 slots. For length 40 and size 32: 1.25
        ' plus 1 for the remainder is 2.25, rounded to 2, giving three slots for two pieces.
        Dim iDiv As Integer = iLength / iSize + IIf(iModResult <> 0, 1, 0)
        Dim strReturnArr(iDiv) As String
        Dim i As Integer = 0
        Dim strTemp As String
        ' Start offsets run 0, iSize, 2*iSize up to the length itself. When the length is an exact
        ' multiple, the last offset equals the length and Mid returns an empty string: 64
        ' characters at size 32 give two full pieces plus an empty third that is not Nothing. An
        ' empty input gives one empty piece.
        For i2 As Integer = 0 To iLength Step iSize
            ' Mid is 1-based, hence the +1 on the 0-based offset.
            strTemp = Mid(strInput, i2 + 1, iSize)
            If Not strTemp Is Nothing Then
                strReturnArr(i) = strTemp
            End If
            i += 1
        Next
        Return strReturnArr
    End Function

    ''' <summary>
    ''' Function to write Cargo information in XML for Report generation
    ''' </summary>
    Public Shared Function WriteCargoReport(ByVal objCargo As Cargo, ByVal objCargoTransportEquipments As CargoTransportEquipments) As String
        ' Unlike WriteCargo, every report element is written even when empty, so the report always
        ' carries the same tags. The connection is opened first, used for two place lookups, then
        ' closed. Exceptions are not caught here, but the Finally block disposes whatever was
        ' created.
        Dim iCount As Integer = 0
        Dim j As Integer
        Dim objSqlConn As SqlClient.SqlConnection = Nothing
        Dim objSqlCommand As SqlClient.SqlCommand = Nothing
        Dim objSqlConn2 As SQLite.SQLiteConnection = Nothing
        Dim objSqlCommand2 As SQLite.SQLiteCommand = Nothing
        Dim strConn As String
        ' Only "SQLEXPRESS" and "SQLite" open a connection. With any other value both commands
        ' stay Nothing, both lookups and the close are skipped by their Select blocks, and the
        ' place descriptions stay empty.
        Dim strDBType As String = CalnoRixRegReader.getDatabaseType()

        Dim objStringBuilder As New System.Text.StringBuilder
        Try
        Select Case strDBType
            Case "SQLEXPRESS"
                strConn = CalnoRixRegReader.getConnString(strDBType, "")
                objSqlConn = New SqlClient.SqlConnection(strConn)
                objSqlCommand = New SqlClient.SqlCommand
                objSqlConn.Open()
                objSqlCommand.Connection = objSqlConn
                ' CommandTimeout is in seconds, so each lookup may run up to two minutes before
                ' failing.
                objSqlCommand.CommandTimeout = 120
            Case "SQLite"

                ' isUsingDBExtPath is shared reader state. It is cleared so the connection string
                ' is built without the external path, then set back if it was on, so later callers
                ' see it unchanged.
                Dim isUsingDBExtPath As Boolean = CalnoRixRegReader.isUsingDBExtPath
                CalnoRixRegReader.isUsingDBExtPath = False
                strConn = CalnoRixRegReader.getConnString(strDBType, "")
                If isUsingDBExtPath Then CalnoRixRegReader.isUsingDBExtPath = True
                objSqlConn2 = New SQLite.SQLiteConnection(strConn)
                objSqlCommand2 = New SQLite.SQLiteCommand
                objSqlConn2.Open()
                objSqlCommand2.Connection = objSqlConn2
                objSqlCommand2.CommandTimeout = 120
        End Select
        objStringBuilder.Append("<Cargo>")
        Dim strString As String
        strString = objCargo.CargoPackingType.Replace("&", "&amp;").Trim()
        strString = strString.Replace("""", "&quot;")
        strString = strString.Replace("'", "&apos;")
        strString = strString.Replace("<", "&lt;")
        strString = strString.Replace(">", "&gt;")
        Dim calnorixData As New CalnoRixData
        Dim strResult As String = ""
        ' The key passed is the already escaped code, so a code containing & is looked up as
        ' "&amp;". The trimmed result replaces the code in the output.
        strResult = calnorixData.GetDescription(strString, CalnoRixRegReader.getXMLDirectory & "CargoPackingType.xml", Nothing, 1)
        strString = Trim(strResult)
        strResult = Nothing
        calnorixData = Nothing
        objStringBuilder.Append("<cbc:CargoPackingType>" & strString & "</cbc:CargoPackingType>")

        ' Report tags are flat, ReleaseLocationCode rather than a LocationCode inside a wrapper,
        ' and are written even when the code is blank.
        strString = objCargo.ReleaseLocationCode.Replace("&", "&amp;").Trim()
        strString = strString.Replace("""", "&quot;")
        strString = strString.Replace("'", "&apos;")
        strString = strString.Replace("<", "&lt;")
        strString = strString.Replace(">", "&gt;")
        objStringBuilder.Append("<cbc:ReleaseLocationCode>" & strString & "</cbc:ReleaseLocationCode>")

        ' The place table is searched by this short code, not by the code written above. Because
        ' the code is escaped before the lookup, a short code containing & is searched as "&amp;".
        strString = objCargo.ReleaseLocationShortCode.Replace("&", "&amp;").Trim()
        strString = strString.Replace("""", "&quot;")
        strString = strString.Replace("'", "&apos;")
        strString = strString.Replace("<", "&lt;")
        strString = strString.Replace(">", "&gt;")
        Dim strPlaceDesc As String = ""
        Select Case strDBType
            Case "SQLEXPRESS"
                objSqlCommand.CommandText = "SELECT Place_Description FROM ttec_singapore_place_code WHERE Inhouse_Short_Code = @ShortCode"
                ' The same command object serves both lookups, so its parameters are cleared
                ' before adding @ShortCode; otherwise a second @ShortCode would be added.
                objSqlCommand.Parameters.Clear()
                objSqlCommand.Parameters.AddWithValue("@ShortCode", strString)
                ' ExecuteScalar returns the first column of the first row, or Nothing when no row
                ' matches, which the check below turns into an empty string.
                strPlaceDesc = objSqlCommand.ExecuteScalar
            Case "SQLite"

                objSqlCommand2.CommandText = "SELECT Place_Description FROM ttec_singapore_place_code WHERE Inhouse_Short_Code = @ShortCode"
                objSqlCommand2.Parameters.Clear()
                objSqlCommand2.Parameters.AddWithValue("@ShortCode", strString)
                strPlaceDesc = objSqlCommand2.ExecuteScalar
        End Select

        ' The description is escaped when it is split into the name lines below.
        If Not strPlaceDesc Is Nothing Then
            strPlaceDesc = strPlaceDesc.Trim()
        Else
            strPlaceDesc = ""
        End If

        ' When ReleaseLocationNameAddress is empty, the looked-up place description is what
        ' gets split into the name lines below.
        If Len(objCargo.ReleaseLocationNameAddress) > 0 Then
            strString = objCargo.ReleaseLocationNameAddress
        Else
            strString = strPlaceDesc
        End If

        Dim iCntrRelLoc As Integer = 0
        ' When both the name and the place description are empty, the eight numbered tags are
        ' still written, all empty.
        If strString.Equals("") Then
            For iCntrRelLoc = 1 To 8
                objStringBuilder.Append("<cbc:ReleaseLocationName" & iCntrRelLoc & "></cbc:ReleaseLocationName" & iCntrRelLoc & ">")
            Next
        Else
            ' Pieces are cut at 32 characters of unescaped text, then each is escaped and trimmed.
            ' A written line can therefore exceed 32 characters when it holds escaped characters,
            ' and spaces at a cut are dropped.
            Dim strSplitted() As String = SplitBySize(strString, 32)
            For j = 0 To strSplitted.Length - 1
                ' Nothing slots are the unused tail of the SplitBySize array. An empty piece still
                ' takes a number, so a 64-character name fills tags 1 to 3, with the third empty.
                If Not strSplitted(j) Is Nothing Then
                    iCntrRelLoc += 1
                    Dim strTempNo As String = strSplitted(j)
                    strTempNo = strTempNo.Replace("&", "&amp;").Trim()
                    strTempNo = strTempNo.Replace("""", "&quot;")
                    strTempNo = strTempNo.Replace("'", "&apos;")
                    strTempNo = strTempNo.Replace("<", "&lt;")
                    strTempNo = strTempNo.Replace(">", "&gt;")
                    objStringBuilder.Append("<cbc:ReleaseLocationName" & iCntrRelLoc & ">" & Trim(strTempNo) & "</cbc:ReleaseLocationName" & iCntrRelLoc & ">")
                End If
            Next
            ' Pads to eight numbered tags. A 40-character name splits into 32 and 8 characters,
            ' filling tags 1 and 2, and this loop runs j from 2 to 7, adding tags 3 to 8. Beyond
            ' 256 characters, more than eight tags are written and no padding is added.
            If iCntrRelLoc < 8 Then
                For j = iCntrRelLoc To 7
                    iCntrRelLoc += 1
                    objStringBuilder.Append("<cbc:ReleaseLocationName" & iCntrRelLoc & "></cbc:ReleaseLocationName" & iCntrRelLoc & ">")
                Next
            End If
        End If


        strString = objCargo.ReceiptLocationCode.Replace("&", "&amp;").Trim()
        strString = strString.Replace("""", "&quot;")
        strString = strString.Replace("'", "&apos;")
        strString = strString.Replace("<", "&lt;")
        strString = strString.Replace(">", "&gt;")
        objStringBuilder.Append("<cbc:ReceiptLocationCode>" & strString & "</cbc:ReceiptLocationCode>")

        strString = objCargo.ReceiptLocationShortCode.Replace("&", "&amp;").Trim()
        strString = strString.Replace("""", "&quot;")
        strString = strString.Replace("'", "&apos;")
        strString = strString.Replace("<", "&lt;")
        strString = strString.Replace(">", "&gt;")
        Select Case strDBType
            Case "SQLEXPRESS"
                ' Same lookup as for release, reusing the command after clearing the previous
                ' parameter.
                objSqlCommand.CommandText = "SELECT Place_Description FROM ttec_singapore_place_code WHERE Inhouse_Short_Code = @ShortCode"
                objSqlCommand.Parameters.Clear()
                objSqlCommand.Parameters.AddWithValue("@ShortCode", strString)
                strPlaceDesc = objSqlCommand.ExecuteScalar
            Case "SQLite"

                objSqlCommand2.CommandText = "SELECT Place_Description FROM ttec_singapore_place_code WHERE Inhouse_Short_Code = @ShortCode"
                objSqlCommand2.Parameters.Clear()
                objSqlCommand2.Parameters.AddWithValue("@ShortCode", strString)
                strPlaceDesc = objSqlCommand2.ExecuteScalar
        End Select

        ' The description is escaped when it is split into the name lines below.
        If Not strPlaceDesc Is Nothing Then
            strPlaceDesc = strPlaceDesc.Trim()
        Else
            strPlaceDesc = ""
        End If

        ' Both lookups are done, so the connection is closed here. The Finally block still
        ' disposes the commands and connections.
        Select Case strDBType
            Case "SQLEXPRESS"
                objSqlConn.Close()
            Case "SQLite"
                objSqlConn2.Close()
        End Select

        ' This is the same fallback as for the release name: with no name, the receipt place
        ' description is split instead.
        If Len(objCargo.ReceiptLocationNameAddress) > 0 Then
            strString = objCargo.ReceiptLocationNameAddress
        Else
            strString = strPlaceDesc
        End If

        Dim iLocCntr As Integer = 0
        If strString.Equals("") Then
            For iLocCntr = 1 To 8
                objStringBuilder.Append("<cbc:ReceiptLocationName" & iLocCntr & "></cbc:ReceiptLocationName" & iLocCntr & ">")
            Next
        Else
            Dim strSplitted() As String
            ' Runs of three or more whitespace characters, tabs and line breaks included, collapse
            ' to one space before splitting. This applies to receipt names only; the release name
            ' is split as is.
            strString = Regex.Replace(strString, "\s{3,}", " ") ' delete 3 or more spaces
            strSplitted = SplitBySize(strString, 32)
            For j = 0 To strSplitted.Length - 1
                If Not strSplitted(j) Is Nothing Then
                    iLocCntr += 1
                    Dim strTempNo As String = strSplitted(j)
                    strTempNo = strTempNo.Replace("&", "&amp;").Trim()
                    strTempNo = strTempNo.Replace("""", "&quot;")
                    strTempNo = strTempNo.Replace("'", "&apos;")
                    strTempNo = strTempNo.Replace("<", "&lt;")
                    strTempNo = strTempNo.Replace(">", "&gt;")
                    objStringBuilder.Append("<cbc:ReceiptLocationName" & iLocCntr & ">" & Trim(strTempNo) & "</cbc:ReceiptLocationName" & iLocCntr & ">")
                End If
            Next
            If iLocCntr < 8 Then
                For j = iLocCntr To 7
                    iLocCntr += 1
                    objStringBuilder.Append("<cbc:ReceiptLocationName" & iLocCntr & "></cbc:ReceiptLocationName" & iLocCntr & ">")
                Next
            End If
        End If

        strString = objCargo.StorageLocationCode.Replace("&", "&amp;").Trim()
        strString = strString.Replace("""", "&quot;")
        strString = strString.Replace("'", "&apos;")
        strString = strString.Replace("<", "&lt;")
        strString = strString.Replace(">", "&gt;")
        objStringBuilder.Append("<cbc:StorageLocationCode>" & strString & "</cbc:StorageLocationCode>")

        ' The element is always present, holding "true" or nothing, so false never appears as a
        ' word.
        If objCargo.SupplyIndicator = True Then
            objStringBuilder.Append("<cbc:SupplyIndicator>true</cbc:SupplyIndicator>")
        Else
            objStringBuilder.Append("<cbc:SupplyIndicator></cbc:SupplyIndicator>")
        End If

        ' Report dates are day/month/year with a two-digit day and month: day 5 and month 3 give
        ' 05/03/ followed by the year. MinDate means no date and gives an empty element.
        If objCargo.ExhibitionTemporaryImportPeriodStart <> CalnoRixConstant.MinDate Then
            objStringBuilder.Append("<cbc:ExhibitionTemporaryImportPeriodStart>" & Format(objCargo.ExhibitionTemporaryImportPeriodStart.Day, "00") & "/" & Format(objCargo.ExhibitionTemporaryImportPeriodStart.Month, "00") & "/" & objCargo.ExhibitionTemporaryImportPeriodStart.Year & "</cbc:ExhibitionTemporaryImportPeriodStart>")
        Else
            objStringBuilder.Append("<cbc:ExhibitionTemporaryImportPeriodStart></cbc:ExhibitionTemporaryImportPeriodStart>")
        End If

        If objCargo.ExhibitionTemporaryImportPeriod <> CalnoRixConstant.MinDate Then
            objStringBuilder.Append("<cbc:ExhibitionTemporaryImportPeriod>" & Format(objCargo.ExhibitionTemporaryImportPeriod.Day, "00") & "/" & Format(objCargo.ExhibitionTemporaryImportPeriod.Month, "00") & "/" & objCargo.ExhibitionTemporaryImportPeriod.Year & "</cbc:ExhibitionTemporaryImportPeriod>")
        Else
            objStringBuilder.Append("<cbc:ExhibitionTemporaryImportPeriod></cbc:ExhibitionTemporaryImportPeriod>")
        End If

        If objCargo.RemovalStartDate <> CalnoRixConstant.MinDate Then
            objStringBuilder.Append("<cbc:RemovalStartDate>" & Format(objCargo.RemovalStartDate.Day, "00") & "/" & Format(objCargo.RemovalStartDate.Month, "00") & "/" & objCargo.RemovalStartDate.Year & "</cbc:RemovalStartDate>")
        Else
            objStringBuilder.Append("<cbc:RemovalStartDate></cbc:RemovalStartDate>")
        End If

        ' Cargo is closed before the equipment elements, so the returned string is a fragment with
        ' Cargo and the TransportEquipment elements as siblings, not a single-rooted document.
        objStringBuilder.Append("</Cargo>")

        For Each objCargoTransportEquipment As CargoTransportEquipment In objCargoTransportEquipments
            objStringBuilder.Append("<cbc:TransportEquipment>")
            ' Sequence numbers are padded to at least two digits, so 3 becomes 03. Unlike
            ' WriteCargo, zero is written too.
            objStringBuilder.Append("<cbc:SequenceNumeric>" & Format(objCargoTransportEquipment.SequenceNumber, "00") & "</cbc:SequenceNumeric>")
            strString = objCargoTransportEquipment.EquipmentID.Replace("&", "&amp;")
            strString = strString.Replace("""", "&quot;")
            strString = strString.Replace("'", "&apos;")
            strString = strString.Replace("<", "&lt;")
            strString = strString.Replace(">", "&gt;")
            strString = strString.Trim
            objStringBuilder.Append("<cbc:EquipmentID>" & strString & "</cbc:EquipmentID>")
            ' A non-blank SizeTypeCode is used as stored. Otherwise TypeCode followed by SizeCode
            ' is used, the same pairing WriteCargo writes. The branches differ only in the
            ' ampersand escape; the other escapes run on either result.
            If Len(objCargoTransportEquipment.SizeTypeCode.Trim) > 0 Then
                strString = objCargoTransportEquipment.SizeTypeCode.Replace("&", "&amp;")
            Else
                strString = objCargoTransportEquipment.TypeCode & objCargoTransportEquipment.SizeCode
                strString = strString.Replace("&", "&amp;")
            End If
            strString = strString.Replace("""", "&quot;")
            strString = strString.Replace("'", "&apos;")
            strString = strString.Replace("<", "&lt;")
            strString = strString.Replace(">", "&gt;")
            objStringBuilder.Append("<cbc:SizeTypeCode>" & strString & "</cbc:SizeTypeCode>")

            ' The weight is written as is, including zero, with no escaping since it is numeric.
            objStringBuilder.Append("<cbc:EquipmentWeightMeasureNumeric>" & objCargoTransportEquipment.EquipmentWeightMeasureNumeric & "</cbc:EquipmentWeightMeasureNumeric>")

            strString = objCargoTransportEquipment.TransportEquipmentSealID.Replace("&", "&amp;")
            strString = strString.Replace("""", "&quot;")
            strString = strString.Replace("'", "&apos;")
            strString = strString.Replace("<", "&lt;")
            strString = strString.Replace(">", "&gt;")

            objStringBuilder.Append("<cbc:SealID>" & strString & "</cbc:SealID>")
            objStringBuilder.Append("</cbc:TransportEquipment>")
        Next
        ' With no equipment, one placeholder with sequence 0 and empty fields is written, so the
        ' report always holds at least one TransportEquipment.
        If objCargoTransportEquipments.Count < 1 Then
            objStringBuilder.Append("<cbc:TransportEquipment>")
            objStringBuilder.Append("<cbc:SequenceNumeric>0</cbc:SequenceNumeric>")
            objStringBuilder.Append("<cbc:EquipmentID></cbc:EquipmentID>")
            objStringBuilder.Append("<cbc:SizeTypeCode></cbc:SizeTypeCode>")
            objStringBuilder.Append("<cbc:EquipmentWeightMeasureNumeric></cbc:EquipmentWeightMeasureNumeric>")
            objStringBuilder.Append("<cbc:SealID></cbc:SealID>")
            objStringBuilder.Append("</cbc:TransportEquipment>")
        End If
        Finally
            ' Runs whether or not an exception was raised. Only the objects created for the
            ' selected database type are non-Nothing, so the checks skip the others.
            If objSqlCommand IsNot Nothing Then objSqlCommand.Dispose()
            If objSqlConn IsNot Nothing Then objSqlConn.Dispose()
            If objSqlCommand2 IsNot Nothing Then objSqlCommand2.Dispose()
            If objSqlConn2 IsNot Nothing Then objSqlConn2.Dispose()
        End Try

        Return objStringBuilder.ToString
    End Function
End Class
