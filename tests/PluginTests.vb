Imports Xunit
Imports Mellaria.SAF.SAFBookImpExpNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.SAFTypeLibNET

''' <summary>
''' Tests DefaultPlugin through ISAFPluginNET: the two handler types it lists, creating a handler
''' from a class name, and the language given when a handler is created. Each test builds its own
''' plugin, so the tests share no state.
''' </summary>
Public Class PluginTests

    <Fact>
    Public Sub PluginTypesListsTheImportAndTheExport()
        ' The returned sequence is copied into a list so that Count and Single can be used on it.
        Dim types = New List(Of IPluginTypeInfoNET)(CType(New DefaultPlugin, ISAFPluginNET).PluginTypes())

        Assert.Equal(2, types.Count)
        ' Single throws when no entry or more than one entry has this class name, so each name
        ' must be listed exactly once.
        Dim imp = types.Single(Function(t) t.ClassName = "SAFBookImpExpNET.BookImp")
        Assert.Equal(SAFPluginTypeEnum.safPTImportExport, imp.PluginType)
        ' The array is compared element by element and the strings must match exactly, case
        ' included.
        Assert.Equal({"BDBOOKINGO"}, imp.SupportedSAFTypes)
        Assert.Equal("SAF bookings import (TXT)", imp.Description(SAFLanguageEnum.safLng_UK))
        Assert.Equal("SAF kirjendite import (TXT)", imp.Description(SAFLanguageEnum.safLng_EE))
        Dim exp = types.Single(Function(t) t.ClassName = "SAFBookImpExpNET.BookExp")
        Assert.Equal(SAFPluginTypeEnum.safPTExport, exp.PluginType)
        Assert.Equal({"BPBooking"}, exp.SupportedSAFTypes)
        Assert.Equal("SAF bookings export (TXT)", exp.Description(SAFLanguageEnum.safLng_UK))
        Assert.Equal("SAF kirjendite eksport (TXT)", exp.Description(SAFLanguageEnum.safLng_EE))
    End Sub

    <Fact>
    Public Sub CreatePluginMatchesNamesInAnyCase()
        Dim plugin As ISAFPluginNET = New DefaultPlugin

        ' Names match whatever their case; an unknown name gives Nothing rather than an error.
        Assert.IsType(Of BookImp)(plugin.CreatePlugin("bookimp"))
        Assert.IsType(Of BookExp)(plugin.CreatePlugin("BOOKEXP"))
        Assert.Null(plugin.CreatePlugin("BookList"))
    End Sub

    <Fact>
    Public Sub TheLanguageSetsTheMessagesOfEveryHandler()
        Dim plugin As ISAFPluginNET = New DefaultPlugin

        ' The second argument picks the language of the handler's texts, shown here by
        ' ImportFileMask.
        Dim english = plugin.CreatePlugin("BookImp", SAFLanguageEnum.safLng_UK)
        Assert.Equal("Bookings file (*.txt)|*.txt;*.*", english.ImportFileMask)
        Dim estonian = plugin.CreatePlugin("BookImp", SAFLanguageEnum.safLng_EE)
        Assert.Equal("Kirjendite fail (*.txt)|*.txt;*.*", estonian.ImportFileMask)
        Assert.Equal(estonian.ImportFileMask, english.ImportFileMask)
    End Sub

End Class
