Imports System.Reflection
Imports System.Resources

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts ELH the way Sub Main does (settings file, resources, culture), on a settings file in a
' temp folder, and opens a log through frmStorico's own conversion.
Public Module Program
    Public Folder As String
    Private started As Boolean

    Public Sub Start()
        If started Then Return
        started = True
        Folder = Path.Combine(Path.GetTempPath(), "elh-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        GetType(frmStorico).Assembly.GetType("ELH.Main").GetMethod("InizializzaVariabili", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        CNF.NomeCompletoFileXML = Folder & "\ELH.xml"
        CNF.ApriFile("")
        gR = New ResourceManager("ELH.RisorseH", GetType(frmStorico).Assembly)
        ci = Threading.Thread.CurrentThread.CurrentUICulture
        fHIS.Show()
        Application.DoEvents()
    End Sub

    ' Writes a log with three variables (A, A, D unless types says otherwise), one sample every 10 s.
    Public Function WriteLog(ByVal name As String, ByVal samples As Integer, Optional ByVal header As String = "Version;2.10", Optional ByVal names As String = "Oven;Water;Pump", Optional ByVal types As String = "A;A;D") As String
        Start()
        Dim file As String = Path.Combine(Folder, name)
        Dim t0 As New Date(2026, 12, 15, 10, 0, 0)
        Dim lines As New List(Of String) From {header, "Date;Time;" & names, "Type;;" & types}
        For i As Integer = 0 To samples - 1
            Dim t As Date = t0.AddSeconds(10 * i)
            lines.Add(Format(t, Formats.f_DateShort) & ";" & Format(t, Formats.f_TimeLong) & ";" & CStr(100 + i) & ";" & CStr(i / 4) & ";" & CStr(i Mod 2))
        Next
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ' Opens a log as mnuOpen_Click does after its dialog, then Zoom 100% draws the whole log.
    Public Sub OpenLog(ByVal file As String)
        Assert.True(fHIS.SourceFileCopy(file))
        Assert.True(fHIS.FileConvert(fHIS_TempName()))
        setGraphVars()
        refreshGraph()
        AggiornaLegenda()
        fHIS.mnuZoom100.PerformClick()
    End Sub

    ' Opens a log through File > Open, its dialog answered as a user would.
    Public Sub OpenThroughTheMenu(ByVal file As String)
        WhenShown(Of Form)(Sub(f)
                               For Each c As Control In f.Controls
                                   If TypeOf c Is ComboBox AndAlso c.Text.StartsWith("*.") Then c.Text = file
                               Next
                               For Each c As Control In f.Controls
                                   If TypeOf c Is Button AndAlso c.Text = "Open" Then CType(c, Button).PerformClick()
                               Next
                           End Sub)
        fHIS.mnuOpen.PerformClick()
    End Sub

    Public Function fHIS_TempName() As String
        Return Path.GetTempPath & "~tmpELsrg.tmp"
    End Function

    ' Moves the chart's cursor to a sample, as a drag over the chart does.
    Public Sub MoveCursor(ByVal sample As Integer)
        Dim x As Double = dataReaded.dateFirst.AddSeconds(10 * sample).ToOADate
        fHIS.grG1.DataCursorX = x
        CallPrivate(fHIS, "grG1_cstDataCursorChanged", x)
    End Sub

    ' Calls a private member of frmStorico, as its event wiring does.
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ' Reads a private field, e.g. frmStorico's fBAND.
    Public Function GetPrivate(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ' Runs act on the first shown form of type T from a timer of the UI thread, so that a modal
    ' dialog opened next can be driven as a user would. The form is closed afterwards if act
    ' left it open. Disposing the timer returned gives up waiting.
    Public Function WhenShown(Of T As Form)(ByVal act As Action(Of T)) As System.Windows.Forms.Timer
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If TypeOf f Is T AndAlso f.Visible AndAlso f IsNot fHIS Then
                                        tm.Stop()
                                        Try
                                            act(DirectCast(f, T))
                                        Catch ex As Exception
                                        End Try
                                        If f.Visible Then f.Close()
                                        Return
                                    End If
                                Next
                            End Sub
        tm.Start()
        Return tm
    End Function
End Module
