Imports Xunit
Public Class SmokeTest
    <Fact> Public Sub Version()
        Dim x As New XmlHandler.XmlHandler
        Assert.Contains(".", x.Dll_Version)
    End Sub
End Class
