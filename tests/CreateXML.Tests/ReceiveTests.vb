Imports TradEPermit.UC
Imports TradEConnectUC

''' <summary>
''' The receiving jobs: replies, fees, exchange rates and code tables written as TradeNet sends
''' them, saved by saveOutboundMessage and read back through the model classes.
''' </summary>
Public Class ReceiveTests
    ''' <summary>The reference of job 202403050001 of CR1, as a reply carries it.</summary>
    Private Const mstrUCR As String = "<cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20240305</cbc:Date><cbc:SequenceNumeric>1</cbc:SequenceNumeric></cac:UniqueReferenceNumber>"

    ''' <summary>
    ''' Stores the submitted TradeNet message of the type for job 202403050001 of CR1 and user U1 in
    ''' the database of the folder given, or in a new one, and returns the folder.
    ''' </summary>
    Private Shared Function prepare(ByVal strMessageType As String, Optional ByVal strFolder As String = "") As String
        ' An empty folder means the caller has no database yet, so a fresh one is created and its
        ' folder returned. Tests that loop over database types pass the folder they just created
        ' instead, so the message lands in that database.
        If strFolder = "" Then strFolder = TestDatabase.Create()
        ' Job 202403050001 of CR1 is the job that mstrUCR names: ID CR1, date 20240305 and
        ' sequence 1. Each reply built from that constant therefore points at the message stored
        ' here.
        Dim objMessage As New TradeNetMessage("202403050001", "CR1", "U1", strMessageType, False)
        ' A fixed submission time lets ApprovalIsSaved check that receiving a reply leaves it
        ' untouched.
        objMessage.DateSubmitted = New Date(2024, 3, 5, 9, 0, 0)
        ' The message starts as submitted (S). After a reply is saved the tests expect R, so any
        ' other status would hide whether the receipt changed it.
        objMessage.MessageStatus = "S"
        ' The message must be stored before the reply is received, because the reply is saved
        ' against this stored job, its type and its user.
        objMessage.Update()
        ' The folder is handed back so that receive writes recv.xml where saveOutboundMessage will
        ' read it.
        Return strFolder
    End Function

    ''' <summary>A TradenetResponse that declares the prefixes, around the OutboundMessage content.</summary>
    Private Shared Function response(ByVal strContent As String) As String
        ' The envelope declares every prefix the inserted content uses (cbc, cac, app, rej, err,
        ' fee, cux, com, ipt, out). The content is pasted in as raw text and would not parse with
        ' an undeclared prefix. RecipientID R1 is what ApprovalIsSaved later finds as the header's
        ' DeclarantID.
        Return "<TradenetResponse xmlns:cbc=""urn:cbc"" xmlns:cac=""urn:cac"" xmlns:app=""urn:app"" xmlns:rej=""urn:rej"" xmlns:err=""urn:err"" xmlns:fee=""urn:fee"" xmlns:cux=""urn:cux"" xmlns:com=""urn:com"" xmlns:ipt=""urn:ipt"" xmlns:out=""urn:out"">" &
            "<cbc:RecipientID>R1</cbc:RecipientID><OutboundMessage>" & strContent & "</OutboundMessage></TradenetResponse>"
    End Function

    ''' <summary>
    ''' Writes recv.xml with the response around the content and receives it as the user, adding
    ''' the captions of the message boxes it shows to the list when one is given.
    ''' </summary>
    Private Shared Function receive(ByVal strFolder As String, ByVal strContent As String, Optional ByVal strUserID As String = "U1", Optional ByVal lstCaptions As List(Of String) = Nothing) As TradeNetMessages
        ' The file name is joined to the folder string with no separator added, the same string
        ' that is passed to saveOutboundMessage on the next line.
        IO.File.WriteAllText(strFolder & "recv.xml", response(strContent))
        ' With no list from the caller, captions go into a throwaway list, so closingPrompts
        ' always has one to add to. The receipt is passed as a lambda so closingPrompts can start
        ' its timer before the receipt runs.
        Return closingPrompts(If(lstCaptions, New List(Of String)), Function() CreateXML.NewTradeNetResponseXML.saveOutboundMessage(strUserID, strFolder))
    End Function

    ''' <summary>
    ''' Runs the receipt while a timer closes each message box it shows, as a user would, and adds
    ''' their captions to the list.
    ''' </summary>
    Private Shared Function closingPrompts(ByVal lstCaptions As List(Of String), ByVal objReceipt As Func(Of TradeNetMessages)) As TradeNetMessages
        ' A Windows Forms timer raises Tick through the thread's message loop. Its ticks therefore
        ' run only while the receipt is pumping messages, such as while a modal form waits for the
        ' user. Every 100 ms it closes whatever is open. Disposing it at the end of the Using
        ' block stops it from closing later forms.
        Using objTimer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler objTimer.Tick, Sub()
                                          ' The open forms are copied to an array first. Closing a
                                          ' form removes it from OpenForms, and changing that
                                          ' collection while enumerating it would throw. With no
                                          ' form open, a tick does nothing.
                                          For Each objForm As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToArray()
                                              ' The caption is read before Close.
                                              ' CommonCodesAreStaged compares these captions, in
                                              ' order, with the one form it expects.
                                              lstCaptions.Add(objForm.Text)
                                              ' Every open form is closed, not only the ones the
                                              ' receipt showed.
                                              objForm.Close()
                                          Next
                                      End Sub
            ' The timer is started before the receipt runs, so forms shown at any point during it
            ' are closed.
            objTimer.Start()
            ' The result is returned from inside the Using block. The timer is disposed only after
            ' the receipt has finished.
            Return objReceipt()
        End Using
    End Function

    ''' <summary>The stored TradeNet message of the type for the job (202403050001 unless given).</summary>
    Private Shared Function stored(ByVal strMessageType As String, Optional ByVal strJobNumber As String = "202403050001") As TradeNetMessage
        ' The key matches the one prepare stores: CR1, user U1 and the job given, by default the
        ' one in mstrUCR.
        Dim objMessage As New TradeNetMessage(strJobNumber, "CR1", "U1", strMessageType, True)
        ' The return value of LoadRecord is not checked. If nothing loaded, it is the callers'
        ' assertions on status and dates that fail.
        objMessage.LoadRecord()
        Return objMessage
    End Function

    ''' <summary>
    ''' An approval received by another user, on each database type: saved for the user of the
    ''' job's message (looked up by type), its conditions with two texts each, the STATUS message
    ''' received and approved.
    ''' </summary>
    <Fact>
    Public Sub ApprovalIsSaved()
        ' The same approval scenario runs once per database type. Each pass creates its own
        ' database, so the passes share no rows.
        For Each strDatabaseType As String In New String() {"SQLite", "SQLEXPRESS"}
            Dim strFolder As String = TestDatabase.Create(strDatabaseType)
            Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
                ' The folder is passed so the STATUS message is stored in this pass's database
                ' rather than a new one.
                prepare("STATUS", strFolder)
                ' The reply is received as U0, while the prepared message belongs to U1. The load
                ' below under U1 shows that the user comes from the stored message of the reply's
                ' type (STATUS, from CommonAccessReference), not from the receiver. The two
                ' FreeText elements become the condition's two descriptions.
                Dim objSaved As TradeNetMessages = receive(strFolder, "<app:ApprovalMessage><cbc:MessageReference>M1</cbc:MessageReference>" & mstrUCR &
                    "<cbc:CommonAccessReference>STATUS</cbc:CommonAccessReference><cbc:StatusType>APR</cbc:StatusType><cbc:PermitNumber>P1</cbc:PermitNumber>" &
                    "<cac:ApprovalCondition><cbc:ConditionCode>C1</cbc:ConditionCode><cbc:FreeText>a</cbc:FreeText><cbc:FreeText>b</cbc:FreeText></cac:ApprovalCondition></app:ApprovalMessage>", "U0")

                ' One reply in the file gives exactly one saved message.
                Assert.Equal(1, objSaved.Count)
                Dim objApproval As New ApprovalMessage("202403050001", "CR1", "U1", "STATUS")
                ' The last argument, A, picks the approval of a STATUS job. RejectionIsSaved loads
                ' the same type with R, and the audit trail shows both letters after STATUS.
                objApproval.LoadRecord("202403050001", "CR1", "U1", "STATUS", "A")
                Assert.Equal("M1", objApproval.Header.MessageReference)
                ' DeclarantID comes from the envelope's RecipientID, R1, not from anything inside
                ' the approval element.
                Assert.Equal("R1", objApproval.Header.DeclarantID)
                Assert.Equal("P1", objApproval.StatusHeader.PermitNumber)
                ' ConditionCode and the two FreeText values, in document order, land in
                ' ConditionCode, MessageDescription1 and MessageDescription2: "C1 a b".
                Assert.Equal("C1 a b", objApproval.StatusMessages(0).ConditionCode & " " & objApproval.StatusMessages(0).MessageDescription1 & " " & objApproval.StatusMessages(0).MessageDescription2)
                Dim objMessage As TradeNetMessage = stored("STATUS")
                ' Joining the two fields checks both at once. The message status went from S to R,
                ' and the document status is A for the approval.
                Assert.Equal("RA", objMessage.MessageStatus & objMessage.DocumentStatus)
                ' Saving the reply must not overwrite the submission time set in prepare.
                Assert.Equal(New Date(2024, 3, 5, 9, 0, 0), objMessage.DateSubmitted)
            End Using
        Next
    End Sub

    ''' <summary>A rejection: its detail with its error sequence, the STATUS message received and rejected.</summary>
    <Fact>
    Public Sub RejectionIsSaved()
        ' No folder is given, so prepare creates the database itself.
        Dim strFolder As String = prepare("STATUS")
        receive(strFolder, "<rej:RejectionMessage>" & mstrUCR & "<cbc:CommonAccessReference>STATUS</cbc:CommonAccessReference><cbc:StatusType>REJ</cbc:StatusType>" &
            "<cac:RejectionDetail><cbc:ErrorID>R9</cbc:ErrorID><cbc:ErrorDescription>d1</cbc:ErrorDescription><cbc:ErrorSequenceNumeric>3</cbc:ErrorSequenceNumeric></cac:RejectionDetail></rej:RejectionMessage>")

        Dim objRejection As New RejectionMessage("202403050001", "CR1", "U1", "STATUS")
        ' R selects the rejection stored for this STATUS job.
        objRejection.LoadRecord("202403050001", "CR1", "U1", "STATUS", "R")
        Assert.Equal("REJ", objRejection.StatusHeader.StatusType)
        ' ErrorID R9, ErrorDescription d1 and ErrorSequenceNumeric 3 map to ErrorID,
        ' MessageDescription1 and ErrorSequence.
        Assert.Equal("R9 d1 3", objRejection.StatusMessage(0).ErrorID & " " & objRejection.StatusMessage(0).MessageDescription1 & " " & objRejection.StatusMessage(0).ErrorSequence)
        Dim objMessage As TradeNetMessage = stored("STATUS")
        ' The message status is R (received) and the document status is R (rejected), so the
        ' expected text is "RR".
        Assert.Equal("RR", objMessage.MessageStatus & objMessage.DocumentStatus)
    End Sub

    ''' <summary>An error reply: its detail with two traces numbered under it, the ERRORM message received.</summary>
    <Fact>
    Public Sub ErrorIsSaved()
        ' The error reply names ERRORM in CommonAccessReference, so the stored message must have
        ' that type.
        Dim strFolder As String = prepare("ERRORM")
        ' One ErrorDetail with two ErrorTrace elements. Each trace becomes its own detail row
        ' under the one status message.
        receive(strFolder, "<err:ErrorMessage>" & mstrUCR & "<cbc:CommonAccessReference>ERRORM</cbc:CommonAccessReference>" &
            "<cac:ErrorDetail><cbc:ErrorCode>E1</cbc:ErrorCode><cbc:ErrorDescription>bad</cbc:ErrorDescription><cbc:ErrorTrace>T1</cbc:ErrorTrace><cbc:ErrorTrace>T2</cbc:ErrorTrace></cac:ErrorDetail></err:ErrorMessage>")

        Dim objError As New ErrorMessage("202403050001", "CR1", "U1", "ERRORM")
        objError.LoadRecord("202403050001", "CR1", "U1", "ERRORM")
        Assert.Equal("E1 bad", objError.StatusMessage(0).ErrorID & " " & objError.StatusMessage(0).MessageDescription1)
        ' The traces are not flat fields of the status message; they are kept in the nested
        ' StatusMessageDetails collection.
        Dim objDetails As StatusMessageDetails = objError.StatusMessage(0).StatusMessageDetails
        ' Both trace rows carry ErrorID 1, the number of their parent detail, not its code E1.
        ' They are numbered 1 and 2 in document order, which gives "1/1 T1, 1/2 T2".
        Assert.Equal("1/1 T1, 1/2 T2", objDetails(0).ErrorID & "/" & objDetails(0).SequenceNumber & " " & objDetails(0).ErrorTrace & ", " & objDetails(1).ErrorID & "/" & objDetails(1).SequenceNumber & " " & objDetails(1).ErrorTrace)
        ' Only the message status is checked here. An error reply sets it to R like the others.
        Assert.Equal("R", stored("ERRORM").MessageStatus)
    End Sub

    ''' <summary>
    ''' A fee notification, on each database type: its permit (its approval time unset), licence
    ''' and fee, the FEEMSG message received.
    ''' </summary>
    <Fact>
    Public Sub FeeIsSaved()
        For Each strDatabaseType As String In New String() {"SQLite", "SQLEXPRESS"}
            Dim strFolder As String = TestDatabase.Create(strDatabaseType)
            Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
                prepare("FEEMSG", strFolder)
                ' IssueDateTime is read as yyyyMMddHHmm, so 202403041230 becomes 4 March 2024
                ' 12:30. The currencyID attribute of FeeAmount supplies the currency code. FeeDate
                ' 20150307 is a plain date.
                receive(strFolder, "<fee:FeeMessage>" & mstrUCR & "<cbc:IssueDateTime>202403041230</cbc:IssueDateTime><cbc:PermitNumber>P1</cbc:PermitNumber>" &
                    "<cac:Licence><cbc:ReferenceID>L1</cbc:ReferenceID></cac:Licence><cac:FeeDetail><cbc:FeeAmount currencyID=""SGD"">0.5</cbc:FeeAmount>" &
                    "<cbc:FeeDate>20150307</cbc:FeeDate><cac:FeeRemarks><cbc:FreeText>r1</cbc:FreeText></cac:FeeRemarks></cac:FeeDetail></fee:FeeMessage>")

                Dim objFee As New FeeMessage
                ' A fee is loaded by job, CR number and user only, without a message type.
                objFee.LoadRecord("202403050001", "CR1", "U1")
                Assert.Equal("P1", objFee.Permit.PermitNumber)
                ' The issue time is stored as the permit's CAApprovalDateTime.
                Assert.Equal(New Date(2024, 3, 4, 12, 30, 0), objFee.Permit.CAApprovalDateTime)
                ' The permit's approval time is not set by a fee message and stays at
                ' Date.MinValue.
                Assert.Equal(Date.MinValue, objFee.Permit.PermitApprovalDateTime)
                ' Licence ReferenceID L1 becomes the licence's IDNumber.
                Assert.Equal("L1", objFee.Licence(0).IDNumber)
                ' The currency comes from the attribute (SGD), and the first remark FreeText
                ' becomes FeeRemarks1.
                Assert.Equal("0.5 SGD r1", objFee.FeeMessageDetail.FeeAmount & " " & objFee.FeeMessageDetail.FeeCurrencyCode & " " & objFee.FeeMessageDetail.FeeRemarks1)
                Assert.Equal(New Date(2015, 3, 7), objFee.FeeMessageDetail.FeeDate)
                Assert.Equal("R", stored("FEEMSG").MessageStatus)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Exchange rates: a rate per 100 units saved per unit for the period, beside the fixed SGD
    ''' rate; received again, the rates are replaced, not added.
    ''' </summary>
    <Fact>
    Public Sub ExchangeRatesAreSaved()
        ' No message is prepared, because an exchange-rate message is received without any
        ' submitted job.
        Dim strFolder As String = TestDatabase.Create()
        ' JPY is quoted as 0.9 per RateUnit of 100.
        Dim strRates As String = "<cux:CustomsExchangeRate><cac:EffectivePeriod><cbc:StartDate>20240301</cbc:StartDate><cbc:EndDate>20240331</cbc:EndDate></cac:EffectivePeriod>" &
            "<cac:ExchangeRate><cbc:CurrencyCode>JPY</cbc:CurrencyCode><cbc:CurrencyExchangeRate>0.9</cbc:CurrencyExchangeRate><cbc:RateUnit>100</cbc:RateUnit></cac:ExchangeRate></cux:CustomsExchangeRate>"
        receive(strFolder, strRates)
        ' The same rates are received a second time, and the first message saved is of type
        ' CUSEXR.
        Assert.Equal("CUSEXR", receive(strFolder, strRates)(0).MessageType)

        ' The expected order, JPY before SGD, is alphabetical by the column named here.
        Dim objRates As List(Of CurrencyExchangeRate) = DataAccess.LoadAll(Of CurrencyExchangeRate)("ttec_currency_exchange_rate", "Currency_Code")
        ' After two receipts there are still only two rows, one JPY and one SGD. The second
        ' receipt replaced the JPY rate instead of adding another.
        Assert.Equal(2, objRates.Count)
        ' The rate is divided by its unit: 0.9 / 100 = 0.009 per yen. SGD is kept at a fixed 1
        ' beside it.
        Assert.Equal("JPY 0.009 SGD 1", objRates(0).CurrencyCode & " " & objRates(0).CurrencyExchangeRate & " " & objRates(1).CurrencyCode & " " & objRates(1).CurrencyExchangeRate)
        ' Start date 20240301 is stored one second after midnight, 00:00:01.
        Assert.Equal(New Date(2024, 3, 1, 0, 0, 1), objRates(0).IssueDate)
        ' End date 20240331 is stored as the last second of that day, 23:59:59.
        Assert.Equal(New Date(2024, 3, 31, 23, 59, 59), objRates(0).EndDate)
    End Sub

    ''' <summary>
    ''' The replies' audit trail entries are stored under the company's CR number: an approval, a
    ''' rejection, an error, a fee, exchange rates and code tables received for CR1.
    ''' </summary>
    <Fact>
    Public Sub RepliesAuditedUnderTheCompany()
        Dim strFolder As String = TestDatabase.Create()
        ' Six TradenetResponse envelopes go into one recv.xml. Replacing ">1<" touches only
        ' SequenceNumeric, since ">CR1<" and ">20240305<" do not match. That gives jobs
        ' 202403050002 to 202403050004. No message is prepared for any of them.
        IO.File.WriteAllText(strFolder & "recv.xml", response("<app:ApprovalMessage>" & mstrUCR & "<cbc:CommonAccessReference>STATUS</cbc:CommonAccessReference></app:ApprovalMessage>") &
            response("<rej:RejectionMessage>" & mstrUCR.Replace(">1<", ">2<") & "<cbc:CommonAccessReference>STATUS</cbc:CommonAccessReference></rej:RejectionMessage>") &
            response("<err:ErrorMessage>" & mstrUCR.Replace(">1<", ">3<") & "<cbc:CommonAccessReference>ERRORM</cbc:CommonAccessReference></err:ErrorMessage>") &
            response("<fee:FeeMessage>" & mstrUCR.Replace(">1<", ">4<") & "<cbc:PermitNumber>P4</cbc:PermitNumber></fee:FeeMessage>") &
            response("<cux:CustomsExchangeRate><cac:EffectivePeriod><cbc:StartDate>20240301</cbc:StartDate><cbc:EndDate>20240331</cbc:EndDate></cac:EffectivePeriod></cux:CustomsExchangeRate>") &
            response(commonCode("<cbc:CustomsCommonCodeTableName>CTYCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "ZZ", "ZEDLAND"))))
        ' The CR number CR1 is passed as a third argument, and the audit trail is queried under
        ' it.
        closingPrompts(New List(Of String), Function() CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder, "CR1"))

        Dim lstActions As New List(Of String)
        ' CR1 is passed as a query parameter rather than pasted into the SQL text.
        For Each rowEntry As DataRow In DataAccess.Query("SELECT Action FROM ttec_audit_trail WHERE CR_Number = @CR_Number", "CR_Number", "CR1").Rows
            lstActions.Add(rowEntry("Action").ToString())
        Next
        ' Each job's reply is logged with its job and type, and STATUS carries A for the approval
        ' or R for the rejection. Exchange rates and code tables have no job number. The exact
        ' spacing of each entry differs and is pinned here.
        Assert.Equal(New String() {"Receive Document References : 202403050001/STATUSA", "Receive Document References : 202403050002/STATUSR", "Receive Document References : 202403050003/ERRORM",
            "Receive Document References : 202403050004/FEEMSG", "Receive Document References :CUSEXR", "Receive Document References : CUSCOM"}, lstActions.ToArray())
    End Sub

    ''' <summary>The code-table message of the records given (table name, then records).</summary>
    Private Shared Function commonCode(ByVal strRecords As String) As String
        ' MessageReference CC1 becomes the saved message's job number, and ReleaseNumber R2 is
        ' staged beside each record. The table name and records are inserted inside
        ' CustomsCommonCodeInformation.
        Return "<com:CustomsCommonCode><cbc:MessageReference>CC1</cbc:MessageReference><cbc:ReleaseNumber>R2</cbc:ReleaseNumber><cbc:ReleaseDate>20240301</cbc:ReleaseDate>" &
            "<cac:CustomsCommonCodeInformation>" & strRecords & "</cac:CustomsCommonCodeInformation></com:CustomsCommonCode>"
    End Function

    ''' <summary>A record of the operation, code and description, in effect from 1 March 2024 to 2099.</summary>
    Private Shared Function record(ByVal strOperation As String, ByVal strCode As String, ByVal strDescription As String, Optional ByVal strMore As String = "") As String
        ' OperationCode ADD, UPD or DEL decides how the row is applied. strMore goes between the
        ' description and the dates, for Field or extra Code elements. Dates are yyyyMMddHHmmss,
        ' so 20240301000000 is midnight on 1 March 2024. ">2024" matches only EffectiveDate, which
        ' CusComAddUpdateAndDeleteRows uses to move a row into 2099.
        Return "<cac:Record OperationCode=""" & strOperation & """><cbc:ReferenceID>1</cbc:ReferenceID><cbc:Code>" & strCode & "</cbc:Code>" &
            "<cac:Description><cbc:FreeText>" & strDescription & "</cbc:FreeText></cac:Description>" & strMore & "<cbc:EffectiveDate>20240301000000</cbc:EffectiveDate><cbc:ExpiryDate>20991231000000</cbc:ExpiryDate></cac:Record>"
    End Function

    ''' <summary>
    ''' Common codes: the message's header saved and its country staged with the release.
    ''' </summary>
    <Fact>
    Public Sub CommonCodesAreStaged()
        Dim strFolder As String = TestDatabase.Create()
        Dim lstPrompts As New List(Of String)
        ' The list is passed so the captions of the forms shown during the receipt can be checked.
        receive(strFolder, commonCode("<cbc:CustomsCommonCodeTableName>CTYCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "ZZ", "ZEDLAND")), "U1", lstPrompts)
        ' Exactly one form was shown, captioned "CUSCOM Updates".
        Assert.Equal(New String() {"CUSCOM Updates"}, lstPrompts.ToArray())

        Dim objHeader As CustomsCommonCodes = DataAccess.LoadAll(Of CustomsCommonCodes)("ttec_customs_common_codes", "Message_Reference")(0)
        ' The header keeps the message reference, the release and the table name.
        Assert.Equal("CC1 R2 CTYCODE", objHeader.MessageReference & " " & objHeader.ReleaseNumber & " " & objHeader.CustomsCommonCodeTableName)
        ' Received through saveOutboundMessage, the country is only staged in the temp table, not
        ' applied to the master table.
        Dim dtStaged As DataTable = DataAccess.Query("SELECT * FROM ttec_country_code_temp")
        ' Each staged row keeps its operation and release number, which the later apply step can
        ' use.
        Assert.Equal("ZZ ZEDLAND ADD R2", dtStaged.Rows(0)("Country_Code").ToString() & " " & dtStaged.Rows(0)("Country_Name").ToString() & " " & dtStaged.Rows(0)("OperationCode").ToString() & " " & dtStaged.Rows(0)("ReleaseNumber").ToString())
        ' EffectiveDate 20240301000000 is read as midnight, 1 March 2024.
        Assert.Equal(New Date(2024, 3, 1), CDate(dtStaged.Rows(0)("EffectiveDate")))
    End Sub

    ''' <summary>
    ''' Writes a file of the code-table message of the records given, receives it with
    ''' saveCUSCOMOutboundMessage, called without a list of its own, then applies the staged rows
    ''' in effect; returns the messages it saved.
    ''' </summary>
    Private Shared Function receiveCusCom(ByVal strFolder As String, ByVal strRecords As String) As TradeNetMessages
        ' A separate cuscom.xml is written, and its full path is passed explicitly to the
        ' receiving method.
        IO.File.WriteAllText(strFolder & "cuscom.xml", response(commonCode(strRecords)))
        ' This path stages the records and then applies the ones already in effect, unlike the
        ' plain receive used in CommonCodesAreStaged.
        Return closingPrompts(New List(Of String), Function() CreateXML.NewTradeNetResponseXML.saveCUSCOMOutboundMessage("U1", strFolder, strFolder & "cuscom.xml", "CR1"))
    End Function

    ''' <summary>
    ''' A code-table message of each table is staged, then applied to the master tables, and its
    ''' staging rows are gone; the product's new unit is added to the units.
    ''' </summary>
    <Fact>
    Public Sub CusComIsStagedAndApplied()
        ' Only SQLEXPRESS is used for these apply tests.
        Dim strFolder As String = TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            ' One message carries six tables, each name followed by its records. CHSCODE adds a
            ' UOM field. CPCCODE adds a second Code, CP1, paired with AP1. CPDCODE adds HS, CTL
            ' (IM), CD and UOM fields.
            Dim objMessages As TradeNetMessages = receiveCusCom(strFolder, "<cbc:CustomsCommonCodeTableName>CTYCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "ZZ", "ZEDLAND") &
                "<cbc:CustomsCommonCodeTableName>PRTCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "ZZABC", "ABC PORT") &
                "<cbc:CustomsCommonCodeTableName>LOCCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "L1", "JURONG") &
                "<cbc:CustomsCommonCodeTableName>CHSCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "01011000", "HORSES", "<cbc:Field ID=""UOM"">NMB</cbc:Field>") &
                "<cbc:CustomsCommonCodeTableName>CPCCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "AP1", "PROCEDURE", "<cbc:Code>CP1</cbc:Code>") &
                "<cbc:CustomsCommonCodeTableName>CPDCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "PC1", "PRODUCT", "<cbc:Field ID=""HS"">01011000</cbc:Field><cbc:Field ID=""CTL"">IM</cbc:Field><cbc:Field ID=""CD"">SFA</cbc:Field><cbc:Field ID=""UOM"">KGM</cbc:Field>"))

            ' The first saved message is a CUSCOM whose job number is the MessageReference CC1.
            Assert.Equal("CUSCOM CC1", objMessages(0).MessageType & " " & objMessages(0).JobNumber)
            Assert.Equal("ZEDLAND", New TradEConnectDC.CountryDC().LoadRecord("ZZ").CountryName)
            Assert.Equal("ABC PORT", New TradEConnectDC.InternationalPortDC().LoadRecord("ZZABC").PortName)
            Assert.Equal("JURONG", New TradEConnectDC.SingaporePlaceDC().LoadRecordByShCd("L1").PlaceDescription)
            ' The HS code's UOM field NMB is saved as HSUOM beside its description.
            Assert.Equal("HORSES NMB", New TradEConnectDC.HarmoniseSystemCodeDC().LoadRecordByShCd("01011000").Description1 & " " & New TradEConnectDC.HarmoniseSystemCodeDC().LoadRecordByShCd("01011000").HSUOM)
            ' The procedure record is found by both codes, AP1 and the extra CP1.
            Assert.Equal("PROCEDURE", New TradEConnectDC.CustomsProcedureCodeLinkHSDC().LoadRecordCusCom("AP1", "CP1").Description)
            Dim objLink As TradEConnectShared.Structures.structCASCProductLinkHS = New TradEConnectDC.CASCProductLinkHSDC().LoadRecord("01011000", "PC1")
            ' CTL IM sets the import indicator and not the export one. CD gives the control
            ' department SFA, and the UOM field gives KGM.
            Assert.Equal("PRODUCT True False SFA KGM", objLink.Description1 & " " & objLink.ImportIndicator & " " & objLink.ExportIndicator & " " & objLink.ImportControlDepartement & " " & objLink.CASCProductUOM)
            ' The product's unit KGM must now exist as a unit of measurement.
            Dim objUnit As New UnitOfMeasurement("KGM")
            objUnit.LoadRecord()
            Assert.Equal("KGM", objUnit.UOMCode)
            ' Every staging table named here must be empty once its rows are applied.
            For Each strTable As String In New String() {"country_code", "international_port_code", "singapore_place_code", "harmonise_system_code", "customs_procedure_code_link_hs", "casc_product_code_link_hs"}
                Assert.Equal(0, DataAccess.Query("SELECT * FROM ttec_" & strTable & "_temp").Rows.Count)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Applied code-table rows: ADD adds a country, UPD changes its name, DEL removes it; an ADD of
    ''' a country already there changes nothing and stays staged, as does a row not yet in effect.
    ''' </summary>
    <Fact>
    Public Sub CusComAddUpdateAndDeleteRows()
        Dim strFolder As String = TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            ' The first message adds three countries, all in effect from 1 March 2024.
            receiveCusCom(strFolder, "<cbc:CustomsCommonCodeTableName>CTYCODE</cbc:CustomsCommonCodeTableName>" & record("ADD", "ZZ", "ZEDLAND") & record("ADD", "YY", "WYLAND") & record("ADD", "WW", "DOUBLEU"))
            ' The second message renames ZZ, deletes YY, adds WW again with another name, and adds
            ' VV effective only from 1 March 2099.
            receiveCusCom(strFolder, "<cbc:CustomsCommonCodeTableName>CTYCODE</cbc:CustomsCommonCodeTableName>" & record("UPD", "ZZ", "ZED") & record("DEL", "YY", "") & record("ADD", "WW", "OTHER") & record("ADD", "VV", "LATER").Replace(">2024", ">2099"))

            Dim objCountries As New TradEConnectDC.CountryDC
            ' UPD replaces the name: ZED.
            Assert.Equal("ZED", objCountries.LoadRecord("ZZ").CountryName)
            ' A deleted code loads with no CountryCode.
            Assert.Null(objCountries.LoadRecord("YY").CountryCode)
            ' An ADD of an existing code keeps the old name DOUBLEU.
            Assert.Equal("DOUBLEU", objCountries.LoadRecord("WW").CountryName)
            ' A row not yet in effect is not applied.
            Assert.Null(objCountries.LoadRecord("VV").CountryCode)
            Dim dtStaged As DataTable = DataAccess.Query("SELECT * FROM ttec_country_code_temp ORDER BY Country_Code")
            ' Only the two rows not applied remain staged. The applied ones, from both messages,
            ' are gone.
            Assert.Equal(2, dtStaged.Rows.Count)
            ' ORDER BY puts VV before WW.
            Assert.Equal("VV LATER, WW OTHER", dtStaged.Rows(0)("Country_Code").ToString() & " " & dtStaged.Rows(0)("Country_Name").ToString() & ", " & dtStaged.Rows(1)("Country_Code").ToString() & " " & dtStaged.Rows(1)("Country_Name").ToString())
        End Using
    End Sub

    ''' <summary>
    ''' The archive round trip: an inward payment permit, an approval, an error reply, a fee, a
    ''' rejection and an outward update permit with two outward transports, an exporter's two name
    ''' lines, an item certificate's line, refund reasons and summary totals without a unit
    ''' (jobs 1 to 6 of 5 March 2024), both permits' items with a CASC product, received,
    ''' archived by WriteNewTradeNetArchieve one file a job, and the files read back
    ''' by saveArchiveOutboundMessage into an empty database, dates and times kept.
    ''' </summary>
    <Fact>
    Public Sub ArchiveIsReadBack()
        Dim strFolder As String = TestDatabase.Create()
        ' Six replies in one file, jobs 1 to 6 by the sequence replacement. Both permits' items
        ' carry the CASC product element, checked after restore.
        IO.File.WriteAllText(strFolder & "recv.xml", response("<ipt:InPaymentPermit><ipt:Declaration><ipt:Header><cbc:CommonAccessReference>IPTPMT</cbc:CommonAccessReference>" & mstrUCR &
            "</ipt:Header><ipt:Party><cac:ImporterParty><cac:PartyName><cbc:Name>IMPORTER</cbc:Name></cac:PartyName></cac:ImporterParty></ipt:Party>" &
            "<ipt:Item><cbc:ItemHarmonizedSystemCode>84713000</cbc:ItemHarmonizedSystemCode><cac:TransactionValue><cac:OptionalItemCharge><cbc:Amount currencyID=""SGD"">2.5</cbc:Amount></cac:OptionalItemCharge></cac:TransactionValue>" &
            "<cac:Tariff><cbc:PreferentialCode>PC1</cbc:PreferentialCode></cac:Tariff>" & PermitResponseTests.CASCProductElement & "</ipt:Item></ipt:Declaration>" &
            "<cac:Permit><cbc:PermitNumber>PN1</cbc:PermitNumber></cac:Permit></ipt:InPaymentPermit>") &
            response("<app:ApprovalMessage>" & mstrUCR.Replace(">1<", ">2<") & "<cbc:CommonAccessReference>STATUS</cbc:CommonAccessReference><cbc:StatusType>APR</cbc:StatusType><cbc:PermitNumber>P2</cbc:PermitNumber>" &
            "<cac:ApprovalCondition><cbc:ConditionCode>C1</cbc:ConditionCode><cbc:FreeText>a</cbc:FreeText></cac:ApprovalCondition></app:ApprovalMessage>") &
            response("<err:ErrorMessage>" & mstrUCR.Replace(">1<", ">3<") & "<cbc:CommonAccessReference>ERRORM</cbc:CommonAccessReference>" &
            "<cac:ErrorDetail><cbc:ErrorCode>E1</cbc:ErrorCode><cbc:ErrorDescription>bad</cbc:ErrorDescription><cbc:ErrorTrace>T1</cbc:ErrorTrace></cac:ErrorDetail></err:ErrorMessage>") &
            response("<fee:FeeMessage>" & mstrUCR.Replace(">1<", ">4<") & "<cbc:IssueDateTime>202403041230</cbc:IssueDateTime><cbc:PermitNumber>P4</cbc:PermitNumber>" &
            "<cac:FeeDetail><cbc:FeeAmount currencyID=""SGD"">0.5</cbc:FeeAmount><cbc:FeeDate>20150307</cbc:FeeDate></cac:FeeDetail></fee:FeeMessage>") &
            response("<rej:RejectionMessage>" & mstrUCR.Replace(">1<", ">5<") & "<cbc:CommonAccessReference>STATUS</cbc:CommonAccessReference><cbc:StatusType>REJ</cbc:StatusType>" &
            "<cac:RejectionDetail><cbc:ErrorID>R9</cbc:ErrorID><cbc:ErrorDescription>d1</cbc:ErrorDescription></cac:RejectionDetail></rej:RejectionMessage>") &
            response(PermitResponseTests.PermitMessage("out", "OutwardUpdatePermit", "OUTUPT", 6, "PN6", "<out:Transport><cac:OutwardTransport><cbc:DischargePort>P1</cbc:DischargePort></cac:OutwardTransport>" &
            "<cac:OutwardTransport><cbc:DischargePort>P2</cbc:DischargePort></cac:OutwardTransport></out:Transport><out:Item><cac:ItemCertificate><cac:ItemCertificateDescription><cbc:Line>LINE ONE</cbc:Line></cac:ItemCertificateDescription></cac:ItemCertificate>" & PermitResponseTests.CASCProductElement & "</out:Item>" &
            "<out:Summary><cbc:TotalOuterPack>4</cbc:TotalOuterPack><cbc:TotalGrossWeight>2.5</cbc:TotalGrossWeight></out:Summary>").
            Replace("</cbc:UpdateIndicatorCode>", "</cbc:UpdateIndicatorCode>" & PermitResponseTests.RefundElement).
            Replace("<cac:ImporterParty>", PermitResponseTests.TwoNameParty("ExporterParty") & "<cac:ImporterParty>")))
        ' Called directly rather than through closingPrompts, so no forms are closed here.
        Dim objReceived As TradeNetMessages = CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)
        ' Each of the six replies is saved as one message.
        Assert.Equal(6, objReceived.Count)
        ' An afternoon time, which a 12-hour clock would not keep.
        For Each objMessage As TradeNetMessage In objReceived
            ' The same received time is stored on every message before archiving, so the archive
            ' carries it.
            objMessage.DateReceived = New Date(2024, 3, 5, 17, 4, 0)
            objMessage.Update()
        Next
        ' Archive files are written under strFolder & "archive", one per job. An unattached
        ' progress bar is passed to the writer.
        CreateXML.NewTradeNetArchieveXML.WriteNewTradeNetArchieve("1.0", "S1", "R1", 1, objReceived, strFolder & "archive", "C1", New Windows.Forms.ToolStripProgressBar)

        ' A new empty database replaces the one the replies were saved in. Everything asserted
        ' afterwards can come only from the archive files.
        TestDatabase.Create()
        Dim objRestored As New List(Of String)
        For Each strFile As String In IO.Directory.GetFiles(strFolder & "archive")
            ' CR1 and U1 are given explicitly, because the new database holds no submitted
            ' messages to take them from.
            For Each objMessage As TradeNetMessage In CreateXML.NewTradeNetResponseXML.saveArchiveOutboundMessage("CR1", "U1", strFile)
                objRestored.Add(objMessage.JobNumber & " " & objMessage.MessageType)
            Next
        Next
        ' Directory.GetFiles does not promise an order, so the restored list is sorted before
        ' comparing.
        objRestored.Sort()
        Assert.Equal(New String() {"202403050001 IPTPMT", "202403050002 STATUS", "202403050003 ERRORM", "202403050004 FEEMSG", "202403050005 STATUS", "202403050006 OUTUPT"}, objRestored.ToArray())
        Dim objPermit As New InPaymentPermit("202403050001", "CR1", "U1", "IPTPMT")
        objPermit.LoadRecord("202403050001", "CR1", "U1", "IPTPMT")
        ' Importer name, permit number and received status R were all restored from the archive.
        Assert.Equal("PN1 IMPORTER R", objPermit.HeaderPermitNumber & " " & objPermit.HeaderImporterName & " " & objPermit.TradeNetMessageStatus)
        Assert.Equal("PC1 2.5", objPermit.InPayment.Items(0).PreferentialCode & " " & objPermit.InPayment.Items(0).OptionalItemChargeAmount)
        Assert.Equal("K1 K2 K3 FOR RESEARCH USE|", PermitResponseTests.StoredCASCAdditionals("202403050001"))
        Dim objApproval As New ApprovalMessage("202403050002", "CR1", "U1", "STATUS")
        objApproval.LoadRecord("202403050002", "CR1", "U1", "STATUS", "A")
        ' The approval's permit number P2 and its only FreeText, a, survived the round trip.
        Assert.Equal("P2 a", objApproval.StatusHeader.PermitNumber & " " & objApproval.StatusMessages(0).MessageDescription1)
        Dim objError As New ErrorMessage("202403050003", "CR1", "U1", "ERRORM")
        objError.LoadRecord("202403050003", "CR1", "U1", "ERRORM")
        ' The error trace T1 is restored under its detail.
        Assert.Equal("E1 bad T1", objError.StatusMessage(0).ErrorID & " " & objError.StatusMessage(0).MessageDescription1 & " " & objError.StatusMessage(0).StatusMessageDetails(0).ErrorTrace)
        ' The afternoon time 17:04 came back from the archive unchanged, for the error job and the
        ' permit alike.
        Assert.Equal(New Date(2024, 3, 5, 17, 4, 0), stored("ERRORM", "202403050003").DateReceived)
        Assert.Equal(New Date(2024, 3, 5, 17, 4, 0), stored("IPTPMT").DateReceived)
        Dim objFee As New FeeMessage
        objFee.LoadRecord("202403050004", "CR1", "U1")
        Assert.Equal("P4 0.5 SGD", objFee.Permit.PermitNumber & " " & objFee.FeeMessageDetail.FeeAmount & " " & objFee.FeeMessageDetail.FeeCurrencyCode)
        ' The fee date 20150307 is restored as 7 March 2015.
        Assert.Equal(New Date(2015, 3, 7), objFee.FeeMessageDetail.FeeDate)
        Dim objRejection As New RejectionMessage("202403050005", "CR1", "U1", "STATUS")
        objRejection.LoadRecord("202403050005", "CR1", "U1", "STATUS", "R")
        ' StatusType REJ and the rejection detail are restored under letter R.
        Assert.Equal("REJ R9 d1", objRejection.StatusHeader.StatusType & " " & objRejection.StatusMessage(0).ErrorID & " " & objRejection.StatusMessage(0).MessageDescription1)
        Dim objOutward As New OutwardUpdatePermit("202403050006", "CR1", "U1")
        objOutward.LoadRecord("202403050006", "CR1", "U1")
        Assert.Equal("LINE ONE", objOutward.Outward.Items(0).ItemCertificate.ItemDescriptions(0).Description1)
        ' Both outward transports are restored, in their order P1 then P2.
        Assert.Equal("P1 P2", objOutward.Outward.Transports(0).DischargePort & " " & objOutward.Outward.Transports(1).DischargePort)
        ' Summary totals without a unit still restore their values, 4 and 2.5.
        Assert.Equal("4 2.5", objOutward.Outward.Summary.TotalOuterPackValue & " " & objOutward.Outward.Summary.TotalGrossWeightValue)
        Assert.Equal("EXPORT CO PTE LTD|", PermitResponseTests.StoredParties("EX"))
        ' The refund reason code and its two reasons are restored from the update permit.
        Assert.Equal("RC1|WHY ONE|WHY TWO", objOutward.UpdateOutward.Refund.ReasonCode & "|" & objOutward.UpdateOutward.Refund.Reason1 & "|" & objOutward.UpdateOutward.Refund.Reason2)
        Assert.Equal("K1 K2 K3 FOR RESEARCH USE|", PermitResponseTests.StoredCASCAdditionals("202403050006"))
    End Sub
End Class
