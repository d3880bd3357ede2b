' Acts as the plugin factory and catalogue for a bookings import plugin and a bookings export
' plugin. Construction loads the shared localized string table. CreatePlugin stores the requested
' language in module-wide state and builds the plugin that matches a name. PluginTypes reports
' each plugin's class name, replaced class, kind, supported SAF types and per-language
' descriptions, and Option Compare Text makes the name match case-insensitive.
Option Compare Text
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.SAFTypeLibNET

Public Class DefaultPlugin
    Implements ISAFPluginNET
    ''' <summary>
    ''' Fills the string table that SStr reads, so messages can be looked up by any plugin this
    ''' class later creates.
    ''' </summary>
    Private Sub Class_Initialize()
        Call LoadSAFStrings()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub
    Private Function ISAFPluginNET_CreatePlugin(ByVal Name As String, Optional ByVal Language As SAFLanguageEnum = SAFLanguageEnum.safLngDefault) As ISAFImportExportNET Implements ISAFPluginNET.CreatePlugin
        ' The language is a module-wide global, so each call changes the message language for all
        ' later SStr calls, not only for the plugin returned here.
        gSAFLanguage = Language
        Dim p As ISAFImportExportNET = Nothing
        ' Matching ignores case, so "bookimp" also gives a BookImp; an unrecognised name falls
        ' through and Nothing is returned.
        Select Case Name
            Case "BookImp"
                p = New BookImp()
            Case "BookExp"
                p = New BookExp()
        End Select
        Return p
    End Function

    Private Function ISAFPluginNET_PluginTypes() As HashSet(Of IPluginTypeInfoNET) Implements ISAFPluginNET.PluginTypes
        Dim hash As New HashSet(Of IPluginTypeInfoNET)
        Dim info As IPluginTypeInfoNET = New PluginTypeInfoNET
        With info
            .ClassName = "SAFBookImpExpNET.BookImp"
            .ClassToReplace = "SAFBookImpExp.BookImp"
            .PluginType = SAFPluginTypeEnum.safPTImportExport
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("BDBOOKINGO")
            .Description = New Dictionary(Of SAFLanguageEnum, String)
            .Description.Add(SAFLanguageEnum.safLngDefault, "SAF kirjendite import (TXT)")
            .Description.Add(SAFLanguageEnum.safLng_EE, "SAF kirjendite import (TXT)")
            .Description.Add(SAFLanguageEnum.safLng_UK, "SAF bookings import (TXT)")
        End With
        hash.Add(info)
        info = Nothing
        ' A fresh object is required because the set already holds a reference to the first entry,
        ' and refilling that object would overwrite it.
        info = New PluginTypeInfoNET
        With info
            .ClassName = "SAFBookImpExpNET.BookExp"
            .ClassToReplace = "SAFBookImpExp.BookExp"
            .PluginType = SAFPluginTypeEnum.safPTExport
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("BPBooking")
            .Description = New Dictionary(Of SAFLanguageEnum, String)
            .Description.Add(SAFLanguageEnum.safLngDefault, "SAF kirjendite export (TXT)")
            .Description.Add(SAFLanguageEnum.safLng_EE, "SAF kirjendite eksport (TXT)")
            .Description.Add(SAFLanguageEnum.safLng_UK, "SAF bookings export (TXT)")
        End With
        hash.Add(info)
        Return hash
    End Function


End Class
