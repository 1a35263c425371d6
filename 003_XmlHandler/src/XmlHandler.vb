Imports System.Xml
Public Class XmlHandler
	Public NomeCompletoFileXML As String = ""
	Public DocumentoXML As XmlDocument
	Public NomeXML As String = ""
	Private Root1stLevel As String = ""

	Public Function ApriFile(Optional ByVal nomeRootDiPrimoLivello As String = "") As Boolean
		DocumentoXML = New XmlDocument
		' This is the text after the last backslash, or the whole string if there is none. For
		' example, C:\cfg\app.xml gives app.xml. Without a root argument, that name becomes the
		' root element's name.
		NomeXML = NomeCompletoFileXML.Substring(NomeCompletoFileXML.LastIndexOf("\") + 1)
		If nomeRootDiPrimoLivello = "" Then
			Root1stLevel = NomeXML
		Else
			Root1stLevel = nomeRootDiPrimoLivello
		End If
		Try
			DocumentoXML.Load(NomeCompletoFileXML)
			Return True
		Catch ex As Exception
			' This runs only when the file is missing. The file is then created holding just the
			' empty root element. The method still returns False, and DocumentoXML keeps that
			' empty root. A file that exists but fails to parse is left untouched.
			If System.IO.File.Exists(NomeCompletoFileXML) = False Then
				DocumentoXML.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><" & Root1stLevel & "></" & Root1stLevel & ">")
				DocumentoXML.Save(NomeCompletoFileXML)
			End If
			Return False
		End Try
	End Function

	Public Function SalvaFile() As Boolean
		'Prova a salvare il file XML
		Try
			DocumentoXML.Save(NomeCompletoFileXML)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	Public Function AppConfig_ScriviNodo(ByVal Chiave As String, ByVal Valore As String) As Boolean
		'Prova a scrivre un nodo
		If Chiave = "" Then Return False

		Dim IsolaXmlAppConfig As String = "appSettings"
		Dim NodoXmlAppConfig As String = "add"

		' This requires a root element named configuration. Without one, Configuration is Nothing,
		' the next call throws, and the method returns False.
		Try

			'Apre la sezione "Configuration"
			Dim Configuration As XmlNode = DocumentoXML.SelectSingleNode("configuration")

			'Verifica ora se esiste la sezione <appSettings>... </appSettings>" se no la crea
			If Configuration.SelectSingleNode(IsolaXmlAppConfig) Is Nothing Then
				Dim EleSezione1 As XmlElement = DocumentoXML.CreateElement(IsolaXmlAppConfig)
				Configuration.AppendChild(EleSezione1)
			End If


			Configuration = Configuration.SelectSingleNode(IsolaXmlAppConfig)


			Dim Attributo As XmlNode

			Dim NewElement As XmlElement = DocumentoXML.CreateElement(NodoXmlAppConfig)

			Attributo = DocumentoXML.CreateNode(XmlNodeType.Attribute, "key", "")
			Attributo.Value = Chiave
			NewElement.Attributes.SetNamedItem(Attributo)

			Attributo = DocumentoXML.CreateNode(XmlNodeType.Attribute, "value", "")
			Attributo.Value = Valore
			NewElement.Attributes.SetNamedItem(Attributo)

			' The key is inserted into the XPath text as it is. A key containing a double quote
			' makes the expression invalid, which ends in the Catch and returns False.
			If Configuration.SelectSingleNode(NodoXmlAppConfig & "[@key=""" & Chiave & """]") Is Nothing Then
				'Se non esiste, lo aggiunge
				Configuration.AppendChild(NewElement)
				Return True
			Else
				'se esiste lo aggiorna
				Dim OldElement As XmlNode = Configuration.SelectSingleNode(NodoXmlAppConfig & "[@key=""" & Chiave & """]")
				' The whole element is replaced, so any other attributes of the old add element
				' are lost. The position among siblings is kept.
				Configuration.ReplaceChild(NewElement, OldElement)
				Return True
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function

	Public Function AppConfig_CancellaNodo(ByVal Chiave As String) As Boolean
		'Prova a cancellare un nodo
		If Chiave = "" Then Return False

		Dim IsolaXmlAppConfig As String = "appSettings"
		Dim NodoXmlAppConfig As String = "add"

		Try

			'Apre la sezione "Configuration"
			Dim Configuration As XmlNode = DocumentoXML.SelectSingleNode("configuration")


			' When the section or key is missing, execution falls past End Try and the Boolean
			' default False is returned.
			If Not Configuration.SelectSingleNode(IsolaXmlAppConfig) Is Nothing Then
				Configuration = Configuration.SelectSingleNode(IsolaXmlAppConfig)
				If Not Configuration.SelectSingleNode(NodoXmlAppConfig & "[@key=""" & Chiave & """]") Is Nothing Then
					Dim OldElement As XmlNode = Configuration.SelectSingleNode(NodoXmlAppConfig & "[@key=""" & Chiave & """]")
					Configuration.RemoveChild(OldElement)
					Return True
				End If
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function
	Public Function AppConfig_LeggiNodo(ByVal Chiave As String, ByVal Valore As String) As String
		'Prova a leggere un nodo

		Dim IsolaXmlAppConfig As String = "appSettings"
		Dim NodoXmlAppConfig As String = "add"

		Try

			'Apre la sezione "Configuration"
			Dim Configuration As XmlNode = DocumentoXML.SelectSingleNode("configuration")

			'Verifica ora se esiste la sezione <appSettings>... </appSettings>" se no ritorna il valore predefinito
			If Configuration.SelectSingleNode(IsolaXmlAppConfig) Is Nothing Then
				Return Valore
			End If

			Configuration = Configuration.SelectSingleNode(IsolaXmlAppConfig)

			If Configuration.SelectSingleNode(NodoXmlAppConfig & "[@key=""" & Chiave & """]") Is Nothing Then
				Return Valore
			Else
				'se esiste lo legge
				Dim Element As XmlNode = Configuration.SelectSingleNode(NodoXmlAppConfig & "[@key=""" & Chiave & """]")
				' The value attribute comes back unescaped. Without one, Attributes("value") is
				' Nothing, so the call throws and the Catch returns the default.
				Return Element.Attributes("value").Value
			End If
		Catch ex As Exception
			Return Valore
		End Try
	End Function
	Public Function LeggiNodo(ByVal Isola As String, ByVal Chiave As String, ByVal Predefinito As String) As String
		'Prova a leggere un nodo
		If Isola = "" Or Chiave = "" Then Return Predefinito

		' Any error jumps to Oops and returns Predefinito.
		On Error GoTo Oops

		'Rimuove i caratteri \ all'inizio ed alla fine della stringa
		Isola = Isola.Trim("\"c)

		'Suddivide il percorso logico (Isola senza la chiave in fondo) in Array usando come delimitatore il \
		Dim Sezione() As String = Isola.Split("\"c)

		Dim NodoNavigazione As XmlNode
		' Navigation starts from the root element set by ApriFile, so ApriFile must run first.
		' Each path segment is a child element name, and only the first match is followed. For
		' example, \Db\Conn\ becomes Db, Conn.
		NodoNavigazione = DocumentoXML.SelectSingleNode(Root1stLevel)

		Dim Ciclo As Integer
		'semplice ricerca
		For Ciclo = 0 To Sezione.Length - 1
			If NodoNavigazione.SelectSingleNode(Sezione(Ciclo)) Is Nothing Then
				Return Predefinito
			End If
			NodoNavigazione = NodoNavigazione.SelectSingleNode(Sezione(Ciclo))
		Next

		'verifica l'esistenza del nodo voluto
		If NodoNavigazione.SelectSingleNode(Chiave) Is Nothing Then
			Return Predefinito
		Else
			'Se lo trova, leggo il valore salvato... ritorno il valore
			NodoNavigazione = NodoNavigazione.SelectSingleNode(Chiave)
			Return NodoNavigazione.InnerText
		End If

Oops:
		Return Predefinito

	End Function

	Public Function ScriviNodo(ByVal Isola As String, ByVal Chiave As String, ByVal Valore As String) As Boolean
		'Prova a scriver un nodo
		If Isola = "" Or Chiave = "" Then Return False

		'Prova a scrivere il nodo richiesto
		Try
			'Rimuove i caratteri \ all'inizio ed alla fine della stringa
			Isola = Isola.Trim("\"c)

			'Suddivide il percorso logico (Isola senza la chiave in fondo) in Array usando come delimitatore il \
			Dim Sezione() As String = Isola.Split("\"c)

			Dim NodoNavigazione As XmlNode
			Dim Sottonodo As XmlNode
			NodoNavigazione = DocumentoXML.SelectSingleNode(Root1stLevel)

			Dim Ciclo As Integer
			'semplice ricerca
			For Ciclo = 0 To Sezione.Length - 1
				If NodoNavigazione.SelectSingleNode(Sezione(Ciclo)) Is Nothing Then
					'Se non lo trova, lo aggiunge
					Sottonodo = DocumentoXML.CreateElement(Sezione(Ciclo))
					NodoNavigazione.AppendChild(Sottonodo)
				End If
				NodoNavigazione = NodoNavigazione.SelectSingleNode(Sezione(Ciclo))
			Next

			' Replacing the element drops any children or attributes of the old node. Changes stay
			' in memory until SalvaFile is called.
			Dim EleChiave As XmlElement = DocumentoXML.CreateElement(Chiave)
			EleChiave.InnerText = Valore

			If NodoNavigazione.SelectSingleNode(Chiave) Is Nothing Then
				NodoNavigazione.AppendChild(EleChiave)
				Return True
			Else
				Dim OldElement As XmlNode = NodoNavigazione.SelectSingleNode(Chiave)
				NodoNavigazione.ReplaceChild(EleChiave, OldElement)
				Return True
			End If
		Catch ex As Exception
			Return False
		End Try

	End Function

	Public Function CancellaNodo(ByVal Isola As String, ByVal Chiave As String) As Boolean
		'Prova a cancellare un nodo
		If Isola = "" Or Chiave = "" Then Return False

		'Prova a cancellare il nodo richiesto
		Try
			'Rimuove i caratteri \ all'inizio ed alla fine della stringa
			Isola = Isola.Trim("\"c)

			'Suddivide il percorso logico (Isola senza la chiave in fondo) in Array usando come delimitatore il \
			Dim Sezione() As String = Isola.Split("\"c)

			Dim NodoNavigazione As XmlNode
			NodoNavigazione = DocumentoXML.SelectSingleNode(Root1stLevel)

			Dim Ciclo As Integer
			'semplice ricerca
			For Ciclo = 0 To Sezione.Length - 1
				If NodoNavigazione.SelectSingleNode(Sezione(Ciclo)) Is Nothing Then
					' Exit Function returns the default False. The empty Catch below also ends in
					' False.
					Exit Function
				End If
				NodoNavigazione = NodoNavigazione.SelectSingleNode(Sezione(Ciclo))
			Next

			If NodoNavigazione.SelectSingleNode(Chiave) Is Nothing Then
				Exit Function
			Else
				Dim OldElement As XmlNode = NodoNavigazione.SelectSingleNode(Chiave)
				NodoNavigazione.RemoveChild(OldElement)
				Return True
			End If
		Catch ex As Exception
		End Try
	End Function

	Public ReadOnly Property Dll_Version() As String
		Get
			Dim VersionPart As Integer
			Dim Result As String

			VersionPart = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart
			' For example, 1.2.3 yields "1.2.3".
			Result = VersionPart.ToString & "."
			VersionPart = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart
			Result = Result & VersionPart.ToString
			VersionPart = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
			Result = Result & "." & VersionPart.ToString
			Return Result
		End Get
	End Property

	Public Function LeggiAttributiNodo(ByVal Isola As String, ByVal Chiave As String) As String(,)
		'Prova a leggere gli attributi di un Nodo
		If Chiave = "" Then Return Nothing

		On Error GoTo Oops
		'Rimuove i caratteri \ all'inizio ed alla fine della stringa
		Isola = Isola.Trim("\"c)

		'Suddivide il percorso logico (Isola senza la chiave in fondo) in Array usando come delimitatore il \
		Dim Sezione() As String = Isola.Split("\"c)

		Dim NodoNavigazione As XmlNode
		NodoNavigazione = DocumentoXML.SelectSingleNode(Root1stLevel)

		Dim Ciclo As Integer
		'semplice ricerca
		For Ciclo = 0 To Sezione.Length - 1
			If NodoNavigazione.SelectSingleNode(Sezione(Ciclo)) Is Nothing Then
				Return Nothing
			End If
			NodoNavigazione = NodoNavigazione.SelectSingleNode(Sezione(Ciclo))
		Next

		'verifica l'esistenza del nodo voluto
		If NodoNavigazione.SelectSingleNode(Chiave) Is Nothing Then
			Return Nothing
		Else
			'Se lo trova, si posiziona sul nodo
			NodoNavigazione = NodoNavigazione.SelectSingleNode(Chiave)
		End If

		If NodoNavigazione.Attributes Is Nothing Then
			Return Nothing
		Else
			' Row 0 holds the attribute names and row 1 their values. Zero attributes give a
			' 2-by-0 array.
			Dim Result(1, NodoNavigazione.Attributes.Count - 1) As String
			' Assigning the array here means an error later in the loop returns the partly filled
			' array rather than Nothing.
			LeggiAttributiNodo = Result
			Dim Item As XmlAttribute
			Ciclo = 0
			For Each Item In NodoNavigazione.Attributes
				Result(0, Ciclo) = Item.Name
				Result(1, Ciclo) = Item.Value
				Ciclo += 1
			Next
			Return Result
		End If
Oops:
	End Function

End Class
