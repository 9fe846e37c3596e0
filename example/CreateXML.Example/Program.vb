Imports Microsoft.Win32
Imports TradEPermit.UC

''' <summary>
''' Shows the library at work: makes a database, stores one declaration, writes its TradeNet file,
''' then reads a TradeNet response holding its permit back into the database.
''' </summary>
Module Program
    Sub Main()
        ' The folder path keeps a trailing separator, so the file names used further down, such as
        ' "send.xml" and "recv.xml", can be joined to it by plain concatenation.
        Dim strFolder As String = Path.Combine(Windows.Forms.Application.StartupPath, "data") & Path.DirectorySeparatorChar
        ' Deleting the folder with everything in it removes the database file and the XML files of
        ' any earlier run, so each run starts from an empty folder and a new database.
        If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
        Directory.CreateDirectory(strFolder)

        ' The settings: a SQLite database in the data folder.
        Using objKey As RegistryKey = Registry.CurrentUser.CreateSubKey(CalnoRix.Utilities.CalnoRixRegReader.KeyName)
            ' These values must be written before the first getConnString call, which reads them
            ' back. With DatabaseType SQLite and no DatabaseName value, the connection string
            ' becomes "Data Source=" plus the data folder plus "CreateXML.db", unless a
            ' DatabaseExtPath value is also set.
            objKey.SetValue("DatabaseType", "SQLite")
            objKey.SetValue("DatabaseDirectory", strFolder)
            objKey.SetValue("XMLDirectory", Path.Combine(Windows.Forms.Application.StartupPath, "XML"))
        End Using

        ' 1. The database, made from the schema script.
        Using objConnection As New System.Data.SQLite.SQLiteConnection(CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLite", ""))
            ' The SQLite provider creates the database file on Open when it does not exist yet, so
            ' the freshly emptied folder needs no file beforehand.
            objConnection.Open()
            ' The whole schema script runs as a single command, so every statement in
            ' CreateXML.sql must be valid SQLite.
            Using objCommand As New System.Data.SQLite.SQLiteCommand(File.ReadAllText(Path.Combine(Windows.Forms.Application.StartupPath, "Database", "CreateXML.sql")), objConnection)
                objCommand.ExecuteNonQuery()
            End Using
        End Using
        Console.WriteLine("1. Database made: " & CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLite", ""))

        ' 2. One inward payment declaration of job 202412150001, stored with plain SQL.
        Dim strJobNumber As String = "202412150001"
        ' Execute takes the SQL text and then pairs of parameter name and value, here the one pair
        ' that binds @Job. The header stores UCRID CR1, date 20241215 and sequence 1, and the
        ' response written below repeats these values in its UniqueReferenceNumber.
        DataAccess.Execute("INSERT INTO ttec_ted_header (Job_Number, CR_Number, User_ID, Message_Type, Message_Reference, UCRID, UCR_Date, UCR_Sequence, Declaration_Type) " &
            "VALUES (@Job, 'CR1', 'U1', 'IPTDEC', 'REF1', 'CR1', '20241215', '1', 'GPS')", "Job", strJobNumber)
        DataAccess.Execute("INSERT INTO ttec_ted_party (Job_Number, CR_Number, User_ID, Type, Name_1, Party_CR_Number) VALUES (@Job, 'CR1', 'U1', 'IM', 'EXAMPLE IMPORTS PTE LTD', 'CR1')", "Job", strJobNumber)
        DataAccess.Execute("INSERT INTO ttec_ted_tradenet_message (Job_Number, CR_Number, User_ID, Message_Type, Message_Status) VALUES (@Job, 'CR1', 'U1', 'IPTDEC', 'S')", "Job", strJobNumber)
        Console.WriteLine("2. Declaration stored: job " & strJobNumber & ", IPTDEC")

        ' 3. Its TradeNet file, send.xml.
        Dim objMessages As New TradeNetMessages("", "", False)
        objMessages.Add(New TradeNetMessage(strJobNumber, "CR1", "U1", "IPTDEC", True))
        ' The folder is passed without its trailing separator, while the read just below looks for
        ' send.xml in the folder with the separator.
        CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetDeclaration("1.0", "SENDER1", "RECIPIENT1", 1, objMessages, strFolder.TrimEnd(Path.DirectorySeparatorChar), "CONTENT1")
        Console.WriteLine("3. Written " & strFolder & "send.xml:")
        Console.WriteLine(File.ReadAllText(strFolder & "send.xml"))

        ' 4. TradeNet's response, recv.xml, holding the permit of that declaration.
        File.WriteAllText(strFolder & "recv.xml", "<TradenetResponse xmlns:cbc=""urn:cbc"" xmlns:cac=""urn:cac"" xmlns:ipt=""urn:ipt""><cbc:RecipientID>RECIPIENT1</cbc:RecipientID>" &
            "<OutboundMessage><ipt:InPaymentPermit><ipt:Declaration><ipt:Header><cbc:CommonAccessReference>IPTPMT</cbc:CommonAccessReference>" &
            "<cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20241215</cbc:Date><cbc:SequenceNumeric>1</cbc:SequenceNumeric></cac:UniqueReferenceNumber></ipt:Header>" &
            "<ipt:Party><cac:ImporterParty><cac:PartyName><cbc:Name>EXAMPLE IMPORTS PTE LTD</cbc:Name></cac:PartyName></cac:ImporterParty></ipt:Party></ipt:Declaration>" &
            "<cac:Permit><cbc:PermitNumber>AB12345678C</cbc:PermitNumber></cac:Permit></ipt:InPaymentPermit></OutboundMessage></TradenetResponse>")
        ' saveOutboundMessage is given user ID U1 and the folder that holds recv.xml. The loop
        ' below reloads each message it returns from the database, so what is printed is what was
        ' stored, not what was parsed.
        Dim objSaved As TradeNetMessages = CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)
        Console.WriteLine("4. Read recv.xml: " & objSaved.Count & " message(s) saved")
        For Each objMessage As TradeNetMessage In objSaved
            ' The permit is built first and then filled by LoadRecord. HeaderPermitNumber and
            ' HeaderImporterName are read only after that call, so they come from the stored
            ' record.
            Dim objPermit As New InPaymentPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID)
            objPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID)
            Console.WriteLine("   " & objMessage.MessageType & " for job " & objMessage.JobNumber & ": permit " & objPermit.HeaderPermitNumber & ", importer " & objPermit.HeaderImporterName)
        Next
    End Sub
End Module
