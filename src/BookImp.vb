' Imports a semicolon-separated text file of bookings into the SAF system as documents of the
' BDBookingO type, with one document row per data line. ImportData reads the whole file and picks
' one of two layouts: a header row that starts with DealDate, or a layout with no header where
' columns are read by position. It then runs the lines in two passes. In the first pass, with
' g_LogOnly set, codes are only resolved to IDs; only if no line failed does a second pass create
' document headers and insert rows. CheckRowData parses the current line in mFileRow into the
' module fields, and SaveRecord turns those fields into IDs through the code caches or
' GetRegisterID and writes the data. Option Compare Text makes every string =, <> and Like in this
' file ignore letter case, including the header test, the result strings and the document key
' compare.
Option Compare Text
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.VB6Helper
Imports Mellaria.SAF.SAFPluginNET

''' <summary>
''' The instance keeps state between calls: the code-to-ID dictionaries are created once in the
''' constructor and never cleared in this class, so IDs found in one ImportData call are reused by
''' later calls on the same instance.
''' </summary>
Public Class BookImp
    Implements ISAFImportExportNET
    '
    '
    Private mCallback As ISAFCallback
    ''' <summary>
    ''' Parameter set handed to the host through Properties; the constructor fills it with the
    ''' NeedLicense entry.
    ''' </summary>
    Private mProperties As SAFParamsTypeLib.ISAFParams
    ''' <summary>
    ''' Stored at the start of each ImportData call; CheckRowData, SaveRecord and GetRegisterID use
    ''' it for lookups, SQL and translations, so they can only run after ImportData has set it.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Header record of the document that rows are currently added to. SaveRecord opens a new one
    ''' when the document key changes and runs AfterUpdate on the previous one; ImportData runs
    ''' AfterUpdate on the last one, and any SaveRecord failure sets it to Nothing.
    ''' </summary>
    Private mBooking As ISAFObject
    ''' <summary>
    ''' This is the key of the open document: doc date, deal date, source doc no, currency and
    ''' description joined together. Adjacent rows with the same key go into one document; rows with
    ''' the same key that are not adjacent start separate documents. ImportData resets it.
    ''' </summary>
    Private mLastDocStr As String
    '
    Private mDocDate As Date
    ''' <summary>
    ''' Taken from the DealDate column, or from the first column in the positional layout;
    ''' CheckRowData gives mDocDate the same value in both layouts, so the two dates in a document
    ''' key are equal.
    ''' </summary>
    Private mDealDate As Date
    Private mSourceDocNo As String
    Private mCurrency As String
    Private mDescription As String
    ''' <summary>
    ''' The three amounts and mQuantity are filled by implicit conversion from text under On Error
    ''' Resume Next, so a cell that does not convert, or a missing column, leaves the zero set by
    ''' CheckRowData and the line is still imported.
    ''' </summary>
    Private mAmount As Decimal
    Private mAmountBase As Decimal
    Private mAmountRef As Decimal
    Private mQuantity As Double
    Private mArticle As String
    Private mD_Company As String
    Private mC_Company As String
    Private mD_Account As String
    Private mC_Account As String
    Private mWorker As String
    Private mGBRegister1 As String
    Private mGBRegister2 As String
    Private mGBRegister3 As String
    Private mGBRegister4 As String
    Private mGBRegister5 As String
    Private mD_GARegister1 As String
    Private mD_GARegister2 As String
    Private mD_GARegister3 As String
    Private mD_GARegister4 As String
    Private mD_GARegister5 As String
    Private mC_GARegister1 As String
    Private mC_GARegister2 As String
    Private mC_GARegister3 As String
    Private mC_GARegister4 As String
    Private mC_GARegister5 As String
    Private mD_Project As String
    Private mC_Project As String
    Private mD_Department As String
    Private mC_Department As String
    Private mD_Store As String
    Private mC_Store As String
    ''' <summary>
    ''' Cells of the first line of the file; ImportData uses the first cell to choose the layout
    ''' and, in the header layout, every cell as a column name.
    ''' </summary>
    Private mFieldRow() As String
    ''' <summary>
    ''' Maps each header name to its column index, ignoring case; for example a header of
    ''' DealDate;SourceDocNo;Currency maps DealDate to 0, SourceDocNo to 1 and Currency to 2. It is
    ''' built only in the header layout.
    ''' </summary>
    Private mFields As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Name of the document object. SaveRecord also builds the row table name by adding Row to it,
    ''' and the link column by putting ID in front of it.
    ''' </summary>
    Private mDocName As String
    ''' <summary>
    ''' Read from the user options together with mDocSeriesID. A value of zero means the option is
    ''' not set, and ImportData stops before parsing any line.
    ''' </summary>
    Private mDocTypeID As Integer
    Private mDocSeriesID As Integer
    ''' <summary>
    ''' Set when any line fails in either pass. The second pass starts only if it is still False
    ''' after the first, and inside the second pass it keeps SaveRecord from being called for any
    ''' later line.
    ''' </summary>
    Private g_Error As Boolean
    ''' <summary>
    ''' True during the first pass, where SaveRecord only resolves codes and checks that they exist;
    ''' False during the second pass, where it also creates headers and inserts rows.
    ''' </summary>
    Private g_LogOnly As Boolean
    ' ******************
    Private mFirstRow As Boolean

    ''' <summary>
    ''' Current line, trimmed. ImportData sets it before each CheckRowData call, and CheckRowData
    ''' treats an empty value as a line to skip.
    ''' </summary>
    Private mFileRow As String
    '
    Dim gCompanyIDColl As Dictionary(Of String, Integer)
    Dim gEmployeeIDColl As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Currency code to ID, filled by SaveRecord after a successful lookup in either pass.
    ''' </summary>
    Dim gCurIDColl As Dictionary(Of String, Integer)
    Dim gArticleIDColl As Dictionary(Of String, Integer)
    Dim gDepartmentIDColl As Dictionary(Of String, Integer)
    Dim gProjectIDColl As Dictionary(Of String, Integer)
    Dim gWorkerIDColl As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Shared by debit and credit accounts, so a code first resolved on one side is found in the
    ''' cache for the other side.
    ''' </summary>
    Dim gAccountIDColl As Dictionary(Of String, Integer)
    Dim gStoreIDColl As Dictionary(Of String, Integer)
    ''' <summary>
    ''' The five gKontoReg dictionaries cache the GARegister1 to GARegister5 codes; each is shared
    ''' by the debit and credit columns of that register.
    ''' </summary>
    Dim gKontoReg1IDColl As Dictionary(Of String, Integer)
    Dim gKontoReg2IDColl As Dictionary(Of String, Integer)
    Dim gKontoReg3IDColl As Dictionary(Of String, Integer)
    Dim gKontoReg4IDColl As Dictionary(Of String, Integer)
    Dim gKontoReg5IDColl As Dictionary(Of String, Integer)
    ''' <summary>
    ''' The five gKorrespReg dictionaries cache the GBRegister1 to GBRegister5 codes, which have no
    ''' debit or credit side.
    ''' </summary>
    Dim gKorrespReg1IDColl As Dictionary(Of String, Integer)
    Dim gKorrespReg2IDColl As Dictionary(Of String, Integer)
    Dim gKorrespReg3IDColl As Dictionary(Of String, Integer)
    Dim gKorrespReg4IDColl As Dictionary(Of String, Integer)
    Dim gKorrespReg5IDColl As Dictionary(Of String, Integer)
    ''' <summary>
    ''' True when the first cell of the file is a date: the file then has no header, every line is
    ''' data, and columns are read by position. False when the first cell is DealDate and columns
    ''' are found by name through mFields.
    ''' </summary>
    Dim mOld As Boolean
    '
#Region " SAF Interfaces "
    ''' <summary>
    ''' Set by the host. ImportData sends progress notices and messages through it and skips the
    ''' progress and result calls when it is Nothing.
    ''' </summary>
    Public WriteOnly Property Callback() As SAFTypeLibNET.ISAFCallback Implements SAFPluginNET.ISAFImportExportNET.Callback
        Set(ByVal Value As SAFTypeLibNET.ISAFCallback)
            mCallback = Value
        End Set
    End Property


    ''' <summary>
    ''' Returned to the host as the file mask; the text comes from SStr for the strFileMask entry.
    ''' </summary>
    Public ReadOnly Property ImportFileMask() As String Implements SAFPluginNET.ISAFImportExportNET.ImportFileMask
        Get
            ImportFileMask = SStr(safStrings.strFileMask, "", "")
        End Get
    End Property
    '
    Public Property Properties() As SAFParamsTypeLib.ISAFParams Implements SAFPluginNET.ISAFImportExportNET.Properties
        Get
            Properties = mProperties
        End Get
        Set(ByVal Value As SAFParamsTypeLib.ISAFParams)
            mProperties = Value
        End Set
    End Property
    '
#End Region
    '
    '
    Private Sub Class_Initialize()
        ' The parameter set is created before the caches, and Properties returns this same object
        ' until the host assigns another.
        mProperties = CreateParams()
        ' Stores sSAFLicInternal under NeedLicense in the parameter set exposed by Properties.
        ParamsValue(mProperties, "NeedLicense") = SAFServerAttributeEnum.sSAFLicInternal
        '
        gCompanyIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' OrdinalIgnoreCase makes codes that differ only in letter case share one cached ID, so
        ' acc1 finds the entry stored for ACC1.
        gEmployeeIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gCurIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gArticleIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gDepartmentIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gAccountIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKontoReg1IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKontoReg2IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKontoReg3IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKontoReg4IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKontoReg5IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKorrespReg1IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKorrespReg2IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKorrespReg3IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKorrespReg4IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gKorrespReg5IDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gStoreIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gWorkerIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        gProjectIDColl = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Builds the parameter set and the empty caches; because the caches are created only here,
    ''' they last as long as the instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()
        mProperties = Nothing
    End Sub
    '
    ' ********************************************************
    Public Function ImportData(ByVal SAFConnect As ISAFConnect, ByVal FileName As String) As Object Implements SAFPluginNET.ISAFImportExportNET.ImportData
        ' ********************************************************
        Dim retVal As Boolean
        ' Highest index after splitting the file. A file of three lines ending in CR LF splits
        ' into four items, the last one empty, so i is 3.
        Dim i As Integer
        ' The reader uses a byte order mark when the file has one and otherwise the system default
        ' code page. The whole file is read at once and split on CR LF only, so a file with bare
        ' LF line ends arrives as a single line. No error handler is active yet, so a missing file
        ' raises to the caller.
        Dim infile As System.IO.StreamReader
        ' The error file is the input name with its last three characters replaced by err, so
        ' book.csv becomes book.err. It is opened for appending, so each run adds a block headed
        ' by the current date and time.
        Dim ErrFile As System.IO.StreamWriter
        ' One item per line of the file; item 0 is the header in the header layout and ordinary
        ' data in the positional layout.
        Dim sectionStrings() As String
        ' Holds the result of CheckRowData and then of SaveRecord. That result is IgnoreRow,
        ' IncorrectBooking, an empty string for a parsed line, OK! for a saved line, or an error
        ' message. In ErrHandler it is reused for Err.Description.
        Dim strBuffer As String
        ' Text for the error file and the message box: the missing doc type or series message, or,
        ' at the end, the collected row errors.
        Dim ErrText As String
        ' Whole file text, kept only long enough to be split into lines.
        Dim FileText As String
        ' Holds one entry per failed row: the message padded with spaces to column 40, then the
        ' doc no and date. A 12-character message gets 28 spaces; one of 40 characters or more
        ' gets a single space. A row that CheckRowData marks "IncorrectBooking" adds the data
        ' error message with the row's text.
        Dim ErrLines As String
        '

        ErrText = ""
        ' Before any line is parsed, the progress display is set up, the connection is stored and
        ' checked, and the doc type and series are read from the user options for BDBookingO. A
        ' missing connection returns Nothing; a missing type or series jumps to ErrHandler, which
        ' writes ErrText to the error file and shows it. Progress is then reset to i + 2 steps:
        ' one move right away, and up to one per line in the second pass.
        ErrLines = ""
        '
        '2
        If Not mCallback Is Nothing Then
            '3
            mCallback.Notify(124, enuSAFNotifies.sSAFInit, "", 12)
            '4
            mCallback.Notify(124, enuSAFNotifies.sSAFMove, "", Nothing)
        End If
        '5
        mSAFConnect = SAFConnect
        '6
        If mSAFConnect Is Nothing Then
            '7
            ImportData = Nothing
            '8
            Exit Function
        End If
        '9
        infile = New System.IO.StreamReader(FileName, System.Text.Encoding.Default, True)
        '10
        FileText = infile.ReadToEnd
        '11
        infile.Close()
        '12
        sectionStrings = Split(FileText, vbCrLf)
        '13
        i = UBound(sectionStrings)
        '14
        
        mDocName = "BDBookingO"
        '
        '15
        mDocTypeID = mSAFConnect.GetUserOption(mSAFConnect.UserID, mDocName, "GRDocType", 0, False)
        '16
        mDocSeriesID = mSAFConnect.GetUserOption(mSAFConnect.UserID, mDocName, "GRDocSeries", 0, False)
        '
        '17
        If mDocTypeID = 0 Then
            '18
            ErrText = mSAFConnect.Parent.Translate(mDocName, SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) _
                & " - " _
                & mSAFConnect.Parent.Translate("Err_DocTypeMissing", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond)
            '19
            GoTo ErrHandler
        ElseIf mDocSeriesID = 0 Then
            '20
            ErrText = mSAFConnect.Parent.Translate(mDocName, SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) _
            & " - " _
            & mSAFConnect.Parent.Translate("Err_DocSeriesMissing", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond)
            '24
            GoTo ErrHandler
            '25
        End If
        '27
        If Not mCallback Is Nothing Then
            '28
            mCallback.Notify(124, enuSAFNotifies.sSAFInit, "", i + 2)
            '29
            mCallback.Notify(124, enuSAFNotifies.sSAFMove, "", Nothing)
        End If
        '30
        g_LogOnly = True
        ' Pass one sends every line through CheckRowData and, for parsed lines, SaveRecord with
        ' g_LogOnly set, so codes are only looked up and nothing is written; each failure adds to
        ' ErrLines. Pass two repeats the loop with g_LogOnly cleared and runs only when pass one
        ' found no error. So nothing is written when any line fails validation, but nothing here
        ' undoes documents already written if a write fails or the user cancels during pass two.
        g_Error = False
        ' Pass one never sets the key, so it is still empty when pass two starts and the first
        ' saved line opens a new document; a key left from an earlier call does not carry over.
        mLastDocStr = ""
        '31
        mFieldRow = Split(Trim(sectionStrings(0)), ";")
        '
        '32
        If mFieldRow(0) = "DealDate" Then
            '33
            mOld = False
            '34
        ElseIf IsDate(mFieldRow(0)) Then
            '35
            mOld = True
            '36
        Else
            '37
            mCallback.MsgBox(1, SStr(safStrings.str_ErrInvalidTableFormat), SAFMsgBoxStyle.mSAFExclamation, "", "", 0)
            '38
            GoTo ProcExit
            '39
        End If
        '40
        If Not mOld Then
            '41
            mFields = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            '42
            On Error GoTo ErrHandler
            ' Reached only in the header layout, where the first cell equals DealDate in any
            ' letter case; a first cell that is neither DealDate nor a date ends the import with
            ' False after an invalid-format message. A repeated header name makes Add throw, and
            ' the handler set above sends it to ErrHandler, so the import stops with the error
            ' written and shown. This handler stays active for the rest of ImportData.
            For J As Integer = 0 To UBound(mFieldRow)
                '43
                mFields.Add(mFieldRow(J), J)
                '44
            Next
        End If
        '45
        For J As Integer = 0 To i
            '46
            If J = 0 Then
                '47
                mFirstRow = True
                '48
            Else
                '49
                mFirstRow = False
                '50
            End If
            '51
            mFileRow = Trim(sectionStrings(J))
            '52
            If J = i And mFileRow = "" Then
                ' An empty last item, as after a final CR LF, ends pass one; empty lines elsewhere
                ' come back from CheckRowData as IgnoreRow. Pass two skips an empty last item
                ' without leaving the loop, so the AfterUpdate call for the last open document,
                ' made when J equals i, still runs.
                Exit For
            End If
            '53
            strBuffer = CheckRowData()
            '54
            If strBuffer = "IncorrectBooking" Then
                '55
                g_Error = True
                ' CheckRowData returns IncorrectBooking only for positional lines it cannot read,
                ' and the entry then carries the whole line instead of the doc no and date. Other
                ' results go to SaveRecord, and anything but OK! is logged in the padded form
                ' described above ErrLines. In pass two, IncorrectBooking sets g_Error without a
                ' log entry, and each later line is not saved, so its empty result is logged as an
                ' entry holding only the doc no and date.
                ErrLines = If(Trim(ErrLines) = "", "", ErrLines + vbCrLf) + SStr(safStrings.str_ErrDataError) + mFileRow
                '56
            ElseIf strBuffer = "IgnoreRow" Then
                '57
                '58
            Else
                '59
                If strBuffer = "" Then
                    '60
                    strBuffer = SaveRecord()
                    '61
                End If
                '62
                If strBuffer <> "OK!" Then
                    '63
                    g_Error = True
                    '64
                    ErrLines = If(Trim(ErrLines) = "", "", ErrLines + vbCrLf) _
                        + strBuffer _
                        + Space(40 - If(Len(strBuffer) < 40, Len(strBuffer), 39)) _
                        + " Doc no: " + mSourceDocNo _
                        + "   Date: " + CStr(mDocDate)
                    '65
                End If
                '66
            End If
            '67
        Next
        '68
        g_LogOnly = False
        '69
        If Not g_Error Then
            '70
            ' *** First row contains field names
            For J As Integer = 0 To i
                '71
                If J = 0 Then
                    '72
                    mFirstRow = True
                    '73
                Else
                    '74
                    mFirstRow = False
                    '75
                End If
                '76
                mFileRow = Trim(sectionStrings(J))
                '77
                If J = i And mFileRow = "" Then
                Else
                    '78
                    strBuffer = CheckRowData()
                    '79
                    If strBuffer = "IncorrectBooking" Then
                        '80
                        g_Error = True
                        '81
                    ElseIf strBuffer = "IgnoreRow" Then
                        '82
                    Else
                        '83
                        If strBuffer = "" And Not g_Error Then
                            '84
                            strBuffer = SaveRecord()
                            '85
                        End If
                        '86
                        If strBuffer <> "OK!" Then
                            '87
                            g_Error = True
                            '88
                            ErrLines = If(Trim(ErrLines) = "", "", ErrLines + vbCrLf) _
                                + strBuffer _
                                + Space(40 - If(Len(strBuffer) < 40, Len(strBuffer), 39)) _
                                + " Doc no: " + mSourceDocNo _
                                + "   Date: " + CStr(mDocDate)
                            '89
                        End If
                        '90
                    End If
                    '91
                    If Not mCallback Is Nothing Then
                        '92
                        If Not mCallback.Notify(124, enuSAFNotifies.sSAFMove, "", Nothing) Then
                            '93
                            GoTo ProcExit
                            '94
                        End If
                        '95
                    End If
                    '96
                End If
                '97
                If J = i And Not mBooking Is Nothing Then
                    '98
                    If Not mBooking.EOF And Not mBooking.BOF Then
                        '99
                        Dim itp As SAFParamsTypeLib.ISAFParams
                        '100
                        itp = mSAFConnect.Parent.newISAFParams
                        '101
                        ParamsValue(itp, "ID", "1") = mBooking.Field("ID")
                        '102
                        mBooking.Execute("AfterUpdate", itp, 0)
                        '103
                        itp = Nothing
                        '104
                        mBooking = Nothing
                        '105
                    End If
                    '106
                End If
                '107
            Next
            '108
        End If
        '109
        retVal = True
        '110
        ErrText = ErrLines
        '111
ProcEnd:
        '112
        If Trim(ErrLines) = "" Then
            '113
            If Not mCallback Is Nothing Then
                '114
                mCallback.Notify(124, enuSAFNotifies.sSAFText, " ", Nothing)
                '115
                mCallback.MsgBox(124, SStr(safStrings.str_ImpOK), SAFMsgBoxStyle.mSAFInformation, "", "", 0)
                '116
            End If
            '117
        Else
            '118
            ErrFile = New System.IO.StreamWriter(Left(FileName, Len(FileName) - 3) + "err", True)
            '119
            ErrFile.WriteLine("****** Errors " + CStr(Today) + " " + CStr(TimeOfDay) + " ******" + vbCrLf + ErrText + vbCrLf + Err.Description)
            '120
            ErrFile.Close()
            '121
            If Not mCallback Is Nothing Then
                '122
                mCallback.Notify(124, enuSAFNotifies.sSAFText, " ", Nothing)
                '124
                mCallback.Notify(124, enuSAFNotifies.sSAFShowHTML, "", Nothing)
                '125
                Dim frmImpMessages As New SAFCompNET.frmImpMessagesBase
                ' The dialog lists the same ErrLines that went to the error file. It appears only
                ' when a callback is set, and because it is modal, ImportData returns only after
                ' the user closes it.
                frmImpMessages.Messages = ErrLines
                frmImpMessages.ShowDialog()
                frmImpMessages.Dispose()
                frmImpMessages = Nothing
                '126
            End If
            '127
        End If
        '128
        ErrText = ""
        '129
ErrHandler:
        ' Reached by GoTo from the doc type and series checks, by any runtime error after the
        ' header map is built, and by falling through from the normal end, where ErrText has just
        ' been cleared; in that last case the block below adds a second entry only when
        ' Err.Description is not empty. On Error Resume Next keeps a failure to write the error
        ' file or show the message from re-entering this handler.
        strBuffer = Err.Description
        '130
        On Error Resume Next
        '
        ' 131
        If ErrText <> "" Or strBuffer <> "" Then
            '132
            ErrFile = New System.IO.StreamWriter(Left(FileName, Len(FileName) - 3) + "err", True)
            '133
            ErrFile.WriteLine("****** Errors " + CStr(Today) + " " + CStr(TimeOfDay) + " ******" + vbCrLf + ErrText + vbCrLf + strBuffer)
            '134
            ErrFile.Close()
            '135
            If Not mCallback Is Nothing Then
                '136
                mCallback.Notify(124, enuSAFNotifies.sSAFText, " ", Nothing)
                '137
                mCallback.MsgBox(124, ErrText + vbCrLf + strBuffer, SAFMsgBoxStyle.mSAFExclamation, "", "", 0)
                '138
            End If
            '139
        End If
' Every path except the early exit for a missing connection ends here, including a cancel: when
' the progress callback returns False during pass two, control jumps here and skips the summary,
' the error file and the final AfterUpdate.
ProcExit:
        ' True once the passes have finished, even when row errors were logged; False after an
        ' invalid layout, a missing doc type or series, a cancel, or a runtime error raised before
        ' the passes finished.
        ImportData = retVal
        ' Resets the error state left by ErrHandler before returning to the host.
        Err.Clear()

    End Function
    '
    ' *******************************************************
    Private Function CheckRowData() As String
        ' *******************************************************
        Dim sectionStrings() As String
        ' Used only to test whether DealDate is a number. Such a cell is read as an OLE Automation
        ' date, where 0 gives the same value as the reset date below, 1 the following day, and 1.5
        ' noon of that day.
        Dim dealDateNumber As Double
        '
        '3
        CheckRowData = ""
        '5
        mWorker = ""
        '6
        mD_Project = ""
        '7
        mC_Project = ""
        '8
        mDocDate = #12/30/1899#
        '9
        mDealDate = #12/30/1899#
        '10
        mD_Account = ""
        '11
        mC_Account = ""
        '12
        mSourceDocNo = ""
        '13
        mCurrency = ""
        '14
        mDescription = ""
        '15
        mD_Department = ""
        '16
        mC_Department = ""
        '17
        mD_Store = ""
        '18
        mC_Store = ""
        '19
        mD_GARegister1 = ""
        '20
        mC_GARegister1 = ""
        '21
        mD_GARegister2 = ""
        '22
        mC_GARegister2 = ""
        '23
        mD_GARegister3 = ""
        '24
        mC_GARegister3 = ""
        '25
        mD_GARegister4 = ""
        '26
        mC_GARegister4 = ""
        '27
        mD_GARegister5 = ""
        '28
        mC_GARegister5 = ""
        '29
        mGBRegister1 = ""
        '30
        mGBRegister2 = ""
        '31
        mGBRegister3 = ""
        '32
        mGBRegister4 = ""
        '33
        mGBRegister5 = ""
        '34
        mAmount = Nothing
        '35
        mAmountRef = Nothing
        '36
        mAmountBase = Nothing
        '37
        mArticle = ""
        '38
        mQuantity = Nothing
        ' Every field is reset first, so a column that is missing or fails to convert under On
        ' Error Resume Next keeps an empty string, a zero amount or the reset date rather than the
        ' previous line's value.
        mD_Company = ""
        mC_Company = ""
        ' In the positional layout this handler covers the date and the first three columns. A
        ' date that does not convert (error 13) on the first line of the file gives IgnoreRow; any
        ' other failure, such as a line with fewer than four cells, gives IncorrectBooking. From
        ' the amount column onward errors are skipped, so cells 4 to 34 are optional. Column order
        ' is date, SourceDocNo, currency, description, amount, base amount, ref amount, quantity,
        ' article, debit and credit company, debit and credit account, worker, GBRegister1 to 5,
        ' debit GARegister1 to 5, credit GARegister1 to 5, then debit and credit project,
        ' department and store.
        On Error GoTo ErrHandler
        '39
        If mFileRow = "" Then
            '40
            CheckRowData = "IgnoreRow"
            '41
            Exit Function
            '42
        End If
        '43
        sectionStrings = Split(mFileRow, ";")
        '
        '44
        If mOld Then
            '
            '45
            mDocDate = sectionStrings(0)
            '46
            mDealDate = sectionStrings(0)
            '47
            mSourceDocNo = check(sectionStrings(1))
            '48
            mCurrency = check(sectionStrings(2))
            '49
            mDescription = check(sectionStrings(3))
            '50
            On Error Resume Next
            '51
            mAmount = sectionStrings(4)
            '52
            mAmountBase = sectionStrings(5)
            '53
            mAmountRef = sectionStrings(6)
            '54
            mQuantity = sectionStrings(7)
            '55
            mArticle = check(sectionStrings(8))
            '56
            mD_Company = check(sectionStrings(9))
            '57
            mC_Company = check(sectionStrings(10))
            '58
            mD_Account = check(sectionStrings(11))
            '59
            mC_Account = check(sectionStrings(12))
            '60
            mWorker = check(sectionStrings(13))
            '61
            mGBRegister1 = check(sectionStrings(14))
            '62
            mGBRegister2 = check(sectionStrings(15))
            '63
            mGBRegister3 = check(sectionStrings(16))
            '64
            mGBRegister4 = check(sectionStrings(17))
            '65
            mGBRegister5 = check(sectionStrings(18))
            '66
            mD_GARegister1 = check(sectionStrings(19))
            '67
            mD_GARegister2 = check(sectionStrings(20))
            '68
            mD_GARegister3 = check(sectionStrings(21))
            '69
            mD_GARegister4 = check(sectionStrings(22))
            '70
            mD_GARegister5 = check(sectionStrings(23))
            '71
            mC_GARegister1 = check(sectionStrings(24))
            '72
            mC_GARegister2 = check(sectionStrings(25))
            '73
            mC_GARegister3 = check(sectionStrings(26))
            '74
            mC_GARegister4 = check(sectionStrings(27))
            '75
            mC_GARegister5 = check(sectionStrings(28))
            '76
            mD_Project = check(sectionStrings(29))
            '77
            mC_Project = check(sectionStrings(30))
            '78
            mD_Department = check(sectionStrings(31))
            '79
            mC_Department = check(sectionStrings(32))
            '80
            mD_Store = check(sectionStrings(33))
            '81
            mC_Store = check(sectionStrings(34))
        Else
            ' In the header layout the first line is the header and returns IgnoreRow. For data
            ' lines every error is skipped, so an absent column name or a short line leaves that
            ' field at its reset value, and the line always comes back with an empty result.
            ' DealDate accepts any text IsDate takes, or a number read as an OLE Automation date;
            ' anything else keeps the reset date. Several header names differ from the field
            ' names: D_GRCompany fills mD_Company and D_DRStore fills mD_Store. After parsing, an
            ' empty currency is filled from BaseCurrencyCode for the deal date.
            If Not mFirstRow Then
                '
                '82
                On Error Resume Next
            End If
            '
            '84
            If mFirstRow Then
                '85
                Return ("IgnoreRow")
                '86
            End If
            '
            '90
            If IsDate(sectionStrings(mFields("DealDate"))) Then
                '91
                mDealDate = sectionStrings(mFields("DealDate"))
                '92
            ElseIf Double.TryParse(sectionStrings(mFields("DealDate")), dealDateNumber) Then
                '
                mDealDate = Date.FromOADate(sectionStrings(mFields("DealDate")))
            End If
            '
            '92
            mDocDate = mDealDate
            '93
            mSourceDocNo = check(sectionStrings(mFields("SourceDocNo")))
            '94
            mCurrency = check(sectionStrings(mFields("Currency")))
            '95
            mDescription = check(sectionStrings(mFields("Description")))
            '96
            On Error Resume Next
            '97
            mAmount = sectionStrings(mFields("Amount"))
            '98
            mAmountBase = sectionStrings(mFields("AmountBase"))
            '99
            mAmountRef = sectionStrings(mFields("AmountRef"))
            '100
            mQuantity = sectionStrings(mFields("Quantity"))
            '101
            mArticle = check(sectionStrings(mFields("Article")))
            '102
            mD_Company = check(sectionStrings(mFields("D_GRCompany")))
            '103
            mC_Company = check(sectionStrings(mFields("C_GRCompany")))
            '104
            mD_Account = check(sectionStrings(mFields("D_Account")))
            '105
            mC_Account = check(sectionStrings(mFields("C_Account")))
            '106
            mWorker = check(sectionStrings(mFields("Worker")))
            '107
            mGBRegister1 = check(sectionStrings(mFields("GBRegister1")))
            '108
            mGBRegister2 = check(sectionStrings(mFields("GBRegister2")))
            '109
            mGBRegister3 = check(sectionStrings(mFields("GBRegister3")))
            '110
            mGBRegister4 = check(sectionStrings(mFields("GBRegister4")))
            '111
            mGBRegister5 = check(sectionStrings(mFields("GBRegister5")))
            '112
            mD_GARegister1 = check(sectionStrings(mFields("D_GARegister1")))
            '113
            mD_GARegister2 = check(sectionStrings(mFields("D_GARegister2")))
            '114
            mD_GARegister3 = check(sectionStrings(mFields("D_GARegister3")))
            '115
            mD_GARegister4 = check(sectionStrings(mFields("D_GARegister4")))
            '116
            mD_GARegister5 = check(sectionStrings(mFields("D_GARegister5")))
            '117
            mC_GARegister1 = check(sectionStrings(mFields("C_GARegister1")))
            '118
            mC_GARegister2 = check(sectionStrings(mFields("C_GARegister2")))
            '119
            mC_GARegister3 = check(sectionStrings(mFields("C_GARegister3")))
            '120
            mC_GARegister4 = check(sectionStrings(mFields("C_GARegister4")))
            '121
            mC_GARegister5 = check(sectionStrings(mFields("C_GARegister5")))
            '122
            mD_Project = check(sectionStrings(mFields("D_GRProject")))
            '123
            mC_Project = check(sectionStrings(mFields("C_GRProject")))
            '124
            mD_Department = check(sectionStrings(mFields("D_GRDepartment")))
            '125
            mC_Department = check(sectionStrings(mFields("C_GRDepartment")))
            '126
            mD_Store = check(sectionStrings(mFields("D_DRStore")))
            '127
            mC_Store = check(sectionStrings(mFields("C_DRStore")))
        End If
        '
        If mCurrency = "" Then _
            mCurrency = BaseCurrencyCode(mSAFConnect, mDealDate)
        '
        '168
ProcEnd:
        '169
        Exit Function
        '170
ErrHandler:
        '171
        If Err.Number = 13 And mFirstRow Then
            '172
            CheckRowData = "IgnoreRow"
            '173
        Else
            ' 174
            CheckRowData = "IncorrectBooking"
        End If
        ' Leaves with the result set above. ImportData logs the raw line for IncorrectBooking and
        ' drops IgnoreRow without a message.
        Exit Function

    End Function
    '
    ' *******************************************************
    Private Function SaveRecord() As String
        ' *******************************************************
        Dim company As ISAFObject
        ' Returns OK! when all of the line's codes resolve and, in pass two, its row has been
        ' inserted. Otherwise it returns an error message naming the register and the code that
        ' failed, the header's own error text, or the generic insert error. Each code is looked up
        ' in its cache first and through GetRegisterID only when not cached, and a found ID is
        ' added to the cache.
        Dim strSQL As String
        Dim parmS As SAFParamsTypeLib.ISAFParams
        Dim c_companyID As Integer
        Dim d_companyID As Integer
        Dim baseCurID As Integer
        ' In pass two, a change of the key built from doc date, deal date, doc no, currency and
        ' description closes the current document with AfterUpdate and opens a new one. For
        ' example, lines with keys A, A, B, A give three documents holding two, one and one rows.
        ' Option Compare Text makes this compare ignore case, so keys that differ only in letter
        ' case share a document.
        If Not g_LogOnly Then
            '2
            If mLastDocStr <> "" & mDocDate & mDealDate & mSourceDocNo & mCurrency & mDescription Then
                '3
                If mLastDocStr <> "" And Not mBooking Is Nothing Then
                    '4
                    If Not mBooking.EOF And Not mBooking.BOF Then
                        '5
                        parmS = mSAFConnect.Parent.newISAFParams
                        '6
                        ParamsValue(parmS, "ID", "1") = mBooking.Field("ID")
                        '7
                        mBooking.Execute("AfterUpdate", parmS, 0)
                        '8
                        parmS = Nothing
                        '9
                        mBooking = Nothing
                        '10
                    End If
                    '11
                End If
                '12
                On Error Resume Next
                ' Under Resume Next, a currency not in the cache makes the indexer throw, the
                ' assignment is skipped and baseCurID stays 0, which sends the code to
                ' GetRegisterID below.
                baseCurID = gCurIDColl(mCurrency)
                ' From here any runtime error goes to ErrSave, which sets mBooking to Nothing and
                ' returns the generic insert error when no message was set. The key is stored
                ' before the new header is saved, and a header that fails IsValid returns the
                ' object's error text through ErrSave.
                On Error GoTo ErrSave
                '13
                If baseCurID = 0 Then
                    '14
                    baseCurID = GetRegisterID("GRCurrency", mCurrency, , True)
                    '15
                    If baseCurID = 0 Then
                        '16
                        SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRCurrency", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mCurrency
                        '17
                        GoTo ErrSave
                        '18
                    Else
                        '19
                        gCurIDColl.Add(mCurrency, baseCurID)
                        '20
                    End If
                    '21
                End If
                '22
                mBooking = mSAFConnect.Parent.InitObject(mDocName, "", "0=1", "", SAFRecordSetType.mSAFDynamic)
                '23
                mLastDocStr = mDocDate & mDealDate & mSourceDocNo & mCurrency & mDescription
                '24
                With mBooking
                    '25
                    .Execute("DisableLogging", Nothing, 0)
                    '26
                    .AddNew()
                    '27
                    .Field("IDEREmployee") = ServFunctions.GetEmployeeID(mSAFConnect)
                    '28
                    .Field("IDSAFUser") = mSAFConnect.UserID
                    '29
                    .Field("IDGRDocType") = mDocTypeID
                    '30
                    .Field("IDGRDocSeries") = mDocSeriesID
                    '31
                    .Field("IDGRCurrency") = baseCurID
                    '32
                    .Field("SourceDocNo") = mSourceDocNo
                    '33
                    .Field("DocDate") = mDocDate
                    '34
                    .Field("DealDate") = mDealDate
                    '35
                    .Field("Description") = mDescription
                    '36
                    .Update()
                    '37
                    If .IsValid Then
                        '38
                        If mSAFConnect.GetAudit(0, "Document", mDocName, 0, 8) = 8 Then
                            '39
                            mSAFConnect.WriteLog(LogActionEnum.LogAdd, mDocName, .Field("ID"), mDocName & " Added ID:" & .Field("ID") _
                                & vbCrLf & "From: BOOKINGIMPORT", "", 0)
                            '40
                        End If
                        '41
                    Else
                        '42
                        SaveRecord = .Attributes(ISAFObjectAttributeEnum.sSAFErrors)
                        '43
                        GoTo ErrSave
                        '44
                    End If
                    '45
                    .Execute("EnableLogging", Nothing, 0)
                    '46
                End With
                '47
            End If
            '48
        Else
            ' Pass one resolves the currency the same way but checks the cache with ContainsKey,
            ' and it never opens a document, so mBooking and mLastDocStr stay unchanged.
            ' GetRegisterID is called with NotAdd set, so an unknown currency is reported, not
            ' created.
            If gCurIDColl.ContainsKey(mCurrency) Then
                baseCurID = gCurIDColl(mCurrency)
            End If
            '
            '13
            If baseCurID = 0 Then
                '14
                baseCurID = GetRegisterID("GRCurrency", mCurrency, , True)
                '15
                If baseCurID = 0 Then
                    '16
                    SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRCurrency", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mCurrency
                    '17
                    GoTo ErrSave
                    '18
                Else
                    '19
                    gCurIDColl.Add(mCurrency, baseCurID)
                    '20
                End If
                '21
            End If
        End If
        ' Each ID starts at 0, meaning not set: an empty code keeps 0, and the INSERT writes NULL
        ' for it. The cache lookups below fill the codes already known; the rest are resolved
        ' after the company checks.
        Dim d_accountid As Integer = 0
        Dim c_accountid As Integer = 0
        Dim d_departmentid As Integer = 0
        Dim c_departmentid As Integer = 0
        Dim d_storeid As Integer = 0
        Dim c_storeid As Integer = 0
        Dim d_projectid As Integer = 0
        Dim c_projectid As Integer = 0
        Dim employeeid As Integer = 0
        Dim articleid As Integer = 0
        Dim d_register1id As Integer = 0
        Dim d_register2id As Integer = 0
        Dim d_register3id As Integer = 0
        Dim d_register4id As Integer = 0
        Dim d_register5id As Integer = 0
        Dim c_register1id As Integer = 0
        Dim c_register2id As Integer = 0
        Dim c_register3id As Integer = 0
        Dim c_register4id As Integer = 0
        Dim c_register5id As Integer = 0
        Dim gb_register1id As Integer = 0
        Dim gb_register2id As Integer = 0
        Dim gb_register3id As Integer = 0
        Dim gb_register4id As Integer = 0
        Dim gb_register5id As Integer = 0
        '
        If gArticleIDColl.ContainsKey(mArticle) Then
            ' Unlike the other lookups, this one has no empty-code guard. An empty article still
            ' ends with articleid 0, because the later lookup and the Add are both guarded by
            ' mArticle <> "".
            articleid = gArticleIDColl(mArticle)
        End If
        '
        '103
        If mD_Account <> "" AndAlso gAccountIDColl.ContainsKey(mD_Account) Then
            d_accountid = gAccountIDColl(mD_Account)
        End If
        '
        '105
        If mC_Account <> "" AndAlso gAccountIDColl.ContainsKey(mC_Account) Then
            c_accountid = gAccountIDColl(mC_Account)
        End If
        '
        '121
        If mD_Store <> "" AndAlso gStoreIDColl.ContainsKey(mD_Store) Then
            ' Stores, projects and departments each share one dictionary for both sides, just as
            ' accounts do.
            d_storeid = gStoreIDColl(mD_Store)
        End If
        '
        '123
        If mC_Store <> "" AndAlso gStoreIDColl.ContainsKey(mC_Store) Then
            c_storeid = gStoreIDColl(mC_Store)
        End If
        '
        '133
        If mD_Project <> "" AndAlso gProjectIDColl.ContainsKey(mD_Project) Then
            d_projectid = gProjectIDColl(mD_Project)
        End If
        '
        '135
        If mC_Project <> "" AndAlso gProjectIDColl.ContainsKey(mC_Project) Then
            c_projectid = gProjectIDColl(mC_Project)
        End If
        '
        '139
        If mD_Department <> "" AndAlso gDepartmentIDColl.ContainsKey(mD_Department) Then
            d_departmentid = gDepartmentIDColl(mD_Department)
        End If
        '
        '141
        If mC_Department <> "" AndAlso gDepartmentIDColl.ContainsKey(mC_Department) Then
            c_departmentid = gDepartmentIDColl(mC_Department)
        End If
        '
        '155
        If mWorker <> "" AndAlso gWorkerIDColl.ContainsKey(mWorker) Then
            employeeid = gWorkerIDColl(mWorker)
        End If
        '
        '159
        If mD_GARegister1 <> "" AndAlso gKontoReg1IDColl.ContainsKey(mD_GARegister1) Then
            ' Debit and credit GARegister codes of the same number share one dictionary, so a code
            ' used on both sides is resolved once.
            d_register1id = gKontoReg1IDColl(mD_GARegister1)
        End If
        '
        '161
        If mD_GARegister2 <> "" AndAlso gKontoReg2IDColl.ContainsKey(mD_GARegister2) Then
            d_register2id = gKontoReg2IDColl(mD_GARegister2)
        End If
        '
        '163
        If mD_GARegister3 <> "" AndAlso gKontoReg3IDColl.ContainsKey(mD_GARegister3) Then
            d_register3id = gKontoReg3IDColl(mD_GARegister3)
        End If
        '
        '165
        If mD_GARegister4 <> "" AndAlso gKontoReg4IDColl.ContainsKey(mD_GARegister4) Then
            d_register4id = gKontoReg4IDColl(mD_GARegister4)
        End If
        '
        '167
        If mD_GARegister5 <> "" AndAlso gKontoReg5IDColl.ContainsKey(mD_GARegister5) Then
            d_register5id = gKontoReg5IDColl(mD_GARegister5)
        End If
        '
        '159
        If mC_GARegister1 <> "" AndAlso gKontoReg1IDColl.ContainsKey(mC_GARegister1) Then
            c_register1id = gKontoReg1IDColl(mC_GARegister1)
        End If
        '
        '161
        If mC_GARegister2 <> "" AndAlso gKontoReg2IDColl.ContainsKey(mC_GARegister2) Then
            c_register2id = gKontoReg2IDColl(mC_GARegister2)
        End If
        '
        '163
        If mC_GARegister3 <> "" AndAlso gKontoReg3IDColl.ContainsKey(mC_GARegister3) Then
            c_register3id = gKontoReg3IDColl(mC_GARegister3)
        End If
        '
        '165
        If mC_GARegister4 <> "" AndAlso gKontoReg4IDColl.ContainsKey(mC_GARegister4) Then
            c_register4id = gKontoReg4IDColl(mC_GARegister4)
        End If
        '
        '167
        If mC_GARegister5 <> "" AndAlso gKontoReg5IDColl.ContainsKey(mC_GARegister5) Then
            c_register5id = gKontoReg5IDColl(mC_GARegister5)
        End If
        '
        '178
        If mGBRegister1 <> "" AndAlso gKorrespReg1IDColl.ContainsKey(mGBRegister1) Then
            ' Each GBRegister has its own dictionary and a single column in the row.
            gb_register1id = gKorrespReg1IDColl(mGBRegister1)
        End If
        '
        '180
        If mGBRegister2 <> "" AndAlso gKorrespReg2IDColl.ContainsKey(mGBRegister2) Then
            gb_register2id = gKorrespReg2IDColl(mGBRegister2)
        End If
        '
        '182
        If mGBRegister3 <> "" AndAlso gKorrespReg3IDColl.ContainsKey(mGBRegister3) Then
            gb_register3id = gKorrespReg3IDColl(mGBRegister3)
        End If
        '
        '184
        If mGBRegister4 <> "" AndAlso gKorrespReg4IDColl.ContainsKey(mGBRegister4) Then
            gb_register4id = gKorrespReg4IDColl(mGBRegister4)
        End If
        '
        '186
        If mGBRegister5 <> "" AndAlso gKorrespReg5IDColl.ContainsKey(mGBRegister5) Then
            gb_register5id = gKorrespReg5IDColl(mGBRegister5)
        End If
        '
        '108
        If mD_Company <> "" Then
            ' Companies are not cached, so each line with a company code runs this query on
            ' GRCompany by DXCode. Single quotes are doubled, so a code such as AB'C is sent as
            ' 'AB''C'. If no row is found the line fails with the error message; otherwise only
            ' the ID is kept.
            company = mSAFConnect.Parent.InitObject("SELECT ID, Name, LocationAddr FROM GRCompany WHERE DXCode='" & Replace(mD_Company, "'", "''") & "'",
                "", "", "", SAFRecordSetType.mSAFForwardOnly)
            '
            '109
            If company.EOF Then
                company = Nothing
                '
                '110
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRCompany", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_Company
                '111
                GoTo ErrSave
            Else
                '112
                With company
                    '113
                    d_companyID = .Field("ID")
                    '114
                End With
                '115
            End If
            '116
            company = Nothing
            '117
        End If
        '
        '118
        If mC_Company <> "" Then
            ' The credit company is checked after the debit company, so a line where both are
            ' unknown reports only the debit code.
            company = mSAFConnect.Parent.InitObject("SELECT ID, Name, LocationAddr FROM GRCompany WHERE DXCode='" & Replace(mC_Company, "'", "''") & "'",
            "", "", "", SAFRecordSetType.mSAFForwardOnly)
            '
            '109
            If company.EOF Then
                company = Nothing
                '
                '110
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRCompany", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_Company
                '111
                GoTo ErrSave
            Else
                '112
                With company
                    '113
                    c_companyID = .Field("ID")
                    '114
                End With
                '115
            End If
            '116
            company = Nothing
            '117
        End If
        ' Resume Next lets a duplicate-key Add be skipped. When a new code appears on both sides
        ' of a line, for example the same account as debit and credit, the debit side adds it, the
        ' credit side's Add of the same key is passed over, and c_accountid keeps the ID it looked
        ' up. The GoTo ErrSave jumps still work under it.
        On Error Resume Next
        '
        If d_accountid = 0 And mD_Account <> "" Then
            ' NotAdd is True in every call in this class, so an unknown code is reported as a
            ' failed line and never created; in pass one, this is what validates the file before
            ' pass two writes anything.
            d_accountid = GetRegisterID("BRAccount", mD_Account, , True)
            '
            '41
            If d_accountid = 0 Then
                '
                '42
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("BRAccount", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_Account
                '43
                GoTo ErrSave
            Else
                '44
                gAccountIDColl.Add(mD_Account, d_accountid)
            End If
            '46
        End If
        '
        '48
        If c_accountid = 0 And mC_Account <> "" Then
            c_accountid = GetRegisterID("BRAccount", mC_Account, , True)
            '47
            If c_accountid = 0 Then
                '
                '48
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("BRAccount", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_Account
                '49
                GoTo ErrSave
            Else
                '50
                gAccountIDColl.Add(mC_Account, c_accountid)
            End If
            '52
        End If
        '
        '54
        If d_storeid = 0 And mD_Store <> "" Then
            d_storeid = GetRegisterID("DRStore", mD_Store, , True)
            '
            '53
            If d_storeid = 0 Then
                '
                '54
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("DRStore", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_Store
                '55
                GoTo ErrSave
            Else
                '56
                gStoreIDColl.Add(mD_Store, d_storeid)
            End If
            '58
        End If
        '
        '60
        If c_storeid = 0 And mC_Store <> "" Then
            c_storeid = GetRegisterID("DRStore", mC_Store, , True)
            '59
            If c_storeid = 0 Then
                '
                '60
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("DRStore", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_Store
                '61
                GoTo ErrSave
            Else
                '63
                If Not gStoreIDColl.ContainsKey(mC_Store) Then
                    ' For stores, projects and departments the credit side checks ContainsKey
                    ' before adding, which has the same result as the skipped duplicate Add used
                    ' for the other registers.
                    gStoreIDColl.Add(mC_Store, c_storeid)
                End If
            End If
            '65
        End If
        '
        '63
        If employeeid = 0 And mWorker <> "" Then
            ' Worker codes are looked up in EREMPLOYEE, and the ID goes into the IDWorker column.
            employeeid = GetRegisterID("EREMPLOYEE", mWorker, , True)
            '64
            If employeeid = 0 Then
                '
                '65
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("EREMPLOYEE", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mWorker
                '66
                GoTo ErrSave
            Else
                '68
                gWorkerIDColl.Add(mWorker, employeeid)
            End If
            '70
        End If
        '
        '72
        If articleid = 0 And mArticle <> "" Then
            articleid = GetRegisterID("GRARTICLE", mArticle, , True)
            '71
            If articleid = 0 Then
                '
                '72
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRARTICLE", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mArticle
                '73
                GoTo ErrSave
            Else
                '75
                gArticleIDColl.Add(mArticle, articleid)
            End If
            '77
        End If
        '
        '141
        If d_projectid = 0 And mD_Project <> "" Then
            d_projectid = GetRegisterID("GRProject", mD_Project, , True)
            '52
            If d_projectid = 0 Then
                '
                '53
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRProject", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_Project
                '54
                GoTo ErrSave
            Else
                '55
                gProjectIDColl.Add(mD_Project, d_projectid)
            End If
            '58
        End If
        '59
        If c_projectid = 0 And mC_Project <> "" Then
            c_projectid = GetRegisterID("GRProject", mC_Project, , True)
            '60
            If c_projectid = 0 Then
                '
                '61
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRProject", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_Project
                '62
                GoTo ErrSave
            Else
                If Not gProjectIDColl.ContainsKey(mC_Project) Then
                    gProjectIDColl.Add(mC_Project, c_projectid)
                End If
            End If
            '65
        End If


        '66
        If d_departmentid = 0 And mD_Department <> "" Then
            d_departmentid = GetRegisterID("GRDepartment", mD_Department, , True)
            '67
            If d_departmentid = 0 Then
                '
                '68
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRDepartment", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_Department
                '69
                GoTo ErrSave
            Else
                '70
                gDepartmentIDColl.Add(mD_Department, d_departmentid)
            End If
            '72
        End If
        '
        '74
        If c_departmentid = 0 And mC_Department <> "" Then
            c_departmentid = GetRegisterID("GRDepartment", mC_Department, , True)
            '75
            If c_departmentid = 0 Then
                '
                '76
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GRDepartment", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_Department
                '77
                GoTo ErrSave
            Else
                If Not gDepartmentIDColl.ContainsKey(mC_Department) Then
                    gDepartmentIDColl.Add(mC_Department, c_departmentid)
                End If
            End If
            '80
        End If
        '
        '82
        If gb_register1id = 0 And mGBRegister1 <> "" Then
            ' GBRegister codes are resolved one register at a time in the blocks that follow; the
            ' first unknown code stops the line, so a line can report at most one failed code.
            gb_register1id = GetRegisterID("GBRegister1", mGBRegister1, , True)
            '83
            If gb_register1id = 0 Then
                '
                '84
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GBRegister1", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mGBRegister1
                '85
                GoTo ErrSave
            Else
                '86
                gKorrespReg1IDColl.Add(mGBRegister1, gb_register1id)
            End If
            '88
        End If
        '
        '89
        If gb_register2id = 0 And mGBRegister2 <> "" Then
            gb_register2id = GetRegisterID("GBregister2", mGBRegister2, , True)
            '90
            If gb_register2id = 0 Then
                '
                '91
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GBRegister2", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mGBRegister2
                '92
                GoTo ErrSave
            Else
                '94
                gKorrespReg2IDColl.Add(mGBRegister2, gb_register2id)
            End If
            '96
        End If
        '97
        If gb_register3id = 0 And mGBRegister3 <> "" Then
            gb_register3id = GetRegisterID("GBregister3", mGBRegister3, , True)

            '98
            If gb_register3id = 0 Then
                '
                '99
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GBRegister3", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mGBRegister3
                '100
                GoTo ErrSave
            Else
                '102
                gKorrespReg3IDColl.Add(mGBRegister3, gb_register3id)
            End If
            '104
        End If
        '
        '105
        If gb_register4id = 0 And mGBRegister4 <> "" Then
            gb_register4id = GetRegisterID("GBregister4", mGBRegister4, , True)
            '106
            If gb_register4id = 0 Then
                '
                '107
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GBRegister4", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mGBRegister4
                '108
                GoTo ErrSave
            Else
                '110
                gKorrespReg4IDColl.Add(mGBRegister4, gb_register4id)
            End If
            '112
        End If
        '
        '113
        If gb_register5id = 0 And mGBRegister5 <> "" Then
            gb_register5id = GetRegisterID("GBregister5", mGBRegister5, , True)
            '114
            If gb_register5id = 0 Then
                '
                '115
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GBRegister5", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mGBRegister5
                '116
                GoTo ErrSave
            Else
                '118
                gKorrespReg5IDColl.Add(mGBRegister5, gb_register5id)
            End If
            '120
        End If
        '
        '121
        If d_register1id = 0 And mD_GARegister1 <> "" Then
            ' Debit GARegister codes are resolved first; the credit blocks after them use the same
            ' five dictionaries.
            d_register1id = GetRegisterID("GARegister1", mD_GARegister1, , True)
            '122
            If d_register1id = 0 Then
                '
                '123
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister1", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_GARegister1
                '124
                GoTo ErrSave
            Else
                '126
                gKontoReg1IDColl.Add(mD_GARegister1, d_register1id)
            End If
            '128
        End If
        '
        '129
        If d_register2id = 0 And mD_GARegister2 <> "" Then
            d_register2id = GetRegisterID("GAregister2", mD_GARegister2, , True)
            '130
            If d_register2id = 0 Then
                '
                '131
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister2", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_GARegister2
                '132
                GoTo ErrSave
            Else
                '134
                gKontoReg2IDColl.Add(mD_GARegister2, d_register2id)
            End If
            '136
        End If
        '137
        If d_register3id = 0 And mD_GARegister3 <> "" Then
            d_register3id = GetRegisterID("GAregister3", mD_GARegister3, , True)
            '138
            If d_register3id = 0 Then
                '
                '139
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister3", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_GARegister3
                '140
                GoTo ErrSave
            Else
                '142
                gKontoReg3IDColl.Add(mD_GARegister3, d_register3id)
            End If
            '144
        End If
        '
        '145
        If d_register4id = 0 And mD_GARegister4 <> "" Then
            d_register4id = GetRegisterID("GAregister4", mD_GARegister4, , True)
            '146
            If d_register4id = 0 Then
                '
                '147
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister4", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_GARegister4
                '148
                GoTo ErrSave
            Else
                '150
                gKontoReg4IDColl.Add(mD_GARegister4, d_register4id)
            End If
            '152
        End If
        '
        '153
        If d_register5id = 0 And mD_GARegister5 <> "" Then
            d_register5id = GetRegisterID("GAregister5", mD_GARegister5, , True)
            '154
            If d_register5id = 0 Then
                '
                '155
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister5", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mD_GARegister5
                '156
                GoTo ErrSave
            Else
                '158
                gKontoReg5IDColl.Add(mD_GARegister5, d_register5id)
            End If
            '160
        End If
        '
        '169
        If c_register1id = 0 And mC_GARegister1 <> "" Then
            c_register1id = GetRegisterID("GARegister1", mC_GARegister1, , True)
            '170
            If c_register1id = 0 Then
                '
                '171
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister1", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_GARegister1
                '172
                GoTo ErrSave
            Else
                '174
                gKontoReg1IDColl.Add(mC_GARegister1, c_register1id)
            End If
            '176
        End If
        '
        '177
        If c_register2id = 0 And mC_GARegister2 <> "" Then
            c_register2id = GetRegisterID("GAregister2", mC_GARegister2, , True)
            '178
            If c_register2id = 0 Then
                '
                '179
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister2", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_GARegister2
                '180
                GoTo ErrSave
            Else
                '182
                gKontoReg2IDColl.Add(mC_GARegister2, c_register2id)
            End If
            '184
        End If
        '
        '185
        If c_register3id = 0 And mC_GARegister3 <> "" Then
            c_register3id = GetRegisterID("GAregister3", mC_GARegister3, , True)
            '186
            If c_register3id = 0 Then
                '
                '187
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister3", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_GARegister3
                '188
                GoTo ErrSave
            Else
                '190
                gKontoReg3IDColl.Add(mC_GARegister3, c_register3id)
            End If
            '192
        End If
        '
        '193
        If c_register4id = 0 And mC_GARegister4 <> "" Then
            c_register4id = GetRegisterID("GAregister4", mC_GARegister4, , True)
            '194
            If c_register4id = 0 Then
                '
                '195
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister4", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_GARegister4
                '196
                GoTo ErrSave
            Else
                '198
                gKontoReg4IDColl.Add(mC_GARegister4, c_register4id)
            End If
            '200
        End If
        '
        '201
        If c_register5id = 0 And mC_GARegister5 <> "" Then
            c_register5id = GetRegisterID("GAregister5", mC_GARegister5, , True)
            '202
            If c_register5id = 0 Then
                '
                '203
                SaveRecord = SStr(safStrings.str_ErrAdd) + " " + mSAFConnect.Parent.Translate("GARegister5", SAFLanguageEnum.sSAFThird, SAFLanguageEnum.sSAFSecond) + ": " + mC_GARegister5
                '204
                GoTo ErrSave
            Else
                '206
                gKontoReg5IDColl.Add(mC_GARegister5, c_register5id)
            End If
            '208
        End If
        '
        '209
        On Error GoTo ErrSave
        ' Only pass two writes. The statement inserts one row into the table named mDocName plus
        ' Row, linked to the open header by its ID. Each zero ID, companies included, becomes
        ' NULL, and the four numbers pass through SQLDouble. In pass one the function reaches OK!
        ' with nothing written, so the line counts as valid.
        If Not g_LogOnly Then
            '210
            strSQL = "INSERT INTO " & mDocName & "Row (Quantity, Amount, AmountBase, AmountRef, " _
                & "IDGRArticle, " _
                & "IDD_Account," _
                & "IDC_Account, " _
                & "ID" & mDocName & ", " _
                & "IDD_GRDepartment," _
                & "IDC_GRDEPARTMENT, " _
                & "IDD_GRCompany, IDC_GRCOMPANY, IDD_DRStore, IDC_DRSTORE, IDD_GRProject, IDC_GRPROJECT, " _
                & "IDWorker, IDD_GARegister1, IDC_GAREGISTER1, IDD_GARegister2, IDC_GAREGISTER2, " _
                & "IDD_GARegister3, IDC_GAREGISTER3, IDD_GARegister4, IDC_GAREGISTER4, IDD_GARegister5, " _
                & "IDC_GAREGISTER5, IDGBRegister1, IDGBRegister2, IDGBRegister3, IDGBRegister4, IDGBRegister5) VALUES (" _
                & SQLDouble(mQuantity) & ", " _
                & SQLDouble(mAmount) & ", " _
                & SQLDouble(mAmountBase) & ", " _
                & SQLDouble(mAmountRef) & ", " _
                & If(articleid = 0, "NULL", CStr(articleid)) & ", " _
                & If(d_accountid = 0, "NULL", CStr(d_accountid)) & ", " _
                & If(c_accountid = 0, "NULL", CStr(c_accountid)) & ", " _
                & CStr(mBooking.Field("ID")) & ", " _
                & If(d_departmentid = 0, "NULL", CStr(d_departmentid)) & ", " _
                & If(c_departmentid = 0, "NULL", CStr(c_departmentid)) & ", " _
                & If(d_companyID = 0, "NULL", CStr(d_companyID)) & ", " _
                & If(c_companyID = 0, "NULL", CStr(c_companyID)) & ", " _
                & If(d_storeid = 0, "NULL", CStr(d_storeid)) & ", " _
                & If(c_storeid = 0, "NULL", CStr(c_storeid)) & ", " _
                & If(d_projectid = 0, "NULL", CStr(d_projectid)) & ", " _
                & If(c_projectid = 0, "NULL", CStr(c_projectid)) & ", " _
                & If(employeeid = 0, "NULL", CStr(employeeid)) & ", " _
                & If(d_register1id = 0, "NULL", CStr(d_register1id)) & ", " _
                & If(c_register1id = 0, "NULL", CStr(c_register1id)) & ", " _
                & If(d_register2id = 0, "NULL", CStr(d_register2id)) & ", " _
                & If(c_register2id = 0, "NULL", CStr(c_register2id)) & ", " _
                & If(d_register3id = 0, "NULL", CStr(d_register3id)) & ", " _
                & If(c_register3id = 0, "NULL", CStr(c_register3id)) & ", " _
                & If(d_register4id = 0, "NULL", CStr(d_register4id)) & ", " _
                & If(c_register4id = 0, "NULL", CStr(c_register4id)) & ", " _
                & If(d_register5id = 0, "NULL", CStr(d_register5id)) & ", " _
                & If(c_register5id = 0, "NULL", CStr(c_register5id)) & ", " _
                & If(gb_register1id = 0, "NULL", CStr(gb_register1id)) & ", " _
                & If(gb_register2id = 0, "NULL", CStr(gb_register2id)) & ", " _
                & If(gb_register3id = 0, "NULL", CStr(gb_register3id)) & ", " _
                & If(gb_register4id = 0, "NULL", CStr(gb_register4id)) & ", " _
                & If(gb_register5id = 0, "NULL", CStr(gb_register5id)) & ")"
            '211
            Call mSAFConnect.ExecuteSQL(strSQL, SQLExecuteEnum.sSAFExecute)
            '213
        End If
        '215
        SaveRecord = "OK!"
        '216
        Exit Function
        '217
ErrSave:
        '218
        parmS = Nothing
        '219
        company = Nothing
        '220
        mBooking = Nothing
        '221
        If SaveRecord = "" Then
            '222
            SaveRecord = SStr(safStrings.str_ErrInsertRecord)
            '223
        End If
    End Function
    '
    Private Function GetRegisterID(ByVal RegName As String, ByVal FieldValue As String,
                    Optional ByVal FieldName As String = "", Optional ByVal NotAdd As Boolean = False,
                    Optional ByRef FieldValue2 As String = "") As Integer
        '
        Dim reg As ISAFObject
        '1
        If FieldValue2 = "" Then
            '2
            FieldValue2 = FieldValue
            '3
        End If
        '4
        Dim strFN As String

        ' The lookup column is DXCode unless FieldName names another. FieldValue2 is ByRef: when
        ' empty it is set to FieldValue, so a caller passing a variable sees it changed, and it
        ' becomes the Name of a created record.
        If FieldName = "" Then
            '6
            strFN = "DXCode"
            '7
        Else
            '8
            strFN = FieldName
            '9
        End If
        ' Any error in the query or the insert jumps to ErrSave, and the function returns 0, which
        ' callers treat as not found.
        On Error GoTo ErrSave

        ' Single quotes in the value are doubled; RegName and the column name go into the query as
        ' given.
        reg = mSAFConnect.Parent.InitObject("select ID from " & RegName & " where " _
            & strFN & "='" & Replace(FieldValue, "'", "''") & "'", "", "", "", SAFRecordSetType.mSAFForwardOnly)
        '10
        If reg.EOF Then
            '11
            If NotAdd Then
                '12
                GetRegisterID = 0
                '13
            Else
                '
                'Registro non trovato
                '14
                reg = mSAFConnect.Parent.InitObject(RegName, "", "0=1", "", SAFRecordSetType.mSAFDynamic)
                '15
                With reg
                    '16
                    .AddNew()
                    '17
                    .let_Field(strFN, FieldValue)
                    ' Reached only when NotAdd is False. The new record gets the value in the
                    ' lookup column and in code, also in ExportCode when that is the lookup
                    ' column, and FieldValue2 as Name; if it fails IsValid, the function returns
                    ' 0.
                    .Field("code") = FieldValue
                    If strFN = "ExportCode" Then
                        .Field("ExportCode") = FieldValue
                    End If
                    .Field("Name") = FieldValue2
                    '18
                    .Update()
                    '19
                    If .IsValid Then
                        '20
                        GetRegisterID = .Field("ID")
                        '21
                    End If
                    '22
                End With
            End If
            '24
        Else
            '25
            GetRegisterID = reg.Field("ID")
            '26
        End If
ErrSave:
        ' Releases the recordset on every path: found, added, not found, or failed.
        reg = Nothing
    End Function

    ' *****************************************************
    Private Function check(ByVal Value As String) As String
        ' *****************************************************
        Dim strBuffer As String
        strBuffer = Value
        ' Like """*""" matches a value of at least two characters that begins and ends with a
        ' double quote. Both outer quotes are removed and inner ones stay: a quoted ABC of five
        ' characters gives Left of 4, then Right of 3, which is ABC, and two quotes alone give an
        ' empty string. Splitting on semicolons happens before this, so a quoted value that holds
        ' a semicolon is still cut in two.
        If strBuffer Like """*""" Then _
            strBuffer = Right(Left(strBuffer, Len(strBuffer) - 1), Len(strBuffer) - 2)
        ' A value quoted on one side only, such as ABC with just a leading quote, comes back
        ' unchanged.
        check = strBuffer
    End Function
    ' *****************************************************
    Private Function ChangeLikeString(ByVal Value As String) As String
        '
        ' *****************************************************
        ' * Cambia la stringa per fare un like escludendo i puntini
        ChangeLikeString = Replace(Value, "[", "[[]")
        ' [ is escaped first so that the brackets added for *, ? and # are not escaped again; a*b
        ' becomes a[*]b, and [x becomes [[]x.
        ChangeLikeString = Replace(ChangeLikeString, "*", "[*]")
        ChangeLikeString = Replace(ChangeLikeString, "?", "[?]")
        ' In a Like pattern # matches any single digit, so it too is wrapped in brackets to match
        ' only itself.
        ChangeLikeString = Replace(ChangeLikeString, "#", "[#]")
        '
        '
    End Function
    ' *****************************************************
    Public Function ExportData(ByVal SAFObject As ISAFObject, ByVal Selection As Object, ByVal FileName As String) As Object Implements SAFPluginNET.ISAFImportExportNET.ExportData

    End Function
    '
    Public Property IsNETPlugin As Boolean Implements SAFPluginNET.ISAFImportExportNET.IsNETPlugin
    Public Property Mode As String Implements SAFPluginNET.ISAFImportExportNET.Mode
    Public Function SetOptions(ByVal SAFObject As ISAFObject, ByVal Selection As Object) As Boolean Implements SAFPluginNET.ISAFImportExportNET.SetOptions

    End Function


End Class
