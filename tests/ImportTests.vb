Imports System.IO
Imports Xunit
Imports Mellaria.SAF.SAFBookImpExpNET
Imports Mellaria.SAF.SAFPluginNET

Public Class ImportTests

    ''' <summary>
    ''' The header uses D_Account before D_GRCompany and has no C_GRCompany column, so the tests
    ''' here depend on columns being matched by header name, not by position.
    ''' </summary>
    Private Const Header As String = "DealDate;SourceDocNo;Currency;Description;Amount;AmountBase;AmountRef;Quantity;Article;D_Account;C_Account;D_GRCompany"

    Private Shared Function Import(ByVal Host As TestHost, ByVal File As String, ByVal Callback As RecordingCallback) As Object
        Dim handler As ISAFImportExportNET = CType(New DefaultPlugin, ISAFPluginNET).CreatePlugin("BookImp")
        handler.Callback = Callback
        ' The import result is handed back, but none of the tests check it.
        Return handler.ImportData(Host.Connect, File)
    End Function

    <Fact>
    Public Sub AdjacentRowsWithOneKeyMakeOneDocument()
        Using host As New TestHost
            Dim callback As New RecordingCallback
            ' The first two lines share date and number D1, so they form one document with two
            ' rows. A blank currency gives currency 1 and USD gives 2. A blank article or company
            ' stays NULL.
            Import(host, host.WriteFile("book.txt", Header,
                "2026-01-15;D1;;""Paper"";10.5;10.5;10.5;2;A1;1000;2000;C1",
                "2026-01-15;D1;;""Paper"";4;4;4;1;;1000;2000;",
                "2026-01-16;D2;USD;""Ink"";7.25;7;7;1;A2;2000;1000;"), callback)

            Assert.Equal({"Import finished"}, callback.Prompts)
            ' Doc type 2, series 3, employee 7 and user 1 do not come from the file but are filled
            ' in for every document.
            Assert.Equal({"1|D1|01/15/2026 00:00:00|Paper|1|2|3|7|1", "2|D2|01/16/2026 00:00:00|Ink|2|2|3|7|1"},
                         host.Rows("SELECT ID, SourceDocNo, DealDate, Description, IDGRCurrency, IDGRDocType, IDGRDocSeries, IDEREmployee, IDSAFUser FROM BDBookingO ORDER BY ID"))
            ' Article A1 becomes 21, A2 becomes 22, accounts 1000 and 2000 become 11 and 12, and
            ' company C1 becomes 31.
            Assert.Equal({"1|10.5|2|21|11|12|31", "1|4|1||11|12|", "2|7.25|1|22|12|11|"},
                         host.Rows("SELECT IDBDBookingO, Amount, Quantity, IDGRArticle, IDD_Account, IDC_Account, IDD_GRCompany FROM BDBookingORow ORDER BY ID"))
        End Using
    End Sub

    <Fact>
    Public Sub AFirstFieldThatIsADateReadsColumnsByPosition()
        Using host As New TestHost
            ' With no header, the columns follow the export's order: Article, D_GRCompany,
            ' C_GRCompany, D_Account, C_Account. The second line stops after Quantity.
            Import(host, host.WriteFile("old.txt", "2026-02-01;O1;EUR;""Old"";5;5;5;1;A1;C1;;1000;2000", "2026-02-01;O1;EUR;""Old"";3;3;3;1"), New RecordingCallback)

            ' In this format the date is stored as DocDate, and both O1 lines make a single
            ' document.
            Assert.Equal({"O1|02/01/2026 00:00:00|Old|1"}, host.Rows("SELECT SourceDocNo, DocDate, Description, IDGRCurrency FROM BDBookingO"))
            ' The missing trailing columns of the second line give NULL article, accounts and
            ' company.
            Assert.Equal({"5|21|11|12|31", "3||||"}, host.Rows("SELECT Amount, IDGRArticle, IDD_Account, IDC_Account, IDD_GRCompany FROM BDBookingORow ORDER BY ID"))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownCodeWritesNothingAndAppendsItsMessage()
        Using host As New TestHost
            Dim file As String = host.WriteFile("book.txt", Header,
                "2026-01-15;D1;EUR;""Paper"";10;10;10;1;A1;1000;2000;",
                "2026-01-15;D2;EUR;""Ink"";10;10;10;1;A1;9999;2000;")
            ' An existing book.err must be appended to, not overwritten.
            host.WriteFile("book.err", "earlier run")

            Import(host, file, Nothing)

            ' D1 is valid, but the unknown account on D2 rejects the whole file, so not even D1 is
            ' saved.
            Assert.Empty(host.Rows("SELECT ID FROM BDBookingO"))
            Assert.Empty(host.Rows("SELECT ID FROM BDBookingORow"))
            Dim log As String = IO.File.ReadAllText(Path.Combine(host.Folder, "book.err"))
            Assert.StartsWith("earlier run", log)
            ' The expected message contains two spaces before BRAccount.
            Assert.Contains("Can not add! Missing  BRAccount: 9999", log)
            Assert.Contains("Doc no: D2", log)
        End Using
    End Sub

    <Fact>
    Public Sub AnOldFormatRowThatDoesNotParseIsLoggedAndNothingIsWritten()
        Using host As New TestHost
            Import(host, host.WriteFile("old.txt", "2026-02-01;O1;EUR;""Old"";5;5;5;1", "2026-02-30;O2;EUR;""Bad"";3;3;3;1"), Nothing)

            Assert.Empty(host.Rows("SELECT ID FROM BDBookingO"))
            ' 2026-02-30 is not a real date; the log quotes the whole raw line, and the valid
            ' first line is not saved either.
            Assert.Contains("Data import error: 2026-02-30;O2;EUR;""Bad"";3;3;3;1", IO.File.ReadAllText(Path.Combine(host.Folder, "old.err")))
        End Using
    End Sub

    <Fact>
    Public Sub ASecondImportOnTheSameHandlerSavesAfterAFailedOne()
        Using host As New TestHost
            Dim handler As ISAFImportExportNET = CType(New DefaultPlugin, ISAFPluginNET).CreatePlugin("BookImp")
            ' The first file fails on account 9999; the same handler then imports a valid file.
            handler.ImportData(host.Connect, host.WriteFile("bad.txt", Header, "2026-01-15;D1;EUR;""Paper"";10;10;10;1;A1;9999;2000;"))
            handler.ImportData(host.Connect, host.WriteFile("good.txt", Header, "2026-01-15;D1;EUR;""Paper"";10;10;10;1;A1;1000;2000;"))

            ' ID 1 shows that the failed run left no document behind and did not block the second
            ' run's save.
            Assert.Equal({"1|D1"}, host.Rows("SELECT ID, SourceDocNo FROM BDBookingO"))
            Assert.Equal({"1"}, host.Rows("SELECT IDBDBookingO FROM BDBookingORow"))
        End Using
    End Sub

    <Fact>
    Public Sub AMissingDocumentTypeStopsBeforeAnyRow()
        Using host As New TestHost(WithDocType:=False)
            Dim callback As New RecordingCallback
            Import(host, host.WriteFile("book.txt", Header, "2026-01-15;D1;EUR;""Paper"";10;10;10;1;A1;1000;2000;"), callback)

            Assert.Empty(host.Rows("SELECT ID FROM BDBookingO"))
            ' Trim allows surrounding whitespace in the prompt; the test still requires exactly
            ' one prompt.
            Assert.Equal("BDBookingO - Err_DocTypeMissing", callback.Prompts.Single().Trim())
        End Using
    End Sub

    <Fact>
    Public Sub AFirstLineThatIsNeitherHeaderNorDateGivesTheFormatMessage()
        Using host As New TestHost
            Dim callback As New RecordingCallback
            ' "Date" is neither a known header nor a date, so the file is rejected as a whole.
            Import(host, host.WriteFile("book.txt", "Date;Number", "2026-01-15;D1"), callback)

            Assert.Equal({"Import table in wrong format"}, callback.Prompts)
            Assert.Empty(host.Rows("SELECT ID FROM BDBookingO"))
            ' A format rejection goes only to the callback and creates no .err file.
            Assert.False(IO.File.Exists(Path.Combine(host.Folder, "book.err")))
        End Using
    End Sub

End Class
