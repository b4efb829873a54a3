' Wraps a native messaging client library (weslycln.dll) and a SOAP web service behind a
' COM-visible class, and reports every outcome through the caller's ErrorClass. Each native call
' writes its return code into errorObject.Number, and GetMessage turns that code into a
' description for the function that produced it. The class changes the process's current directory
' (in the constructor and the WeslyClientPath setter) and puts it back in Finalize, so that the
' DLL and its files are found. IsWeslyAvailable chains the node-number, certificate and service
' checks. MakeHDNFile writes the XML message and can also write a companion .sbf file through
' MakeSBFFile.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Net
Imports System.Text
Imports System.Runtime.InteropServices
<Runtime.InteropServices.ComVisible(True)> _
<Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)> _
Public Class HDNCommunicator
	Implements CommonLibrary.IHDNCommunicator

	''' <summary>
	''' Picks which table GetMessage uses, because the same numeric code means different things for
	''' different native calls.
	''' </summary>
	Private Enum FunctionName
		Onbekend
		HDNSend
		HDNReceiveFrom
		HDNValidate
		HDNGetNodeNumber
		HDNIsCertActive
	End Enum

	''' <summary>
	''' The default keeps its trailing backslash, unlike values given to the setter, which strip it.
	''' </summary>
	Private Const DEFAULTWESLYCLIENTPATH As String = "C:\Program Files\HDN\"
	Private _WeslyClientPath As String = DEFAULTWESLYCLIENTPATH
	''' <summary>
	''' The working directory at construction time, put back in Finalize.
	''' </summary>
	Private _CurrentDirectory As String

	''' <summary>
	''' Switches the working directory to the client's bin folder only when both folders exist, so
	''' the Declare'd DLL and any files it opens relative to the current directory can be found.
	''' Otherwise the directory is left unchanged.
	''' </summary>
	Public Sub New()
		_CurrentDirectory = CurDir()
		If Directory.Exists(_WeslyClientPath) Then
			If Directory.Exists(_WeslyClientPath & "bin\") Then
				Directory.SetCurrentDirectory(_WeslyClientPath & "bin\")
			End If
		End If
	End Sub

	''' <summary>
	''' Finalization happens at an unknown time on the finalizer thread, and the working directory
	''' belongs to the whole process, so other code may see the change until then.
	''' </summary>
	Protected Overrides Sub Finalize()
		Directory.SetCurrentDirectory(_CurrentDirectory)
	End Sub

	''' <summary>
	''' Runs its checks in order and stops at the first failure, each one setting its own code in
	''' errorObject. A False from a called check is passed on with that check's own code and
	''' description.
	''' </summary>
	Public Function IsWeslyAvailable(ByRef errorObject As ErrorClass) As Boolean Implements IHDNCommunicator.IsWeslyAvailable
		Dim nodenummer As String = ""
		Dim serviceState As String = ""

		If _WeslyClientPath = "" Then
			errorObject.Number = &H80040001
			errorObject.Description = "Wesly pad niet gedefinieerd"
			Return False
		End If

		If Not Directory.Exists(_WeslyClientPath) Then
			errorObject.Number = &H80040002
			errorObject.Description = "Wesly pad niet gevonden"
			Return False
		End If

		If Not File.Exists(_WeslyClientPath & "\bin\" & "weslycln.dll") Then
			errorObject.Number = &H80040003
			errorObject.Description = "Weslycln.dll niet gevonden."
			Return False
		End If

		If WeslyHDNGetNodeNumber(errorObject, nodenummer) Then
			If nodenummer = "" Then
				errorObject.Number = &H80040004
				errorObject.Description = "Nodenummer niet gevonden. Wellicht geen certificaat"
				Return False
			End If
		Else
			Return False
		End If

		' WeslyHDNIsCertActive returns False for any non-zero code, but only a negative code
		' counts as failure here. For example, 30 (days left) gives False there, is not below
		' zero, and the checks go on.
		If Not WeslyHDNIsCertActive(errorObject) Then
			If errorObject.Number < 0 Then
				errorObject.Number = &H80040005
				errorObject.Description = "Certificaat niet actief"
				Return False
			End If
		End If

		' The state string is compared case-insensitively. A service that was not found also fails
		' here, because the "not found" text is not "running".
		If GetWeslyServiceState(errorObject, serviceState) Then
			If LCase(serviceState) <> "running" Then
				errorObject.Number = &H80040006
				errorObject.Description = "HDN Service niet gestart"
				Return False
			End If
		Else
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Builds the path from a directory and title, normalizes and writes the XML, and can add the
	''' .sbf file. For example, directorynaam "C:\out\" and bestandstitel "a\b" give
	''' "C:\out\ab.xml".
	''' </summary>
	Public Function MakeHDNFile(ByRef errorObject As ErrorClass, ByVal directorynaam As String, ByVal bestandstitel As String, ByVal HDNData As String, ByVal inclusiefSBFFile As Boolean) As Boolean Implements IHDNCommunicator.MakeHDNFile
		Dim bestandsnaam As String = ""

		Dim xmlDoc As New XmlDocument
		' With no resolver, LoadXml does not fetch external DTDs or entities named in HDNData.
		xmlDoc.XmlResolver = Nothing
		Try
			If Right(directorynaam, 1) = "\" Then
				directorynaam = Left(directorynaam, Len(directorynaam) - 1)
			End If
			bestandsnaam = directorynaam & "\" & Replace(bestandstitel, "\", "") & ".xml"
			xmlDoc.LoadXml(HDNData)
			' Must run before OuterXml so that childless elements serialize in the self-closing
			' form that FilterIdRef then looks for.
			CollapseEmptyElements(xmlDoc.DocumentElement)
			Dim xmlContent As String = FilterIdRef(xmlDoc.OuterXml)

			Dim objStream As StreamWriter
			' CreateText overwrites any existing file and writes UTF-8 without a byte-order mark.
			objStream = File.CreateText(bestandsnaam)
			objStream.Write(xmlContent)
			objStream.Close()

			If inclusiefSBFFile Then
				' Passes the directory without its trailing backslash. MakeSBFFile adds it back.
				Return MakeSBFFile(errorObject, directorynaam, bestandsnaam)
			End If
			Return True

		Catch exc As System.Exception
			errorObject.Number = &H80040007
			errorObject.Description = "Functie Make_HDNfile. Melding: " & exc.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Removes the space before "/&gt;" in self-closing elements whose IDREF is "ref1" through
	''' "ref10". It works in order and stops at the first number not found, so if ref2 is missing,
	''' ref3 is left as it is. For example, &lt;X IDREF="ref1" /&gt; becomes &lt;X
	''' IDREF="ref1"/&gt;.
	''' </summary>
	Private Function FilterIdRef(ByVal Om_Xml As String) As String
		Dim Element As String
		Dim Replace As String
		Dim i As Integer
		Dim x As Integer

		For i = 1 To 10
			Element = "IDREF=" & Chr(34) & "ref" & CType(i, String) & Chr(34) & " />"
			Replace = "IDREF=" & Chr(34) & "ref" & CStr(i) & Chr(34) & "/>"
			' A match at index 0 is treated as not found, but the text cannot start there in
			' serialized XML that has a root element.
			x = Om_Xml.IndexOf(Element)
			If x > 0 Then
				Om_Xml = Om_Xml.Replace(Element, Replace)
			Else
				Exit For
			End If
		Next
		Return Om_Xml
	End Function

	''' <summary>
	''' Marks childless, non-empty elements as empty so that &lt;a&gt;&lt;/a&gt; is written as &lt;a
	''' /&gt;. It recurses only into element children, so text, comments and attributes are
	''' untouched.
	''' </summary>
	Private Sub CollapseEmptyElements(ByRef element As XmlElement)
		If Not element.IsEmpty And Not element.HasChildNodes Then
			element.IsEmpty = True
		End If

		If element.HasChildNodes Then
			Dim node As XmlNode
			For Each node In element.ChildNodes
				If node.NodeType = XmlNodeType.Element Then
					Call CollapseEmptyElements(node)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' BXbericht comes in as a file path and is replaced by that file's contents. The file is read
	''' outside the Try block, so I/O exceptions reach the caller instead of errorObject. On
	''' success, response holds the raw SOAP reply body.
	''' </summary>
	Public Function SendBXBericht(ByRef errorObject As ErrorClass, ByVal BXbericht As String, ByVal URL As String, ByVal licentieCode As String, ByRef response As String) As Boolean Implements IHDNCommunicator.SendBXBericht

		Dim txt As StreamReader
		Dim fs As New FileStream(BXbericht, FileMode.Open)
		txt = New StreamReader(fs)
		BXbericht = txt.ReadToEnd
		fs.Close()
		txt.Close()

		' Base64 of the UTF-8 bytes lets any message text go inside XML_In without XML escaping.
		BXbericht = Convert.ToBase64String(Encoding.UTF8.GetBytes(BXbericht))

		Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" _
			& "<soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" " _
		 & "xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" _
		 & "<soap:Body>" _
		& "<BankGarantie xmlns=""norravex/BX_Bericht"">" _
		& "<Lic_Id>" & licentieCode & "</Lic_Id>" _
		& "<XML_In>" & BXbericht & "</XML_In>" _
		& "</BankGarantie>" _
		& "</soap:Body>" _
		& "</soap:Envelope>"

		Dim postBytes() As Byte
		postBytes = Encoding.UTF8.GetBytes(xml)
		Try
			Dim request As HttpWebRequest = HttpWebRequest.Create(URL)

			With request
				.Method = "POST"
				.ContentType = "text/xml; charset=utf-8"
				' ContentLength must equal the byte count, not the character count, because the
				' UTF-8 encoding may use more than one byte per character.
				.ContentLength = postBytes.Length

				Dim post As IO.Stream = .GetRequestStream()
				post.Write(postBytes, 0, postBytes.Length)
				post.Close()
			End With

			Dim httpWResp As HttpWebResponse
			Dim responseStream As IO.Stream
			Dim reader As StreamReader

			'Retreive the response
			httpWResp = CType(request.GetResponse, HttpWebResponse)
			responseStream = httpWResp.GetResponseStream()
			reader = New StreamReader(responseStream)
			response = reader.ReadToEnd()
			Return True
		Catch exc As System.Exception
			errorObject.Number = &H80040008
			errorObject.Description = "Functie SendBXBericht. Melding: " & exc.Message
			Return False
		End Try
	End Function

	''' <summary>Haalt het pad van de Wesly client op.</summary>
	''' <value>Zet het pad op de executables van de Wesly client software.</value>
	Public Property WeslyClientPath() As String Implements IHDNCommunicator.WeslyClientPath
		Get
			Return _WeslyClientPath
		End Get
		Set(ByVal Value As String)
			' An empty value falls back to the default. The trailing backslash is then stripped,
			' so "C:\Tools\" is stored as "C:\Tools".
			If Value = "" Then
				_WeslyClientPath = DEFAULTWESLYCLIENTPATH
			Else
				_WeslyClientPath = Value
			End If
			If Right(_WeslyClientPath, 1) = "\" Then
				_WeslyClientPath = Left(_WeslyClientPath, Len(_WeslyClientPath) - 1)
			End If
			' Makes the given folder the working directory right away. A folder that does not
			' exist makes the setter throw.
			Directory.SetCurrentDirectory(_WeslyClientPath)
		End Set
	End Property

	''' <summary>Geeft het nodenummer van de ingestelde HDN code.</summary>
	Public Function WeslyHDNGetNodeNumber(ByRef errorObject As ErrorClass, ByRef nodenummer As String) As Boolean Implements IHDNCommunicator.WeslyHDNGetNodeNumber
		' The native call writes into the preset buffer of 255 NUL characters. On success the NULs
		' are stripped, leaving only the node number.
		Dim buffersize As Integer = 255
		Dim buffer As String = New String(Chr(0), buffersize)
		Try
			' The return code is stored before it is checked, so the caller always sees the native
			' code and its description, even on failure.
			errorObject.Number = hdnGetNodeNumber(buffer, buffersize)
			errorObject.Description = Me.GetMessage(errorObject.Number, FunctionName.HDNGetNodeNumber)
			If errorObject.Number = 0 Then
				nodenummer = Replace(buffer, Chr(0), "")
			Else
				nodenummer = ""
			End If
			Return (errorObject.Number = 0)

		Catch exc As System.Exception
			errorObject.Number = &H80040009
			errorObject.Description = "Functie WeslyHDNGetNodeNumber. Melding: " & exc.Message
			Return False
		End Try
	End Function

	''' <summary>Geeft aan of het certificaat actief is.</summary>
	Public Function WeslyHDNIsCertActive(ByRef errorObject As ErrorClass) As Boolean Implements IHDNCommunicator.WeslyHDNIsCertActive
		Try
			' Zero means active, a negative value means no certificate, and a positive value is
			' the remaining days of validity (see GetMessage). Only zero returns True.
			errorObject.Number = hdnIsCertActive()
			errorObject.Description = Me.GetMessage(errorObject.Number, FunctionName.HDNIsCertActive)
			Return (errorObject.Number = 0)
		Catch exc As System.Exception
			errorObject.Number = &H8004000A
			errorObject.Description = "Functie WeslyHDNIsCertActive. Melding: " & exc.Message
			Return False
		End Try
	End Function

	''' <summary>Ontvangt bestanden van de inbox.</summary>
	Public Function WeslyHDNReceiveFrom(ByRef errorObject As ErrorClass, ByVal bronNode As Long, ByVal bestandnaam As String, ByRef aantalBerichten As Long) As Boolean Implements IHDNCommunicator.WeslyHDNReceiveFrom
		Try
			' The Long arguments are narrowed to Int32 for the native call. aantalBerichten
			' receives the message count through ByRef.
			errorObject.Number = hdnReceiveFrom(bronNode, bestandnaam, aantalBerichten)
			errorObject.Description = Me.GetMessage(errorObject.Number, FunctionName.HDNReceiveFrom)
			Return (errorObject.Number = 0)
		Catch exc As System.Exception
			errorObject.Number = &H8004000B
			errorObject.Description = "Functie WeslyHDNReceiveFrom. Melding: " & exc.Message
			Return False
		End Try
	End Function

	''' <summary>Verzend een bestand.</summary>
	Public Function WeslyHDNSend(ByRef errorObject As ErrorClass, ByVal bestandnaam As String) As Boolean Implements IHDNCommunicator.WeslyHDNSend
		' This check runs before the native call, so a missing file gets this class's own code
		' rather than the DLL's "file does not exist" code.
		If Not File.Exists(bestandnaam) Then
			errorObject.Number = &H8004000C
			errorObject.Description = "Het te verzenden bestand is niet gevonden"
			Return False
		End If
		Try
			errorObject.Number = hdnSend(bestandnaam)
			errorObject.Description = Me.GetMessage(errorObject.Number, FunctionName.HDNSend)
			Return (errorObject.Number = 0)
		Catch exc As System.Exception
			errorObject.Number = &H8004000D
			errorObject.Description = "Functie WeslyHDNSend. Melding: " & exc.Message
			Return False
		End Try
	End Function

	Public Function WeslyHDNValidate(ByRef errorObject As ErrorClass, ByVal bestandnaam As String) As Boolean Implements IHDNCommunicator.WeslyHDNValidate
		Try
			errorObject.Number = hdnValidate(bestandnaam)
			errorObject.Description = Me.GetMessage(errorObject.Number, FunctionName.HDNValidate)
			Return (errorObject.Number = 0)
		Catch exc As System.Exception
			errorObject.Number = &H8004000E
			errorObject.Description = "Functie WeslyHDNValidate. Melding: " & exc.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Queries the service over late-bound WMI scripting objects. An empty server name connects to
	''' the local machine. True means a state string was produced, which can be the "not found"
	''' text. If the locator or the connection is Nothing, control falls through and returns False
	''' without touching errorObject.
	''' </summary>
	Public Function GetWeslyServiceState(ByRef errorObject As ErrorClass, ByRef serviceState As String) As Boolean Implements IHDNCommunicator.GetWeslyServiceState
		Dim wmiClass As Object
		Dim wmiSWbemObjectSet As Object
		Dim wmiWin32Service As Object
		Try
			wmiClass = CreateObject("WbemScripting.SWbemLocator")
			If Not IsNothing(wmiClass) Then
				Dim strServer As String = ""
				wmiSWbemObjectSet = wmiClass.connectserver(strServer)
				If Not IsNothing(wmiSWbemObjectSet) Then
					wmiWin32Service = wmiSWbemObjectSet.Get("Win32_Service.Name='CSE Scheduler'")
					If Not IsNothing(wmiWin32Service) Then
						serviceState = wmiWin32Service.state
						Return True
					Else
						serviceState = "Service 'CSE Scheduler' niet gevonden"
						Return True
					End If
				End If
			End If

		Catch exc As System.Exception
			errorObject.Number = &H8004000F
			errorObject.Description = "Functie GetWeslyServiceState. Melding: " & exc.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Starts or stops the same service through WMI. The result of StartService or StopService is
	''' not examined, and True is also returned when the service object is Nothing, so True only
	''' means a connection was made.
	''' </summary>
	Public Function SetWeslyServiceState(ByRef errorObject As ErrorClass, ByVal servicestate As IHDNCommunicator.ServiceStatus) As Boolean Implements IHDNCommunicator.SetWeslyServiceState
		Dim wmiClass As Object
		Dim wmiSWbemObjectSet As Object
		Dim wmiWin32Service As Object

		Try
			wmiClass = CreateObject("WbemScripting.SWbemLocator")
			If Not IsNothing(wmiClass) Then
				Dim strServer As String = ""
				wmiSWbemObjectSet = wmiClass.connectserver(strServer)
				If Not IsNothing(wmiSWbemObjectSet) Then
					wmiWin32Service = wmiSWbemObjectSet.Get("Win32_Service.Name='CSE Scheduler'")
					If Not IsNothing(wmiWin32Service) Then
						Select Case servicestate
							Case IHDNCommunicator.ServiceStatus.ServiceStart
								wmiWin32Service.StartService()
							Case IHDNCommunicator.ServiceStatus.ServiceStop
								wmiWin32Service.StopService()
						End Select
					End If
					Return True
				End If
			End If

		Catch exc As System.Exception
			errorObject.Number = &H80040010
			' Unlike the other handlers, this one leaves out the exception message.
			errorObject.Description = "Functie SetWeslyServiceState"
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns a description for a native return code in the context of the given function. Any
	''' combination that is not listed, including all non-zero codes for validate and
	''' get-node-number, gives an empty string.
	''' </summary>
	Private Function GetMessage(ByVal errorNumber As Long, ByVal functieNaam As FunctionName) As String
		Select Case functieNaam
			Case FunctionName.HDNSend
				Select Case errorNumber
					Case &H0 : Return "Bericht is verzonden. Er zijn geen fouten opgetreden."
					Case &H3EA : Return "Er kan geen digitale handtekening gezet worden. Zorg dat er een geldig HDN certificaat is aangevraagd."
					Case &H3EE : Return "Het HDN bericht is geadresseerd aan een node die niet bekend is in het netwerk."
					Case &H3EF : Return "Het HDN bericht is geadresseerd aan een node waarvoor geen HDN Server geinstalleerd is."
					Case &H3F0 : Return "In de communicatie met de server is er een parameter welke niet herkent wordt."
					Case &H3F1 : Return "Het opgegeven bestand bestaat niet."
					Case &H3F2 : Return "Het versleutelen van het bericht is mislukt."
					Case &H3F3 : Return "Het opgegeven bestand kan niet geopend worden."
					Case &H3F4 : Return "Het opgegeven bestand kan niet gelezen worden."
					Case &H3FB : Return "De operatie kan niet voltooid worden omdat het interne geheugen op is. Zorg voor voldoende intern geheugen."
				End Select
			Case FunctionName.HDNReceiveFrom
				Select Case errorNumber
					Case &H0 : Return "Het ontvangen bericht is opgeslagen in het opgegeven bestand."
					Case &H1F7 : Return "Er staat geen bericht klaar bij de opgegeven node."
					Case &H3E8 : Return "Het ontvangen bericht is niet ondertekend met een digitale handtekening."
					Case &H3E9 : Return "In het ontvangen bericht is geen message-digest opgenomen."
					Case &H3EA : Return "Er is een bericht ontvangen waarvan de digitale handtekening niet klopt."
					Case &H3EC : Return "Het bericht is ontvangen maar het bericht kon niet ontsleuteld worden."
					Case &H3F0 : Return "In de communicatie met de server is er een parameter welke niet herkent wordt."
					Case &H3F6 : Return "Het ontvangen bericht kan niet opgeslagen worden omdat de doelschijf vol zit."
					Case &H3FB : Return "De operatie kan niet voltooid worden omdat het interne geheugen op is. Zorg voor voldoende intern geheugen."
				End Select
			Case FunctionName.HDNValidate
				Select Case errorNumber
					Case &H0 : Return "Het bericht is correct."
				End Select
			Case FunctionName.HDNGetNodeNumber
				Select Case errorNumber
					Case &H0 : Return "Nodenummer is bekend"
				End Select
			Case FunctionName.HDNIsCertActive
				Select Case errorNumber
					Case &H0 : Return "Het certificaat is actief."
					' These Is ranges are reached only for non-zero codes, because zero matches
					' the first case.
					Case Is < 0 : Return "Er is geen certificaat geinstalleerd"
					Case Is > 0 : Return "Het certificaat is geldig en nog " & errorNumber & " dagen geldig."
				End Select
		End Select
		Return ""
	End Function

	''' <summary>
	''' Declare without a charset modifier marshals strings as ANSI. The DLL is loaded on the first
	''' call, using the normal Windows search order, which is why the working directory is set
	''' beforehand.
	''' </summary>
	Private Declare Function hdnSend Lib "weslycln.dll" Alias "hdnSend" (ByVal lpszFilename As String) As Int32
	Private Declare Function hdnReceiveFrom Lib "weslycln.dll" Alias "hdnReceiveFrom" (ByVal lFromNode As Int32, ByVal lpszFilename As String, ByRef plMsgsToRecv As Int32) As Int32
	Private Declare Function hdnValidate Lib "weslycln.dll" Alias "hdnValidate" (ByVal lpszFilename As String) As Int32
	Private Declare Function hdnGetNodeNumber Lib "weslycln.dll" Alias "hdnGetNodeNumber" (ByVal lpszBuffer As String, ByRef lBuffersize As Int32) As Int32
	Private Declare Function hdnIsCertActive Lib "weslycln.dll" Alias "hdnIsCertActive" () As Int32

	''' <summary>
	''' Derives the .sbf name from the .xml path and writes one NAME= line that holds the full XML
	''' path. For example, "C:\out" and "C:\out\ab.xml" give "C:\out\ab.sbf" containing
	''' "NAME=C:\out\ab.xml".
	''' </summary>
	Private Function MakeSBFFile(ByRef errorObject As ErrorClass, ByVal directorynaam As String, ByVal bestandnaam As String) As Boolean

		If Right(directorynaam, 1) <> "\" Then
			directorynaam = directorynaam & "\"
		End If
		Try
			Dim objStreamWriter As StreamWriter

			Dim localFileName As String
			' Removes the directory prefix, so bestandnaam must start with that exact directory
			' text for the result to be a bare file name.
			localFileName = Replace(bestandnaam, directorynaam, "")
			localFileName = Replace(localFileName, ".xml", ".sbf")

			objStreamWriter = File.CreateText(directorynaam & localFileName)
			objStreamWriter.WriteLine("NAME=" & bestandnaam)
			objStreamWriter.Close()
			Return True
		Catch exc As System.Exception
			errorObject.Number = &H80040011
			errorObject.Description = "Functie MakeSBFFile. Melding: " & exc.Message
			Return False
		End Try
	End Function

End Class
