' Opens (or creates) Esempio.xml beside the exe, writes Generale\Saluto, saves, reads it back
' through a fresh handler and prints it. The value is the first argument, or "Ciao".
' The path is joined with "\" as the library expects: on Linux run it with MONO_IOMAP=all.
Module Program

    Function Main(ByVal args() As String) As Integer
        Dim Valore As String = "Ciao"
        If args.Length > 0 Then Valore = args(0)

        Dim Cartella As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        Dim Impostazioni As New XmlHandler.XmlHandler
        Impostazioni.NomeCompletoFileXML = Cartella & "\Esempio.xml"

        If Impostazioni.ApriFile("Impostazioni") Then
            Console.WriteLine("Opened " & Impostazioni.NomeCompletoFileXML)
        Else
            Console.WriteLine("Created " & Impostazioni.NomeCompletoFileXML)
        End If

        Impostazioni.ScriviNodo("Generale", "Saluto", Valore)
        If Not Impostazioni.SalvaFile() Then
            Console.WriteLine("Could not save the file")
            Return 1
        End If

        Dim Rilettura As New XmlHandler.XmlHandler
        Rilettura.NomeCompletoFileXML = Impostazioni.NomeCompletoFileXML
        Rilettura.ApriFile("Impostazioni")
        Dim Letto As String = Rilettura.LeggiNodo("Generale", "Saluto", "(missing)")
        Console.WriteLine("Generale\Saluto = " & Letto)
        If Letto = Valore Then Return 0 Else Return 1
    End Function

End Module
