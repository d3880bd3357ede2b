' Exports the rows of one booking to a semicolon-separated text file and does no import. The host
' sets the callback and properties, then calls ExportData with the booking object, the booking id
' as Selection and a target path. ExportData builds one grouped SQL query and reads the result
' through the booking's connection. It writes a header line of column names and one line per
' result row formatted by CheckValues, reporting through mCallback message boxes, progress notices
' and a ".err" log beside the file. Option Compare Text makes string comparisons case-insensitive,
' so a CurrencyMode of "r" matches "R".
Option Compare Text

Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.ServFunctions.SAFServFunctions
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.VB6Helper.VB6Helper
Imports Mellaria.SAF.SAFCompNET

Public Class BookExp

    Implements ISAFImportExportNET

    ''' <summary>
    ''' Set by the host through the Callback property; ExportData uses it for every message box and
    ''' progress notice.
    ''' </summary>
    Dim mCallback As ISAFCallback
    ''' <summary>
    ''' The parameter set the host reads: built in the constructor, and replaced whole when the host
    ''' assigns Properties.
    ''' </summary>
    Dim mProperties As ISAFParams
    ''' <summary>
    ''' Taken from the exported object at the start of each ExportData call; its Parent runs the
    ''' export query.
    ''' </summary>
    Dim mSAFConnect As ISAFConnect

    ''' <summary>
    ''' A single double-quote character, used by CheckValues to wrap and escape text values.
    ''' </summary>
    Const QMarks = """"

    Private Sub Class_Initialize()
        ' FileMask comes from the localized UI strings; NeedLicense is the sum of two attribute
        ' flags, so both are reported at once.
        mProperties = CreateParams

        ParamsValue(mProperties, "FileMask") = SStr(UIStrings.safStrings.strFileMask, "", "")
        ParamsValue(mProperties, "NeedLicense") = SafServerAttributeEnum.NoLicense + SafServerAttributeEnum.LinkConnection
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()

        mProperties = Nothing

    End Sub
    ''' <summary>
    ''' Runs Class_Terminate when the garbage collector finalizes the object, dropping the parameter
    ''' reference.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate()
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Write-only: the plugin takes the callback but never hands it back.
    ''' </summary>
    Private WriteOnly Property ISAFImportExportNET_Callback() As ISAFCallback Implements ISAFImportExportNET.Callback
        Set(ByVal value As ISAFCallback)
            mCallback = value
        End Set
    End Property


    ''' <summary>
    ''' A set replaces the whole parameter set, including the FileMask and NeedLicense values filled
    ''' in by the constructor.
    ''' </summary>
    Private Property ISAFImportExportNET_Properties() As ISAFParams Implements ISAFImportExportNET.Properties
        Get
            ISAFImportExportNET_Properties = mProperties
        End Get
        Set(ByVal value As ISAFParams)
            mProperties = value
        End Set
    End Property


    ''' <summary>
    ''' Returns Nothing on every path; outcomes reach the user only through mCallback and the files.
    ''' Selection must convert to a whole number with CLng, the id of the booking whose rows are
    ''' exported. A Nothing SAFObject returns at once without any message.
    ''' </summary>
    Private Function ISAFImportExportNET_ExportData(ByVal SAFObject As ISAFObject, ByVal Selection As Object, ByVal FileName As String) As Object Implements ISAFImportExportNET.ExportData
        Dim LOCERR As String
        Dim LOCCHECK As String

        Dim IsOpen As Boolean

        Dim LOCFLD As ISAFField

        Dim LOCSTR As String

        Dim Messages As String

        Dim ObjFile As System.IO.StreamWriter

        Dim Query As String
        Dim GROUPCLAUSE As String
        Dim ORDERCLAUSE As String
        Dim WHERECLAUSE As String
        Dim SELECTCLAUSE As String
        Dim FROMCLAUSE As String

        Dim LOCOBJ As ISAFObject

        Messages = ""
        LOCSTR = ""
        ObjFile = Nothing
        ' LOCCHECK holds the failure heading that errh writes to the log and shows.
        LOCCHECK = SStr(UIStrings.safStrings.str_ExportFailed)

        On Error GoTo errh
        IsOpen = False
        If SAFObject Is Nothing Then
            ISAFImportExportNET_ExportData = Nothing
            Exit Function
        End If
        mSAFConnect = SAFObject.SAFConnect

        Dim LOCSPLIT() As String
        ' ".txt" is added only when the path contains a backslash and its last segment has no dot:
        ' "C:\out\book" becomes "C:\out\book.txt", while "book" and "C:\out\book.csv" stay as
        ' given.
        If Trim(FileName) <> "" Then
            If InStr(FileName, "\") > 0 Then
                LOCSPLIT = Split(FileName, "\")
                If InStr(1, LOCSPLIT(UBound(LOCSPLIT)), ".", vbTextCompare) = 0 Then
                    FileName = FileName & ".txt"
                End If
            End If
        End If

        ' Going through CLng, only a number reaches the WHERE clause. A non-numeric Selection
        ' raises an error that errh reports before any query runs, and a fractional one is
        ' rounded, e.g. 12.5 to 12 and 13.5 to 14.
        Dim LOCID As String = CStr(CLng(Selection))

        ' Column order here is the column order of the file, since the header is built from the
        ' result's field names. Each code column uses ExportCode unless it equals '', then CODE; a
        ' NULL ExportCode fails that test and yields NULL. Description is cast to nvarchar(4000)
        ' here and in GROUP BY and ORDER BY, so longer text is cut at 4000 characters.
        SELECTCLAUSE = "Select B.DealDate,B.SourceDocNo,C.CODE as [Currency],cast(B.Description as nvarchar(4000)) as Description," & _
        "Sum(B.Amount) as Amount,Sum(B.AmountBase) as AmountBase,Sum(B.AmountRef) As AmountRef,Sum(B.Quantity) as Quantity,case when A.ExportCode='' then A.CODE else A.EXPORTCODE end as Article,case when CD.ExportCode='' then CD.CODE else CD.EXPORTCODE end as D_GRCompany,case when CC.ExportCode='' then CC.CODE else CC.EXPORTCODE end as C_GRCompany,case when AD.ExportCode='' then AD.CODE else AD.EXPORTCODE end as D_Account,case when AC.ExportCode='' then AC.CODE else AC.EXPORTCODE end as C_Account,case when W.ExportCode='' then W.CODE else W.EXPORTCODE end as Worker,case when GB1.ExportCode='' then GB1.CODE else GB1.EXPORTCODE end as GBREGISTER1,case when GB2.ExportCode='' then GB2.CODE else GB2.EXPORTCODE end as GBREGISTER2,case when GB3.ExportCode='' then GB3.CODE else GB3.EXPORTCODE end as GBREGISTER3,case when GB4.ExportCode='' then GB4.CODE else GB4.EXPORTCODE end as GBREGISTER4,case when GB5.ExportCode='' then GB5.CODE else GB5.EXPORTCODE end as GBREGISTER5,case when GAD1.ExportCode='' then GAD1.CODE else GAD1.EXPORTCODE end as D_GAREGISTER1,case when GAD2.ExportCode='' then GAD2.CODE else GAD2.EXPORTCODE end as D_GAREGISTER2,case when GAD3.ExportCode='' then GAD3.CODE else GAD3.EXPORTCODE end as D_GAREGISTER3,case when GAD4.ExportCode='' then GAD4.CODE else GAD4.EXPORTCODE end as D_GAREGISTER4,case when GAD5.ExportCode='' then GAD5.CODE else GAD5.EXPORTCODE end as D_GAREGISTER5,case when GAC1.ExportCode='' then GAC1.CODE else GAC1.EXPORTCODE end as C_GAREGISTER1,case when GAC2.ExportCode='' then GAC2.CODE else GAC2.EXPORTCODE end as C_GAREGISTER2,case when GAC3.ExportCode='' then GAC3.CODE else GAC3.EXPORTCODE end as C_GAREGISTER3,case when GAC4.ExportCode='' then GAC4.CODE else GAC4.EXPORTCODE end as C_GAREGISTER4,"
        SELECTCLAUSE = SELECTCLAUSE & "case when GAC5.ExportCode='' then GAC5.CODE else GAC5.EXPORTCODE end as C_GAREGISTER5,case when PD.ExportCode='' then PD.CODE else PD.EXPORTCODE end as D_GRProject,case when PC.ExportCode='' then PC.CODE else PC.EXPORTCODE end as C_GRProject,case when DD.ExportCode='' then DD.CODE else DD.EXPORTCODE end as D_GRDepartment,case when DC.ExportCode='' then DC.CODE else DC.EXPORTCODE end as C_GRDepartment,SD.CODE as D_DRSTORE,SC.CODE as C_DRSTORE "

        ' Left joins keep a booking row whose reference ids match nothing; its codes come out
        ' NULL. Company, account, register, project, department and store tables are joined twice,
        ' once for the D-side id and once for the C-side id, under separate aliases.
        FROMCLAUSE = "From BPBookingRow B " & _
            "left join GRARTICLE A on B.IDGRARTICLE=A.ID " & _
            "left join GRCompany CD on B.IDD_GRCOMPANY=CD.ID " & _
            "left join GRCompany CC on B.IDC_GRCOMPANY=CC.ID " & _
            "left join BRACCOUNT AD on B.IDD_ACCOUNT=AD.ID " & _
            "left join BRACCOUNT AC on B.IDC_ACCOUNT=AC.ID " & _
            "left join EREMPLOYEE W on B.IDWORKER=W.ID " & _
            "left join GRCURRENCY C on B.IDGRCURRENCY=C.ID " & _
            "left join GBREGISTER1 GB1 on B.IDGBREGISTER1=GB1.ID " & _
            "left join GBREGISTER2 GB2 on B.IDGBREGISTER2=GB2.ID " & _
            "left join GBREGISTER3 GB3 on B.IDGBREGISTER3=GB3.ID " & _
            "left join GBREGISTER4 GB4 on B.IDGBREGISTER4=GB4.ID " & _
            "left join GBREGISTER5 GB5 on B.IDGBREGISTER5=GB5.ID " & _
            "left join GAREGISTER1 GAC1 on B.IDC_GAREGISTER1=GAC1.ID " & _
            "left join GAREGISTER2 GAC2 on B.IDC_GAREGISTER2=GAC2.ID " & _
            "left join GAREGISTER3 GAC3 on B.IDC_GAREGISTER3=GAC3.ID " & _
            "left join GAREGISTER4 GAC4 on B.IDC_GAREGISTER4=GAC4.ID " & _
            "left join GAREGISTER5 GAC5 on B.IDC_GAREGISTER5=GAC5.ID " & _
            "left join GAREGISTER1 GAD1 on B.IDD_GAREGISTER1=GAD1.ID " & _
            "left join GAREGISTER2 GAD2 on B.IDD_GAREGISTER2=GAD2.ID " & _
            "left join GAREGISTER3 GAD3 on B.IDD_GAREGISTER3=GAD3.ID " & _
            "left join GAREGISTER4 GAD4 on B.IDD_GAREGISTER4=GAD4.ID " & _
            "left join GAREGISTER5 GAD5 on B.IDD_GAREGISTER5=GAD5.ID " & _
            "left join GRProject PD on B.IDD_GRProject=PD.ID "
        FROMCLAUSE = FROMCLAUSE & " left join GRProject PC on B.IDC_GRProject=PC.ID " & _
            "left join GRDepartment DD on B.IDD_GRDepartment=DD.ID " & _
            "left join GRDepartment DC on B.IDC_GRDepartment=DC.ID " & _
            "left join DRSTORE SD on B.IDD_DRSTORE=SD.ID " & _
            "left join DRSTORE SC on B.IDC_DRSTORE=SC.ID "

        ' LOCID is numeric text, so 42 gives " where idbpbooking=42".
        WHERECLAUSE = " where idbpbooking=" & LOCID

        ' Must list every non-aggregated SELECT expression exactly as written there; a column
        ' added to SELECT needs the same expression here or the query fails. Rows equal in all
        ' these values merge into one line: two rows with Amount 100 and 50 and the same date,
        ' document, currency, description and codes become one line with Amount 150.
        GROUPCLAUSE = " Group By B.dealdate,cast(B.Description as nvarchar(4000)),C.Code, B.sourcedocno, " & _
            "case when A.ExportCode='' then A.CODE else A.EXPORTCODE end, " & _
            "case when CD.ExportCode='' then CD.CODE else CD.EXPORTCODE end, " & _
            "case when CC.ExportCode='' then CC.CODE else CC.EXPORTCODE end, " & _
            "case when AD.ExportCode='' then AD.CODE else AD.EXPORTCODE end, " & _
            "case when AC.ExportCode='' then AC.CODE else AC.EXPORTCODE end, " & _
            "case when W.ExportCode='' then W.CODE else W.EXPORTCODE end, " & _
            "case when GB1.ExportCode='' then GB1.CODE else GB1.EXPORTCODE end, " & _
            "case when GB2.ExportCode='' then GB2.CODE else GB2.EXPORTCODE end, " & _
            "case when GB3.ExportCode='' then GB3.CODE else GB3.EXPORTCODE end, " & _
            "case when GB4.ExportCode='' then GB4.CODE else GB4.EXPORTCODE end, " & _
            "case when GB5.ExportCode='' then GB5.CODE else GB5.EXPORTCODE end, " & _
            "case when GAD1.ExportCode='' then GAD1.CODE else GAD1.EXPORTCODE end, " & _
            "case when GAD2.ExportCode='' then GAD2.CODE else GAD2.EXPORTCODE end, " & _
            "case when GAD3.ExportCode='' then GAD3.CODE else GAD3.EXPORTCODE end, " & _
            "case when GAD4.ExportCode='' then GAD4.CODE else GAD4.EXPORTCODE end, " & _
            "case when GAD5.ExportCode='' then GAD5.CODE else GAD5.EXPORTCODE end, " & _
            "case when GAC1.ExportCode='' then GAC1.CODE else GAC1.EXPORTCODE end, " & _
            "case when GAC2.ExportCode='' then GAC2.CODE else GAC2.EXPORTCODE end, " & _
            "case when GAC3.ExportCode='' then GAC3.CODE else GAC3.EXPORTCODE end, " & _
            "case when GAC4.ExportCode='' then GAC4.CODE else GAC4.EXPORTCODE end, " & _
            "case when GAC5.ExportCode='' then GAC5.CODE else GAC5.EXPORTCODE end,"
        GROUPCLAUSE = GROUPCLAUSE & "case when PD.ExportCode='' then PD.CODE else PD.EXPORTCODE end, " & _
            "case when PC.ExportCode='' then PC.CODE else PC.EXPORTCODE end," & _
                "case when DD.ExportCode='' then DD.CODE else DD.EXPORTCODE end, " & _
            "case when DC.ExportCode='' then DC.CODE else DC.EXPORTCODE end," & _
            "SD.code , SC.code "

        ORDERCLAUSE = "Order By B.DealDate,B.SourceDocNo,C.Code,cast(B.Description as nvarchar(4000))"

        Query = SELECTCLAUSE & FROMCLAUSE & WHERECLAUSE & GROUPCLAUSE & ORDERCLAUSE

        ' Only the query text and a static recordset type are passed; the result is counted here
        ' and read with FirstRec, NextRec and EOF below.
        LOCOBJ = mSAFConnect.Parent.InitObject( _
        Query, _
        , _
        , _
        , SAFRecordSetType.dbotStatic)
        ' An empty result shows a message and skips to the end without creating or touching the
        ' file.
        If LOCOBJ.Count = 0 Then
            mCallback.MsgBox(123, SStr(UIStrings.safStrings.str_DontExist), SAFMsgBoxStyle.ssmbExclamation + SAFMsgBoxStyle.ssmbOKOnly)
            GoTo [Continue]
        End If

        If Not mCallback Is Nothing Then

            mCallback.Notify(123, enuSAFNotifies.sSAFMove, "", 1)

            ' The progress total is the row count plus one, and the position is set to 1 before
            ' writing starts.
            mCallback.Notify(123, enuSAFNotifies.sSAFInit, "", LOCOBJ.Count + 1)
            mCallback.Notify(123, enuSAFNotifies.sSAFMove, "", 1)

        End If

        ' From here on a failing statement is skipped instead of jumping to errh, so errh only
        ' covers the steps above, up to the query and the progress setup. A file that cannot be
        ' opened or closed is reported through Messages.
        On Error Resume Next
        ' Answering No leaves the existing file untouched and ends the export without a success
        ' message.
        If System.IO.File.Exists(FileName) Then
            If mCallback.MsgBox(123, SStr(UIStrings.safStrings.str_OverwriteFile), vbQuestion + SAFMsgBoxStyle.ssmbYesNo) = SAFMsgBoxResult.ssmrNo Then
                GoTo [Continue]
            End If
        End If
        ' When CurrencyMode is "R", the user is asked to confirm an export calculated in the
        ' reference currency; No ends the export.
        If CStr(SAFObject.Field("CurrencyMode")) = "R" Then
            If mCallback.MsgBox(1, SStr(UIStrings.safStrings.str_CalculatedInRefCurrency), vbQuestion + SAFMsgBoxStyle.ssmbYesNo) = SAFMsgBoxResult.ssmrNo Then
                GoTo [Continue]
            End If
        End If

        ' False overwrites an existing file; text goes out in the system default encoding. If the
        ' file cannot be created, ObjFile stays Nothing and the error text in Messages later sends
        ' the run down the .err log path.
        ObjFile = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Default)
        If ObjFile Is Nothing Then Messages = Err.Description
        ' The import splits a file on CRLF, so every line ends in CRLF on any system.
        ObjFile.NewLine = vbCrLf

        ' IsOpen tells errh whether a file needs closing.
        IsOpen = True

        With LOCOBJ

            .FirstRec()

            ' A DealDate equal to 12/30/1899, the zero value of a VB date, is treated as missing.
            ' Only the first row is checked, and it is checked before the header is written, so
            ' leaving here keeps an empty file and shows no success message.
            If CDate(.Field("DealDate")) = #12/30/1899# Then
                mCallback.MsgBox(1, SStr(UIStrings.safStrings.str_ErrDateMissing), vbExclamation + SAFMsgBoxStyle.ssmbOKOnly)
                GoTo [Continue]
            End If

            ' The header joins the field names with ";", e.g. "DealDate;SourceDocNo;Currency;...",
            ' and Left$ then drops the trailing semicolon.
            For Each LOCFLD In .Fields
                LOCSTR = LOCSTR & LOCFLD.Name & ";"
            Next

            LOCSTR = Left$(LOCSTR, Len(LOCSTR) - 1)

            ObjFile.WriteLine(LOCSTR)

            LOCSTR = ""
            ' Loop Until checks EOF after the body; a first row exists because an empty result
            ' already left the function.
            Do
                For Each LOCFLD In .Fields
                    LOCSTR = LOCSTR & CheckValues(.Field(LOCFLD.Name)) & ";"
                Next
                LOCSTR = Left$(LOCSTR, Len(LOCSTR) - 1)
                ObjFile.WriteLine(LOCSTR)
                LOCSTR = ""
                .NextRec()
            Loop Until .EOF
        End With

' Reached by falling through after the last row; a failing Close puts its error text into
' Messages.
CloseTheFile:
        On Error Resume Next
        If Not ObjFile Is Nothing Then
            ObjFile.Close()
        End If
        If Err.Number <> 0 Then Messages = Err.Description

        IsOpen = False

        ' Success is shown only when no error text was collected.
        If Trim(Messages) = "" Then
            mCallback.MsgBox(1, SStr(UIStrings.safStrings.str_ExportOK), SAFMsgBoxStyle.ssmbOKOnly + SAFMsgBoxStyle.ssmbInformation)
        End If

        On Error Resume Next
        ' Collected errors are appended to FileName & ".err" under a heading with the current date
        ' and time, then shown in a modal message form.
        If Trim(Messages) <> "" Then
            ObjFile = New System.IO.StreamWriter(FileName & ".err", True)
            ObjFile.WriteLine("****** Errors " & Today & " " & TimeOfDay & " ******" & vbCrLf & Messages)
            ObjFile.Close()
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.sSAFText, " ")
                mCallback.Notify(124, enuSAFNotifies.sSAFShowHTML, "")
                Dim objfrm As New SAFCompNET.frmImpMessagesBase
                objfrm.Messages = Messages
                objfrm.ShowDialog()
                objfrm.Dispose()
                objfrm = Nothing
            End If
        End If
        ' Marks the run as finished; the GoTo below then skips errh.
        LOCCHECK = ""

        GoTo [Continue]

errh:
        ' Entered only from failures raised before On Error Resume Next. It closes any open file,
        ' then logs LOCCHECK and the error text to the .err file and shows them in a message box.
        LOCERR = Err.Description

        On Error Resume Next
        If IsOpen Then
            If Not ObjFile Is Nothing Then
                ObjFile.Close()
            End If
            IsOpen = False
        End If

        LOCOBJ = Nothing
        If LOCCHECK <> "" Then
            ObjFile = New System.IO.StreamWriter(FileName & ".err", True)
            ObjFile.WriteLine("****** Errors " & Today & " " & TimeOfDay & " ******" & vbCrLf & LOCCHECK & vbCrLf & LOCERR)
            ObjFile.Close()
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.sSAFText, " ")
                mCallback.MsgBox(124, LOCCHECK & vbCrLf & LOCERR, SAFMsgBoxStyle.ssmbOKOnly + SAFMsgBoxStyle.ssmbExclamation)
            End If
        End If

' Every path ends here. Closing an already closed StreamWriter does nothing, and Err.Clear keeps
' an error from this call out of the caller's Err.
[Continue]:

        On Error Resume Next
        If Not ObjFile Is Nothing Then
            ObjFile.Close()
        End If

        Err.Clear()

    End Function

    ''' <summary>
    ''' Reports success at once, showing no options.
    ''' </summary>
    Private Function ISAFImportExportNET_SetOptions(ByVal SAFObject As ISAFObject, ByVal Selection As Object) As Boolean Implements ISAFImportExportNET.SetOptions
        ISAFImportExportNET_SetOptions = True
    End Function

    ''' <summary>
    ''' Turns one field value into its text for the file. Blank values come back trimmed, so "  "
    ''' gives "". Text is quoted with inner quotes doubled, so He said "hi" becomes "He said
    ''' ""hi""", and a semicolon inside it stays within the quotes. Booleans become TRUE or FALSE;
    ''' Double and Decimal go through Vb6Format with "Fixed". Whole numbers, Single and Date pass
    ''' through CStr, which follows the current culture. A type with no case here, such as Short,
    ''' leaves RetVal Nothing and yields "".
    ''' </summary>
    Private Function CheckValues(ByVal Value As Object) As String
        Dim RetVal As Object = Nothing

        On Error Resume Next
        If Trim(Value) = "" Then
            RetVal = Trim(Value)
            GoTo [Continue]
        End If
        Select Case TypeName(Value)
            Case "String"
                RetVal = QMarks & Replace(Value, QMarks, """""") & QMarks
            Case "Boolean"
                If Value Then
                    RetVal = "TRUE"
                Else
                    RetVal = "FALSE"
                End If
            Case "Integer"
                RetVal = Value
            Case "Byte"
                RetVal = Value
            Case "Long"
                RetVal = Value
            Case "Double"
                RetVal = Vb6Format(Value, "Fixed")
            Case "Single"
                RetVal = Value
            Case "Date"
                RetVal = Value
            Case "Currency"
                RetVal = Vb6Format(Value, "Fixed")
            Case "Decimal"
                RetVal = Vb6Format(Value, "Fixed")
        End Select
[Continue]:
        CheckValues = CStr(RetVal)
    End Function

    ''' <summary>
    ''' Import is not provided: ImportData returns Nothing and ImportFileMask is empty.
    ''' </summary>
    Public Function ImportData(ByVal SAFConnect As ISAFConnect, ByVal FileName As String) As Object Implements ISAFImportExportNET.ImportData
        ImportData = Nothing
    End Function

    Public ReadOnly Property ImportFileMask() As String Implements ISAFImportExportNET.ImportFileMask
        Get
            ImportFileMask = ""
        End Get
    End Property

    ''' <summary>
    ''' Auto-implemented; stored for the host and not read elsewhere in this class.
    ''' </summary>
    Public Property IsNETPlugin As Boolean Implements ISAFImportExportNET.IsNETPlugin

    Public Property Mode As String Implements ISAFImportExportNET.Mode

End Class
