''' <summary>
''' Keeps a table of UI messages in English, Estonian and Russian, indexed by message ID and
''' language number. LoadSAFStrings must run first to size and fill the table. SStr then picks the
''' column given by the global gSAFLanguage and falls back to English when that slot is empty or the
''' language is outside 3 to 5. It also substitutes %s placeholders with its parameters.
''' </summary>
Friend Module UIStrings

''' <summary>
''' str_First and str_Last are bounds only; SStr rejects both, so new IDs must be added between
''' them.
''' </summary>
Public Enum safStrings
    str_First
    strFileMask
    str_ImpMessages
    str_ImpOK
    str_NotImported
    str_ReplaceRate
    str_ErrDataError
    str_ErrExportCodesNotFound
    str_ErrInvalidTableFormat
    str_ErrInsertRecord
    str_ErrManyInvoices
    str_ErrNoInvoice
    str_ErrNoCorrectRows
    str_ErrOpenFile
    str_CalculatedInRefCurrency
    str_NotFilled
    str_ExportOK
    str_ExportFailed
    str_OverwriteFile
    str_DontExist
    str_Export
    str_ErrAdd
    str_CompanyAdd
    str_ErrDateMissing
    str_Last
End Enum

''' <summary>
''' Read by SStr as the table column number; set by the plugin factory whenever a plugin is created.
''' </summary>
Public gSAFLanguage As SAFTypeLibNET.SAFLanguageEnum
Private strArray(,) As String

Public Sub LoadSAFStrings()
' One row for every safStrings value through str_Last. Only columns 3 to 5 (English, Estonian,
' Russian) are filled.
ReDim strArray(safStrings.str_Last, 5)

Map_Str(safStrings.strFileMask, "Bookings file (*%s.txt)|*%s.txt;*.*", "Kirjendite fail (*%s.txt)|*%s.txt;*.*")
Map_Str(safStrings.str_ImpMessages, "Import messages", "Impordi tulemused")
Map_Str(safStrings.str_ImpOK, "Import finished", "Import lõpetatud")
Map_Str(safStrings.str_NotImported, "Records not imported", "Importimata kirjed")
Map_Str(safStrings.str_ReplaceRate, "Do You want to replace fixed rates?", "Kas asendada kontrollkursid?")
Map_Str(safStrings.str_ErrDataError, "Data import error: ", "Viga andmete impordil: ")
Map_Str(safStrings.str_ErrExportCodesNotFound, "Export codes for %s not found", "Puuduvad %s koodid")
Map_Str(safStrings.str_ErrInvalidTableFormat, "Import table in wrong format", "Imporditavad andmed on vale struktuuriga")
Map_Str(safStrings.str_ErrInsertRecord, "Error on inserting record!", "Viga kirje lisamisel!")
 Map_Str(safStrings.str_ErrNoCorrectRows, "Import file does not contain correct records!", "Imporditav fail ei sisalda õigeid kirjeid!")
Map_Str(safStrings.str_ErrOpenFile, "Error opening import file!", "Viga impordifaili avamisel!")
Map_Str(safStrings.str_ExportOK, "Export finished", "Eksportimine lõpetatud")
Map_Str(safStrings.str_ExportFailed, "Export failed", "Eksportimine ebaõnnestus. Ühtegi dokumenti pole eksporditud.")
Map_Str(safStrings.str_OverwriteFile, "File already exists. Overwrite?", "Selline fail on juba olemas, kas kirjutada üle?")
Map_Str(safStrings.str_DontExist, "Report has no data.", "Andmed puuduvad.")
Map_Str(safStrings.str_Export, "Exporting data... ", "Andmete eksportimine...")
Map_Str(safStrings.str_ErrDateMissing, "Docdate or/and dealdate is missing!", "Kuupäev ja/või tehingu kuupäev puudub!")
Map_Str(safStrings.str_ErrAdd, "Can not add! Missing ", " Lisamine ebaõnnestus! Puudub ")
Map_Str(safStrings.str_CompanyAdd, "Company added - %s", "Firma lisatud - %s")
Map_Str(safStrings.str_CalculatedInRefCurrency, "Report is calculated in reference currency. Are you sure?", "Aruanne on arvutatud arvestusvaluutas. Kas olete kindel, et tahate eksportida?")
End Sub

''' <summary>
''' Example: strFileMask with one parameter "_A" splits into three pieces and is rebuilt as
''' "Bookings file (*_A.txt)|*.txt;*.*". Placeholders beyond the parameter count become empty, while
''' surplus parameters are appended after the last piece.
''' </summary>
Public Function SStr( ByVal sID As safStrings, ParamArray Params() As Object) As String
Dim s As String ="", i As Integer, n As Integer, v() As String

' IDs outside the open range, including both sentinels, yield an empty string.
If sID > safStrings.str_First And sID < safStrings.str_Last Then
  If gSAFLanguage >= 3 And gSAFLanguage <= 5 Then
    s = strArray(sID, gSAFLanguage)
  End If
  If Len(s) = 0 Then s = strArray(sID, 3)
  ' Without parameters the text is returned unchanged with any %s left in place; an empty
  ' ParamArray has upper bound -1.
  If UBound(Params) >= 0 Then
    ' vbTextCompare lets "%S" split as well.
    v = Split(s, "%s", , vbTextCompare)
    s = ""
    n = UBound(Params)
    ' Looping to the larger bound keeps every text piece and every parameter.
    If UBound(v) > n Then n = UBound(v)
    For i = 0 To n
      If i <= UBound(v) Then s = s & v(i)
      If i <= UBound(Params) Then s = s & CStr(Params(i))
    Next i
  End If
Else
  s = ""
End If

SStr = s
End Function

''' <summary>
''' Empty Estonian or Russian text falls back to English, so a mapped ID has no empty column for
''' SStr to hit.
''' </summary>
Private Sub Map_Str(ByRef sID As safStrings, ByRef s_Eng As String, _
ByRef s_Est As String, Optional ByRef s_Rus As String = "")

  strArray(sID, 3) = s_Eng
  strArray(sID, 4) = If(Len(s_Est) > 0, s_Est, s_Eng)
  strArray(sID, 5) = If(Len(s_Rus) > 0, s_Rus, s_Eng)

End Sub
End Module
