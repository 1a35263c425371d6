Imports System.IO
Imports System.Xml
Imports Xunit

' Each test works in its own temp folder; the file names are joined with "\" as the program does,
' so the runner must be started with MONO_IOMAP=all on Linux.
Public Class XmlHandlerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test class instance gets a new folder, and xUnit makes one instance per test. Dispose
    ''' removes the folder with its contents.
    ''' </summary>
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "xh" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Cartella)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Cartella, True)
    End Sub

    ''' <summary>
    ''' ApriFile creates a missing file, so each test starts from a root with no children.
    ''' </summary>
    Private Function Apri(nomeFile As String, Optional root As String = "") As XmlHandler.XmlHandler
        Dim x As New XmlHandler.XmlHandler
        x.NomeCompletoFileXML = Cartella & "\" & nomeFile
        x.ApriFile(root)
        Return x
    End Function

    <Theory>
    <InlineData("", "settings.xml")>
    <InlineData("configuration", "configuration")>
    Public Sub ApriFile_CreatesMissingFileWithRootOnly_ThenLoadsIt(root As String, atteso As String)
        Dim x As New XmlHandler.XmlHandler
        x.NomeCompletoFileXML = Cartella & "\settings.xml"
        ' False means the file was missing and has been created. With no root given, the root is
        ' named after the file, "settings.xml".
        Assert.False(x.ApriFile(root))
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(Cartella, "settings.xml"))
        Assert.Equal(atteso, doc.DocumentElement.Name)
        Assert.False(doc.DocumentElement.HasChildNodes)

        Dim y As New XmlHandler.XmlHandler
        y.NomeCompletoFileXML = x.NomeCompletoFileXML
        ' A second handler finds the file and returns True.
        Assert.True(y.ApriFile(root))
        Assert.Equal(atteso, y.DocumentoXML.DocumentElement.Name)
    End Sub

    <Fact>
    Public Sub ApriFile_LeavesUnreadableFileUntouched()
        ' "<bad>" is never closed, so it does not load. The file must not be rewritten with a new
        ' root.
        File.WriteAllText(Path.Combine(Cartella, "bad.xml"), "<bad>")
        Dim x As New XmlHandler.XmlHandler
        x.NomeCompletoFileXML = Cartella & "\bad.xml"
        Assert.False(x.ApriFile())
        Assert.Equal("<bad>", File.ReadAllText(Path.Combine(Cartella, "bad.xml")))
    End Sub

    <Fact>
    Public Sub SalvaFile_WritesDocument_OrFailsOnMissingFolder()
        Dim x = Apri("settings.xml")
        x.ScriviNodo("Generale", "Lingua", "it")
        Assert.True(x.SalvaFile())
        Assert.Equal("it", Apri("settings.xml").LeggiNodo("Generale", "Lingua", "?"))

        ' The folder "nessuna" does not exist, so SalvaFile returns False.
        x.NomeCompletoFileXML = Cartella & "\nessuna\settings.xml"
        Assert.False(x.SalvaFile())
    End Sub

    <Fact>
    Public Sub ScriviLeggiCancellaNodo_OnNestedPath()
        Dim x = Apri("settings.xml")
        Assert.True(x.ScriviNodo("Generale\Sub", "Chiave", "uno"))
        ' Leading and trailing "\" are ignored, so the same node is found and its value replaced.
        ' Only one Chiave exists afterwards.
        Assert.True(x.ScriviNodo("\Generale\Sub\", "Chiave", "due"))
        ' The XPath starts at the root, which is named after the file.
        Assert.Equal(1, x.DocumentoXML.SelectNodes("settings.xml/Generale/Sub/Chiave").Count)
        Assert.Equal("due", x.LeggiNodo("Generale\Sub", "Chiave", "?"))
        Assert.Equal("?", x.LeggiNodo("Generale\Altro", "Chiave", "?"))

        Assert.True(x.CancellaNodo("Generale\Sub", "Chiave"))
        Assert.Equal("?", x.LeggiNodo("Generale\Sub", "Chiave", "?"))
        ' Deleting a key that is gone, or a key under a missing section, returns False.
        Assert.False(x.CancellaNodo("Generale\Sub", "Chiave"))
        Assert.False(x.CancellaNodo("Generale\Altro", "Chiave"))
    End Sub

    <Fact>
    Public Sub Nodo_RefusesEmptySectionOrKey()
        Dim x = Apri("settings.xml")
        ' An empty section or an empty key is refused, and nothing is added under the root.
        Assert.False(x.ScriviNodo("", "Chiave", "v"))
        Assert.False(x.ScriviNodo("Generale", "", "v"))
        Assert.False(x.DocumentoXML.DocumentElement.HasChildNodes)
        x.ScriviNodo("Generale", "Chiave", "v")
        Assert.Equal("?", x.LeggiNodo("", "Chiave", "?"))
        Assert.False(x.CancellaNodo("Generale", ""))
        Assert.Equal("v", x.LeggiNodo("Generale", "Chiave", "?"))
    End Sub

    <Fact>
    Public Sub AppConfig_AddReplaceReadRemove()
        Dim x = Apri("app.config", "configuration")
        Assert.True(x.AppConfig_ScriviNodo("a", "1"))
        Assert.True(x.AppConfig_ScriviNodo("b", "2"))
        ' Writing "a" again replaces its value in place, so there are three add elements and "a"
        ' is still first.
        Assert.True(x.AppConfig_ScriviNodo("a", "3"))
        ' The value holds &, < and quotes, which must come back unchanged after saving and
        ' reloading.
        Assert.True(x.AppConfig_ScriviNodo("c", "x & <""y"">"))
        x.SalvaFile()

        Dim y = Apri("app.config", "configuration")
        Dim adds = y.DocumentoXML.SelectNodes("configuration/appSettings/add")
        Assert.Equal(3, adds.Count)
        Assert.Equal("a", adds(0).Attributes("key").Value)
        Assert.Equal("3", y.AppConfig_LeggiNodo("a", "?"))
        Assert.Equal("2", y.AppConfig_LeggiNodo("b", "?"))
        Assert.Equal("x & <""y"">", y.AppConfig_LeggiNodo("c", "?"))

        Assert.True(y.AppConfig_CancellaNodo("a"))
        Assert.Equal("?", y.AppConfig_LeggiNodo("a", "?"))
        Assert.False(y.AppConfig_CancellaNodo("a"))
    End Sub

    <Fact>
    Public Sub AppConfig_FailsWithoutConfigurationRoot()
        Dim x = Apri("settings.xml")
        ' Without a configuration root, every AppConfig write and delete fails and reads return
        ' the default.
        Assert.False(x.AppConfig_ScriviNodo("a", "1"))
        Assert.Equal("?", x.AppConfig_LeggiNodo("a", "?"))
        Assert.False(x.AppConfig_CancellaNodo("a"))
        ' An empty key is refused even with the right root.
        Assert.False(Apri("app.config", "configuration").AppConfig_ScriviNodo("", "1"))
    End Sub

    <Fact>
    Public Sub LeggiAttributiNodo_ReturnsNamesAndValues()
        File.WriteAllText(Path.Combine(Cartella, "attr.xml"),
            "<attr.xml><Trend><Var1 colore=""rosso"" spessore=""2"" /></Trend></attr.xml>")
        Dim x = Apri("attr.xml")
        Dim r = x.LeggiAttributiNodo("Trend", "Var1")
        ' Row 0 holds the attribute names and row 1 their values, in document order.
        Assert.Equal(New String(,) {{"colore", "spessore"}, {"rosso", "2"}}, r)
        ' Returns Nothing when either the key or the section is missing.
        Assert.Null(x.LeggiAttributiNodo("Trend", "Var2"))
        Assert.Null(x.LeggiAttributiNodo("Altro", "Var1"))
    End Sub

    <Fact>
    Public Sub Dll_Version_IsMajorDotMinorBuild()
        Dim fv = FileVersionInfo.GetVersionInfo(GetType(XmlHandler.XmlHandler).Assembly.Location)
        ' The version is the major, minor and build parts of the file version, without the
        ' revision.
        Assert.Equal(fv.FileMajorPart & "." & fv.FileMinorPart & "." & fv.FileBuildPart, New XmlHandler.XmlHandler().Dll_Version)
    End Sub
End Class
