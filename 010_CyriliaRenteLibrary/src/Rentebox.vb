Imports System.Runtime.InteropServices

''' <summary>
''' Verzorgt alle toegang tot de Rentebox-database.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
Public Class Rentebox
    Implements IRentebox

#Region " Declarations "
    ''' <summary>
    ''' Shared by every member and opened and closed per call. TestResetConnection and the error
    ''' handlers may replace it with a new object, so no reference to it should be kept across
    ''' calls.
    ''' </summary>
    Private _RenteboxConnection As OleDb.OleDbConnection
    Private _ConnectionString As String
    ''' <summary>
    ''' Number of TestResetConnection calls since the last reset.
    ''' </summary>
    Private _An_Reads As Integer
    ''' <summary>
    ''' While True, TestResetConnection only counts and never replaces the connection.
    ''' </summary>
    Private _In_LockReset As Boolean

    ''' <summary>
    ''' One agreement code with its distinct packed period values; used only by
    ''' GetRentevastperiodesMeerdere.
    ''' </summary>
    Private Structure RentevariantStructure
        Public Cd_Renteafspraak As Integer
        Public RvpList As List(Of Single)
    End Structure

    ' renteafspraak continuvariabel
    Const E_raContinuVariabel As Short = 3

#End Region

#Region " Publics "
	''' <summary>
	''' Geeft een XML document met de risico-opslagen per marktwaardeklasse ten opzichte van de laagste klasse.
	''' </summary>
	''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
	''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
	''' <param name="cd_Rentevorm">Rentevorm; 0 betekent: niet filteren.</param>
	''' <param name="cd_Soort">Rentesoort.</param>
	''' <param name="an_Vast_Mnd">Rentevaste periode in maanden.</param>
	''' <param name="an_Bedenk_Mnd">Rentebedenktijd in maanden.</param>
	''' <param name="pc_Bandbreedte">Bandbreedte in procenten.</param>
	''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
	''' <param name="pc_Marktwaarde">Marktwaardepercentage.</param>
	''' <param name="cd_Nhg">1 met NHG, 0 zonder NHG, -1 niet filteren.</param>
	''' <returns>Een XML document met de risico-opslagen van het gewenste arrangement.</returns>
    Function GetRenteRisicoKlasse(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16, ByVal cd_Hypvorm As Int16, ByVal cd_Rentevorm As Int16, ByVal cd_Soort As Int16, ByVal an_Vast_Mnd As Int16, ByVal an_Bedenk_Mnd As Int16, ByVal pc_Bandbreedte As Single, ByVal cd_Bouwtype As Int16, ByVal pc_Marktwaarde As Single, ByVal cd_Nhg As Int16) As String Implements IRentebox.GetRenteRisicoKlasse
        ' Recorded before anything is opened so the method can leave the connection in the state
        ' it found it.
        Dim lbIsConnectionOpen As Boolean = _RenteboxConnection.State <> ConnectionState.Closed
        Dim lsSQL, lsWhere_Rentevorm, lsWhere_Nhg, lsWhere_Bouwtype, lsOutput As String
        Dim lXMLdoc As Xml.XmlDocument
        Dim lfBasispercentage, lfOpslag As Single
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader
        Dim lXMLelement As Xml.XmlElement
        Dim lXMLattribute As Xml.XmlAttribute

        cd_Mij = SafeMij(cd_Mij)

        If Not lbIsConnectionOpen Then _RenteboxConnection.Open()

        lsWhere_Rentevorm = ""
        ' A form of 0 means all forms.
        If Not cd_Rentevorm = 0 Then lsWhere_Rentevorm = "AND Ren_Cd_Rentevorm = " & cd_Rentevorm & " "

        lsWhere_Nhg = ""
        ' NHG rule: -1 means no filter, 1 selects TRUE, and every other value selects FALSE.
        If Not cd_Nhg = -1 Then lsWhere_Nhg = lsWhere_Nhg & "AND Ren_In_NHG = " & IIf(cd_Nhg = 1, "TRUE", "FALSE") & " "

        lsWhere_Bouwtype = ""
        ' Building-type rule used throughout: -32767 means no filter. 0 keeps only the general
        ' rows with Ren_Cd_Bouwtype=0. Any other value matches that type plus the general rows.
        If Not cd_Bouwtype = -32767 Then lsWhere_Bouwtype = "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Ren_Cd_Bouwtype=0)", "Ren_Cd_Bouwtype=0") & " "

        lsSQL = "SELECT DISTINCT Ren_Pc_MwVanaf, Ren_Pc_MwTotMet, Ren_Pc " & _
                "FROM Rente_" & cd_Mij & " " & _
                "WHERE Ren_Cd_Arrangement=" & cd_Arrangement & " " & _
                "AND Ren_Cd_Hypvorm=" & cd_Hypvorm & " " & _
                "AND Ren_Cd_Soort=" & cd_Soort & " " & _
                "AND Ren_An_Vast=" & an_Vast_Mnd & " " & _
                "AND Ren_An_Bedenk=" & an_Bedenk_Mnd & " " & _
                "AND Ren_Pc_Bandbreedte=" & Replace(pc_Bandbreedte, ",", ".") & " " & _
                lsWhere_Rentevorm & _
                lsWhere_Nhg & _
                lsWhere_Bouwtype & _
                "ORDER BY Ren_Pc_MwVanaf ASC"

        lsOutput = ""
        lXMLdoc = New Xml.XmlDocument
        Try
            TestResetConnection()
            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader

            ' Initialiseer xml object
            lXMLelement = lXMLdoc.CreateElement("risicoopslagen")

            ' Maak een lijst van risicoklasses
            lfBasispercentage = 0
            If lOleReader.HasRows Then
                Do While lOleReader.Read
                    lfOpslag = lOleReader("Ren_Pc")
                    ' Rows arrive in ascending Ren_Pc_MwVanaf order, so the first row with a
                    ' non-zero rate becomes the base. Each surcharge is the row's rate minus that
                    ' base, rounded to 3 decimals. For example, rates 2.1, 2.35 and 2.6 give 0,
                    ' 0.25 and 0.5. Rows before the first non-zero rate get a surcharge of 0.
                    If lfBasispercentage = 0 Then lfBasispercentage = lfOpslag
                    ' Reken de opslag om naar het verschil met het basispercentage
                    lfOpslag = Math.Round(lfOpslag - lfBasispercentage, 3)

                    ' Plaats de huidige gegevens in een XML element
                    Dim lXMLeRisicoOpslag As Xml.XmlElement = lXMLdoc.CreateElement("risicoopslag")
                    lXMLattribute = lXMLdoc.CreateAttribute("pc_mw_vanaf")
                    lXMLattribute.Value = lOleReader("Ren_Pc_MwVanaf").ToString.Replace(",", ".")
                    lXMLeRisicoOpslag.Attributes.Append(lXMLattribute)

                    lXMLattribute = lXMLdoc.CreateAttribute("pc_mw_totmet")
                    lXMLattribute.Value = lOleReader("Ren_Pc_MwTotMet").ToString.Replace(",", ".")
                    lXMLeRisicoOpslag.Attributes.Append(lXMLattribute)

                    Dim lXMLePcNode As Xml.XmlElement = lXMLdoc.CreateElement("pc_opslag")
                    ' Single.ToString follows the current culture and may write a decimal comma.
                    ' The comma is replaced so the XML always carries a point, e.g. 0,25 becomes
                    ' 0.25.
                    lXMLePcNode.InnerText = lfOpslag.ToString.Replace(",", ".")
                    lXMLeRisicoOpslag.AppendChild(lXMLePcNode)

                    ' Voeg het huidige item toe aan de node lijst
                    lXMLelement.AppendChild(lXMLeRisicoOpslag)
                Loop
            End If

            ' This returns only the risicoopslagen element, without the XML declaration the other
            ' XML members add. With no matching rows it is an element without children.
            lsOutput = lXMLelement.OuterXml.ToString

            lOleCmd.Cancel()
            lOleReader.Close()
            lOleReader = Nothing
        Catch ex As System.Data.OleDb.OleDbException
            ' On a database error the connection is discarded and rebuilt, closed, from
            ' _ConnectionString. lsOutput keeps its empty value, so the caller gets an empty
            ' string instead of an exception.
            _RenteboxConnection.Close()
            _RenteboxConnection = Nothing
            Initialize(_ConnectionString)
        End Try

        ' Closes only when this call did the opening, so a caller that already had the connection
        ' open keeps it open. After the catch above, this acts on the fresh replacement
        ' connection.
        If Not lbIsConnectionOpen Then _RenteboxConnection.Close()

        Return lsOutput
    End Function

    ''' <summary>
    ''' Returns the rate and both margins through the ByRef parameters. All three are 0 when nothing
    ''' matches or the abbreviation is blank.
    ''' </summary>
    Sub GetRentePc(ByVal cd_Mij As String, _
                   ByVal cd_Arrangement As Int16, _
                   ByVal cd_Hypvorm As Int16, _
                   ByVal cd_Rentevorm1 As Int16, _
                   ByVal cd_Rentevorm2 As Int16, _
                   ByVal pc_Executie As Single, _
                   ByVal cd_Soort As Int16, _
                   ByVal an_Vast_Mnd As Int16, _
                   ByVal an_Bedenk_Mnd As Int16, _
                   ByVal pc_Bandbreedte As Single, _
                   ByRef pc_Bovenmarge As Single, _
                   ByRef pc_Ondermarge As Single, _
                   ByRef pc_Rente As Single, _
                   Optional ByVal cd_Bouwtype As Int16 = -32767, _
                   Optional ByVal pc_Marktwaarde As Single = -1, _
                   Optional ByVal cd_Nhg As Int16 = -1 _
                   ) Implements IRentebox.GetRentePc
        Dim lbIsOpen As Boolean = False
        Dim lsSQL, lsWhere_Rentevorm, lsWhere_Executie, lsWhere_Bouwtype, lsWhere_Marktwaarde As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then
            _RenteboxConnection.Open()
        Else
            lbIsOpen = True
        End If

        lsWhere_Rentevorm = ""
        lsWhere_Executie = ""
        lsWhere_Marktwaarde = ""
        lsWhere_Bouwtype = ""
        lsSQL = ""

        ' An abbreviation that is blank, including one that SafeMij stripped to nothing, returns
        ' zeros without querying.
        If Trim(cd_Mij) = "" Then
            pc_Rente = 0
            pc_Bovenmarge = 0
            pc_Ondermarge = 0

        Else
            ' De rentevorm wordt alleen meegezonden als deze niet 0 (een lege rentevorm) is.
            If Not cd_Rentevorm1 = 0 Then
                ' With both forms set, either one matches. A second form on its own, with the
                ' first at 0, is ignored and no form filter is applied.
                If Not cd_Rentevorm2 = 0 Then
                    lsWhere_Rentevorm = "AND (Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " OR Ren_Cd_Rentevorm = " & cd_Rentevorm2 & ") "
                Else
                    lsWhere_Rentevorm = "AND Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " "
                End If
            Else
                lsWhere_Rentevorm = ""
            End If

            ' A market value takes precedence over the execution percentage: when pc_Marktwaarde
            ' is given, no execution filter is added. The NHG filter is applied only in this
            ' branch. Classes run from Ren_Pc_MwVanaf exclusive to Ren_Pc_MwTotMet inclusive, and
            ' a Ren_Pc_MwTotMet of 0 means no upper bound. For example, 85 falls in class 80–90,
            ' 80 falls in 0–80 but not in 80–90, and 0 matches only classes starting at 0.
            If Not pc_Marktwaarde = -1 Then
                If pc_Marktwaarde = 0 Then
                    lsWhere_Marktwaarde = "AND Ren_Pc_MwVanaf = 0 "
                ElseIf pc_Marktwaarde > 0 Then
                    ' A negative value other than -1 adds no lower-bound test, only the
                    ' upper-bound test below.
                    lsWhere_Marktwaarde = "AND Ren_Pc_MwVanaf < " & Replace(pc_Marktwaarde, ",", ".") & " "
                End If
                lsWhere_Marktwaarde = lsWhere_Marktwaarde & _
                    "AND (Ren_Pc_MwTotMet >= " & Replace(pc_Marktwaarde, ",", ".") & " OR Ren_Pc_MwTotMet = 0) "

                ' Als de Nhg een eis is, voeg deze dan ook toe
                If Not cd_Nhg = -1 Then
                    lsWhere_Marktwaarde = lsWhere_Marktwaarde & "AND Ren_In_NHG = " & IIf(cd_Nhg = 1, "TRUE", "FALSE") & " "
                End If

            ElseIf pc_Executie = 0 Then
                ' Wanneer niets is ingevuld in de executie moeten de minimale en maximale executie 0 zijn
                lsWhere_Executie = "AND Ren_Pc_MinExecutie = 0 AND Ren_Pc_MaxExecutie = 0 "

            Else
                ' Begrens de executie op de hoogste executie die in de database voorkomt
                pc_Executie = Math.Min(pc_Executie, GetPc_MaxExecutie(cd_Mij, cd_Arrangement, cd_Hypvorm, cd_Soort, cd_Rentevorm1, cd_Rentevorm2))
                ' The requested percentage has been capped at the highest Ren_Pc_MaxExecutie, so a
                ' value above the top band still finds that band. With a maximum of 125, a request
                ' of 130 is treated as 125 and matches a row with MinExecutie < 125 <=
                ' MaxExecutie. The cap is taken over all building types, because cd_Bouwtype is
                ' not passed on. If no row carries a maximum, the cap becomes 0.
                lsWhere_Executie = "AND Ren_Pc_MinExecutie < " & Replace(pc_Executie, ",", ".") & _
                                   " AND Ren_Pc_MaxExecutie >= " & Replace(pc_Executie, ",", ".") & " "
            End If

            If Not cd_Bouwtype = -32767 Then
                lsWhere_Bouwtype = "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Ren_Cd_Bouwtype=0)", "Ren_Cd_Bouwtype=0") & " "
            Else
                lsWhere_Bouwtype = ""
            End If

            lsSQL = "SELECT Ren_Pc, Ren_Pc_Bovenmarge, Ren_Pc_Ondermarge " & _
                    "FROM Rente_" & cd_Mij & " " & _
                    "WHERE Ren_Cd_Arrangement=" & cd_Arrangement & " " & _
                    "AND Ren_Cd_Hypvorm=" & cd_Hypvorm & " " & _
                    "AND Ren_Cd_Soort=" & cd_Soort & " " & _
                    "AND Ren_An_Vast=" & an_Vast_Mnd & " " & _
                    "AND Ren_An_Bedenk=" & an_Bedenk_Mnd & " " & _
                    "AND Ren_Pc_Bandbreedte=" & Replace(pc_Bandbreedte, ",", ".") & " " & _
                    lsWhere_Rentevorm & _
                    lsWhere_Executie & _
                    lsWhere_Marktwaarde & _
                    lsWhere_Bouwtype & _
                    "ORDER BY Ren_Pc_MaxExecutie ASC"

            Try
                TestResetConnection()
                lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
                lOleReader = lOleCmd.ExecuteReader

                If lOleReader.HasRows Then
                    ' When several rows match, only the first is read. The ORDER BY makes that the
                    ' row with the lowest Ren_Pc_MaxExecutie.
                    lOleReader.Read()

                    pc_Rente = lOleReader("Ren_Pc")
                    pc_Bovenmarge = lOleReader("Ren_Pc_Bovenmarge")
                    pc_Ondermarge = lOleReader("Ren_Pc_Ondermarge")
                Else
                    pc_Rente = 0
                    pc_Bovenmarge = 0
                    pc_Ondermarge = 0
                End If

                lOleCmd.Cancel()
                lOleReader.Close()
                lOleReader = Nothing
            Catch ex As System.Data.OleDb.OleDbException
                _RenteboxConnection.Close()
                _RenteboxConnection = Nothing
                Initialize(_ConnectionString)
            End Try

            If Not lbIsOpen Then _RenteboxConnection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Geeft een XML document met alle rentevarianten van het gevraagde arrangement.
    ''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
    ''' <param name="cd_Rentevorm">Rentevorm.</param>
    ''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
    ''' <param name="cd_Modules">De modulestring van de aanroeper.</param>
    ''' <returns>Een XML document met de code en de omschrijving van elke rentevariant.</returns>
    Function GetRentevarianten(ByVal cd_Mij As String, _
                               ByVal cd_Arrangement As Integer, _
                               ByVal cd_Hypvorm As Integer, _
                               ByVal cd_Rentevorm As Integer, _
                               Optional ByVal cd_Bouwtype As Integer = -32767, _
                               Optional ByVal cd_Modules As String = "") As String Implements IRentebox.GetRentevarianten

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then _RenteboxConnection.Open()
        Dim loXML As New Xml.XmlDocument
        Dim lbSoortOK As Boolean = False

        loXML.AppendChild(loXML.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        Dim loMainNode As Xml.XmlElement = loXML.CreateElement("rentevarianten")

        Dim lsWhereBtwn As String
        If Not cd_Bouwtype = -32767 Then
            lsWhereBtwn = "AND " & IIf(cd_Bouwtype <> 0, "([Ren_Cd_Bouwtype]=" & cd_Bouwtype & " OR [Ren_Cd_Bouwtype]=0)", "[Ren_Cd_Bouwtype]=0") & " "
        Else
            lsWhereBtwn = ""
        End If

        ' haal alle rentevarianten op
        Dim lsSQL As String = "SELECT DISTINCT [Srt_Om_Rente], [Srt_Cd_Rente], [Srt_Cd_Rentesoort] " & _
        "FROM Rente_" & cd_Mij & " INNER JOIN Rentesoorten_" & cd_Mij & " ON Rente_" & cd_Mij & ".Ren_Cd_Soort = Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente " & _
        "WHERE [Ren_Cd_Arrangement] = " & cd_Arrangement & " AND [Ren_Cd_HypVorm] = " & cd_Hypvorm & " " & _
        "AND [Ren_Cd_Rentevorm] = " & cd_Rentevorm & " " & _
        lsWhereBtwn & _
        "ORDER BY [Srt_Cd_Rentesoort]"

        Dim lOleCmd As New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        Dim lOleReader As OleDb.OleDbDataReader = lOleCmd.ExecuteReader

        With lOleReader
            Do While .Read
                ' reset de vlag
                lbSoortOK = False

                ' In both branches only rows with a Srt_Cd_Rentesoort above 0 can be listed.
                If Not cd_Modules = "" Then
                    If IncludeRentevariant(cd_Modules, cd_Mij, cd_Arrangement, cd_Hypvorm, cd_Rentevorm, !Srt_Cd_Rente) Then
                        lbSoortOK = (!Srt_Cd_Rentesoort > 0)
                    End If
                Else
                    lbSoortOK = (!Srt_Cd_Rentesoort > 0)
                End If

                If lbSoortOK Then
                    Dim loRenteVariant As Xml.XmlElement = loXML.CreateElement("rentevariant")

                    loRenteVariant.AppendChild(loXML.CreateElement("srt_cd_rente")).InnerText = !Srt_Cd_Rente
                    loRenteVariant.AppendChild(loXML.CreateElement("srt_om_rente")).InnerText = !Srt_Om_Rente

                    loMainNode.AppendChild(loRenteVariant)
                End If
            Loop
        End With

        loXML.AppendChild(loMainNode)
        lOleCmd.Cancel()
        lOleReader.Close()

        ' Closes the connection even when it was open before the call.
        _RenteboxConnection.Close()

        Return loXML.OuterXml
    End Function

	''' <summary>
	''' Bepaalt of een rentevariant valt te gebruiken voor de gevraagde situatie.
	''' </summary>
	''' <param name="cd_Modules">De modulestring van de aanroeper.</param>
	''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
	''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
	''' <param name="cd_Rentevorm">Rentevorm.</param>
	''' <param name="cd_Rente">Rentesoort.</param>
	''' <returns>Boolean bepalend of een rentevariant wordt meegenomen.</returns>
    Private Function IncludeRentevariant(ByVal cd_Modules As String, _
                                         ByVal cd_Mij As String, _
                                         ByVal cd_Arrangement As Integer, _
                                         ByVal cd_Hypvorm As Integer, _
                                         ByVal cd_Rentevorm As Integer, _
                                         ByVal cd_Rente As Long) As Boolean
        If cd_Modules = "" Then Return True

        ' Any occurrence of "HTI" in the module string switches on the lender-specific filter
        ' below.
        If InStr(cd_Modules, "HTI") Then
            If cd_Mij = "DL" Then
                Dim laRenteVormen As New ArrayList

                Select Case cd_Arrangement
                    Case 1, 5
                        ' The list holds boxed Longs to match cd_Rente, because ArrayList.Contains
                        ' is False across numeric types. Arrangements other than 1, 3 and 5 fall
                        ' through and return False.
                        laRenteVormen.AddRange(New Long() {1, 2})
                        Return laRenteVormen.Contains(cd_Rente)

                    Case 3
                        laRenteVormen.AddRange(New Long() {2})
                        Return laRenteVormen.Contains(cd_Rente)

                End Select
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Geeft een XML document met de rentevaste periodes van een rentevariant, met de bijbehorende rente en marges.
    ''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
    ''' <param name="cd_Soort">Rentesoort.</param>
    ''' <param name="cd_Rentevorm1">Rentevorm van de eerste afspraak.</param>
    ''' <param name="cd_Rentevorm2">Rentevorm van een tweede afspraak.</param>
    ''' <param name="pc_Executie">Executiepercentage; -1 betekent: niet filteren.</param>
    ''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
    ''' <param name="cd_Modules">De modulestring van de aanroeper.</param>
    ''' <param name="pc_Marktwaarde">Marktwaardepercentage; -1 betekent: niet filteren.</param>
    ''' <param name="cd_Nhg">1 met NHG, 0 zonder NHG, -1 niet filteren.</param>
    Function GetRentevastperiodes(ByVal cd_Mij As String, _
                 ByVal cd_Arrangement As Int16, _
                 ByVal cd_Hypvorm As Int16, _
                 ByVal cd_Soort As Int16, _
                 ByVal cd_Rentevorm1 As Int16, _
                 ByVal cd_Rentevorm2 As Int16, _
                 ByVal pc_Executie As Single, _
                 Optional ByVal cd_Bouwtype As Int16 = -32767, _
                 Optional ByVal cd_Modules As String = "", _
                 Optional ByVal pc_Marktwaarde As Single = -1, _
                 Optional ByVal cd_Nhg As Int16 = -1 _
                 ) As String Implements IRentebox.GetRentevastperiodes
        Dim lsSQL, lsWhereExecutie, lsWhereMarktwaarde, lsSort, lsWhereBtwn As String
        Dim lsWhereRentevorm As String
        Dim lXMLdoc As Xml.XmlDocument
        Dim lXMLelement As Xml.XmlElement
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader
        Dim lOm_Periode As String
        Dim lCd_Periode As Integer
        Dim lXMLePeriodeClient As Xml.XmlElement

        cd_Mij = SafeMij(cd_Mij)

        ' kijk of er een open connection naar de database is
        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ' maak het xml object aan
        lXMLdoc = New Xml.XmlDocument

        lsWhereRentevorm = ""
        If Not cd_Rentevorm1 = 0 Then
            If Not cd_Rentevorm2 = 0 Then
                lsWhereRentevorm = "AND (Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " OR Ren_Cd_Rentevorm = " & cd_Rentevorm2 & ") "
            Else
                lsWhereRentevorm = "AND Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " "
            End If
        Else
            lsWhereRentevorm = ""
        End If

        lsWhereExecutie = ""
        lsWhereMarktwaarde = ""

        ' Same precedence as in GetRentePc: a market value switches the execution filter off. Here
        ' a pc_Executie of -1 also means no execution filter.
        If Not pc_Marktwaarde = -1 Then
            If pc_Marktwaarde = 0 Then
                lsWhereMarktwaarde = "AND Ren_Pc_MwVanaf = 0 "
            ElseIf pc_Marktwaarde > 0 Then
                lsWhereMarktwaarde = "AND Ren_Pc_MwVanaf < " & Replace(pc_Marktwaarde, ",", ".") & " "
            End If
            lsWhereMarktwaarde = lsWhereMarktwaarde & _
                "AND (Ren_Pc_MwTotMet >= " & Replace(pc_Marktwaarde, ",", ".") & " OR Ren_Pc_MwTotMet = 0) "

            ' Als de Nhg een eis is, voeg deze dan ook toe
            If Not cd_Nhg = -1 Then
                lsWhereMarktwaarde = lsWhereMarktwaarde & "AND Ren_In_NHG = " & IIf(cd_Nhg = 1, "TRUE", "FALSE") & " "
            End If

        Else
            If Not pc_Executie = -1 Then
                If pc_Executie = 0 Then
                    ' Wanneer niets is ingevuld in de executie moeten de minimale en maximale executie 0 zijn
                    lsWhereExecutie = "AND Ren_Pc_MinExecutie = 0 AND Ren_Pc_MaxExecutie = 0 "
                Else
                    ' Begrens de executie op de hoogste executie die in de database voorkomt
                    pc_Executie = Math.Min(pc_Executie, GetPc_MaxExecutie(cd_Mij, cd_Arrangement, cd_Hypvorm, cd_Soort, cd_Rentevorm1, cd_Rentevorm2))
                    lsWhereExecutie = "AND Ren_Pc_MinExecutie < " & Replace(pc_Executie, ",", ".") & _
                              " AND Ren_Pc_MaxExecutie >= " & Replace(pc_Executie, ",", ".") & " "
                End If
            End If
        End If

        lsWhereBtwn = ""
        If Not cd_Bouwtype = -32767 Then
            lsWhereBtwn = "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Ren_Cd_Bouwtype=0)", "Ren_Cd_Bouwtype=0") & " "
        Else
            lsWhereBtwn = ""
        End If

        ' maak de sortering van de query
        lsSort = "ORDER BY Ren_An_Vast + Ren_An_Bedenk, Ren_An_Vast DESC, Ren_Pc_Bandbreedte ASC"

        ' With a market value filter, the same period can appear once per matching market-value
        ' class. Adding Ren_Pc_MwVanaf keeps those rows in class order.
        If Not pc_Marktwaarde = -1 Then lsSort = lsSort & ", Ren_Pc_MwVanaf"

        lsSQL = "SELECT Ren_An_Vast, Ren_An_Bedenk, Ren_Pc_Bandbreedte, Ren_Pc, Ren_Pc_Ondermarge, Ren_Pc_Bovenmarge, Srt_Cd_Rentesoort " & _
                "FROM Rente_" & cd_Mij & " INNER JOIN Rentesoorten_" & cd_Mij & " ON Rente_" & cd_Mij & ".Ren_Cd_Soort = Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente " & _
                "WHERE Ren_Cd_Arrangement=" & cd_Arrangement & " AND " & _
                "Ren_Cd_Hypvorm=" & cd_Hypvorm & " AND " & _
                "Ren_Cd_Soort=" & cd_Soort & " " & _
                lsWhereRentevorm & _
                lsWhereExecutie & _
                lsWhereMarktwaarde & _
                lsWhereBtwn & _
                lsSort

        lXMLdoc.AppendChild(lXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        lXMLelement = lXMLdoc.CreateElement("rentevastperiodes")

        Try
            TestResetConnection()

            ' open een reader op basis van de query
            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader()

            With lOleReader
                Do While .Read
                    ' Initialiseer de tijdelijke variabelen (voor elke regel weer resetten)
                    lOm_Periode = ""
                    lCd_Periode = 0

                    ' With a module string, each row must first pass IncludeRentevastperiode. A
                    ' rejected row keeps empty text and code 0 and is dropped by the check further
                    ' down.
                    If Not cd_Modules = "" Then
                        If IncludeRentevastperiode(cd_Modules, cd_Mij, cd_Arrangement, ![Ren_An_Vast]) Then
                            ' Continuously variable agreements are described in months, e.g.
                            ' "3-maands". All others are described in whole years of Vast plus
                            ' Bedenk, so (126+6)\12 gives "11 jaar".
                            If !Srt_Cd_Rentesoort = E_raContinuVariabel Then
                                ' continuvariabel
                                ' - periode in maanden
                                lOm_Periode = !Ren_An_Vast & "-maands"
                            Else
                                ' nominaal (prive en zakelijk)
                                ' - periode in jaren
                                lOm_Periode = ((![Ren_An_Vast] + ![Ren_An_Bedenk]) \ 12) & " jaar"
                            End If

                            ' - rentevaste periode + rentebedenktijd in jaren
                            If !Ren_An_Bedenk > 0 Then
                                ' Integer division truncates each part separately. For 126 months
                                ' fixed and 6 months RBT this reads "10+0 jaar RBT", while the
                                ' heading above shows (126+6)\12 = 11 jaar.
                                lOm_Periode = lOm_Periode & " (" & (!Ren_An_Vast \ 12) & "+" & (!Ren_An_Bedenk \ 12) & " jaar RBT)"
                            End If

                            ' - bandbreedte percentage
                            If !Ren_Pc_Bandbreedte > 0 Then
                                lOm_Periode = lOm_Periode & " bandbreedte " & !Ren_Pc_Bandbreedte & "%"
                            End If

                            ' - rente procent
                            If (!Ren_An_Vast) <> 0 Or (!Ren_An_Bedenk) <> 0 Or (!Ren_Pc) <> 0 Then lOm_Periode = lOm_Periode & " (Rente: " & !Ren_Pc.ToString & "%)"

                            ' Vormt de code van de periode:
                            If Not !Ren_Pc_Bandbreedte > 0 Then
                                ' Period code without bandwidth is Ren_An_Bedenk * 1000 +
                                ' Ren_An_Vast. For example, 120 months fixed with 12 months RBT
                                ' gives 12120. Ren_An_Vast must stay below 1000 to keep the two
                                ' parts apart.
                                lCd_Periode = !Ren_An_Bedenk * 1000 + !Ren_An_Vast
                            Else
                                ' With bandwidth the code is Ren_Pc_Bandbreedte * 100000 +
                                ' Ren_An_Vast. For example, 1.5% over 120 months gives 150120. The
                                ' RBT is not part of this code. The result is converted to Integer
                                ' on assignment, so a fractional part is rounded away.
                                lCd_Periode = !Ren_Pc_Bandbreedte * 100000 + !Ren_An_Vast
                            End If
                        End If
                    Else
                        If !Srt_Cd_Rentesoort = E_raContinuVariabel Then
                            ' continuvariabel
                            ' - periode in maanden
                            lOm_Periode = !Ren_An_Vast & "-maands"
                        Else
                            ' nominaal (prive en zakelijk)
                            ' - periode in jaren
                            lOm_Periode = ((![Ren_An_Vast] + ![Ren_An_Bedenk]) \ 12) & " jaar"
                        End If

                        ' - rentevaste periode + rentebedenktijd in jaren
                        If !Ren_An_Bedenk > 0 Then
                            lOm_Periode = lOm_Periode & " (" & (!Ren_An_Vast \ 12) & "+" & (!Ren_An_Bedenk \ 12) & " jaar RBT)"
                        End If

                        ' - bandbreedte percentage
                        If !Ren_Pc_Bandbreedte > 0 Then
                            lOm_Periode = lOm_Periode & " bandbreedte " & !Ren_Pc_Bandbreedte & "%"
                        End If

                        ' - rente procent
                        If (!Ren_An_Vast) <> 0 Or (!Ren_An_Bedenk) <> 0 Or (!Ren_Pc) <> 0 Then lOm_Periode = lOm_Periode & " (Rente: " & !Ren_Pc.ToString & "%)"

                        ' Vormt de code van de periode:
                        If Not !Ren_Pc_Bandbreedte > 0 Then
                            ' Same coding as in the module branch above; both branches must stay
                            ' in step or the same period gets two codes.
                            lCd_Periode = !Ren_An_Bedenk * 1000 + !Ren_An_Vast
                        Else
                            lCd_Periode = !Ren_Pc_Bandbreedte * 100000 + !Ren_An_Vast
                        End If
                    End If

                    ' - voeg de nieuwe periode toe
                    If lOm_Periode <> "" Or lCd_Periode <> 0 Then

                        ' maak een extra node aan en hang hem goed
                        lXMLePeriodeClient = lXMLdoc.CreateElement("rentevastperiode")
                        lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("cd_periode")).InnerText = lCd_Periode
                        lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("om_periode")).InnerText = lOm_Periode
                        ' These numbers are written with the current culture's formatting, without
                        ' the comma replacement used in GetRenteRisicoKlasse.
                        lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("pc_rente")).InnerText = !Ren_Pc
                        lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("pc_ondermarge")).InnerText = !Ren_Pc_Ondermarge
                        lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("pc_bovenmarge")).InnerText = !Ren_Pc_Bovenmarge
                        lXMLelement.AppendChild(lXMLePeriodeClient)

                    End If
                Loop
            End With

            lOleCmd.Cancel()
            lOleReader.Close()

        Catch ex As System.Data.OleDb.OleDbException
            _RenteboxConnection.Close()
            _RenteboxConnection = Nothing
            Initialize(_ConnectionString)

        End Try

        ' maak de xml respons aan
        lXMLdoc.AppendChild(lXMLelement)

        ' sluit de verbinding
        _RenteboxConnection.Close()

        ' verzend de xml string
        Return lXMLdoc.OuterXml
    End Function

    ''' <summary>
    ''' Geeft een XML document met de rentevaste periodes van meerdere maatschappijen, per renteafspraak.
    ''' </summary>
    ''' <param name="cd_Mij">Afkortingen van de maatschappijen. Dit zijn NIET de namen van de databases.</param>
    ''' <param name="cd_Aflosvorm">Aflosvorm; 0 betekent: niet filteren.</param>
    ''' <param name="cd_Rentesoort">Renteafspraak; 0 betekent: niet filteren.</param>
    ''' <param name="cd_Bouwtype">Het bouwtype; 0 of -32767 betekent: niet filteren.</param>
    ''' <returns>Een XML document met de mogelijke periodes.</returns>
    Function GetRentevastperiodesMeerdere(ByRef cd_Mij As String(), _
                                          Optional ByVal cd_Aflosvorm As Integer = 0, _
                                          Optional ByVal cd_Rentesoort As Integer = 0, _
                                          Optional ByVal cd_Bouwtype As Integer = -32767) As String Implements IRentebox.GetRentevastperiodesMeerdere
        Dim lsSQL As String
        Dim lXMLdoc As Xml.XmlDocument
        Dim lXMLelement As Xml.XmlElement
        Dim lXMLePeriodeClient As Xml.XmlElement
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        Dim lfPeriode As Single

        ' kijk of er een open connection naar de database is
        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ' maak het nieuwe xml object aan
        lXMLdoc = New Xml.XmlDocument

        lXMLdoc.AppendChild(lXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        lXMLelement = lXMLdoc.CreateElement("rentevastperiodes")

        ' Slot 0 is a placeholder that is never filled; the search and the output loop below start at
        ' 1 for that reason.
        Dim laRenteVast(0) As RentevariantStructure
        Dim int As Short

        ' sla alle rentevastperiodes op
        For Each ls As String In cd_Mij
            If Not ls = "" Then
                ls = SafeMij(ls)

                lsSQL = "SELECT DISTINCT Ren_An_Vast, Ren_An_Bedenk, Ren_Pc_Bandbreedte, Rentesoorten_" & ls & ".Srt_Cd_Rentesoort " & _
                        "FROM (Rente_" & ls & " INNER JOIN Rentesoorten_" & ls & " ON Rente_" & ls & ".Ren_Cd_Rentevorm=Rentesoorten_" & ls & ".Srt_Cd_Rentevorm " & _
                        "AND Rente_" & ls & ".Ren_Cd_Soort=Rentesoorten_" & ls & ".Srt_Cd_Rente) " & _
                        "INNER JOIN Hypotheken_" & ls & " ON Hypotheken_" & ls & ".Hyp_Cd_Arrangement=Rente_" & ls & ".Ren_Cd_Arrangement " & _
                        "AND Hypotheken_" & ls & ".Hyp_Cd_Hypvorm=Rente_" & ls & ".Ren_Cd_Hypvorm " & _
                        "WHERE (Rente_" & ls & ".Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Rente_" & ls & ".Ren_Cd_Bouwtype=0 OR " & cd_Bouwtype & "=0 OR " & cd_Bouwtype & "=-32767) " & _
                        "AND (Hypotheken_" & ls & ".Hyp_Cd_Aflosvorm=" & cd_Aflosvorm & " OR " & cd_Aflosvorm & "=0) " & _
                        "AND (Rentesoorten_" & ls & ".Srt_Cd_Rentesoort=" & cd_Rentesoort & " OR " & cd_Rentesoort & "=0) " & _
                        "ORDER BY Rentesoorten_" & ls & ".Srt_Cd_Rentesoort, Rente_" & ls & ".Ren_An_Vast, Rente_" & ls & ".Ren_An_Bedenk, Rente_" & ls & ".Ren_Pc_Bandbreedte"

                lOleCmd = New System.Data.OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
                lOleReader = lOleCmd.ExecuteReader

                Do While lOleReader.Read
                    ' Linear search for the agreement. When the loop ends without Exit For, int is
                    ' one past the last index, and the test below uses that to detect a new
                    ' agreement.
                    For int = 1 To laRenteVast.Length - 1
                        If laRenteVast(int).Cd_Renteafspraak = lOleReader.Item("Srt_Cd_Rentesoort") Then Exit For
                    Next

                    If int > laRenteVast.Length - 1 Then
                        ' Grows the array by exactly one slot per new agreement and gives that
                        ' slot its own list.
                        ReDim Preserve laRenteVast(int)

                        laRenteVast(int).Cd_Renteafspraak = lOleReader.Item("Srt_Cd_Rentesoort")
                        laRenteVast(int).RvpList = New List(Of Single)
                    End If

                    ' Packs one period into a single number: Ren_An_Vast * 100 + Ren_An_Bedenk +
                    ' Ren_Pc_Bandbreedte / 100. For 120 months fixed, 12 months RBT and no
                    ' bandwidth this gives 12012. For 60 months with 1.5% bandwidth it gives
                    ' 6000.015. Ren_An_Bedenk and Ren_Pc_Bandbreedte must both stay below 100, or
                    ' their digits run into the neighbouring part and different periods can get
                    ' the same value. The value is a Single, which holds about seven significant
                    ' digits.
                    lfPeriode = lOleReader.Item("Ren_An_Vast") * 100 + lOleReader.Item("Ren_An_Bedenk") + (lOleReader.Item("Ren_Pc_Bandbreedte") / 100)

                    ' Duplicate periods coming from several lenders are merged per agreement.
                    If Not laRenteVast(int).RvpList.Contains(lfPeriode) Then laRenteVast(int).RvpList.Add(lfPeriode)
                Loop

                lOleReader.Close()
            End If
        Next

        ' Agreements are written in the order they were first met across the lenders, not sorted
        ' by code.
        For int = 1 To laRenteVast.Length - 1
            ' Numeric ascending sort of the packed values, so 6000.015 (60 months) comes before
            ' 12012 (120 months).
            laRenteVast(int).RvpList.Sort()

            For Each lfPeriode In laRenteVast(int).RvpList
                lXMLePeriodeClient = lXMLdoc.CreateElement("rentevastperiode")
                lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("cd_renteafspraak")).InnerText = laRenteVast(int).Cd_Renteafspraak
                lXMLePeriodeClient.AppendChild(lXMLdoc.CreateElement("cd_periode")).InnerText = lfPeriode
                lXMLelement.AppendChild(lXMLePeriodeClient)
            Next
        Next

        ' maak de xml respons aan
        lXMLdoc.AppendChild(lXMLelement)

        ' sluit de verbinding
        _RenteboxConnection.Close()

        ' verzend de xml tekst
        Return lXMLdoc.OuterXml
    End Function

    ''' <summary>
    ''' Bepaalt of een rentevastperiode wordt meegenomen in het resultaat.
    ''' </summary>
    ''' <param name="cd_Modules">De modulestring van de aanroeper.</param>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="an_Vast_Mnd">Rentevaste periode in maanden.</param>
    ''' <returns>Boolean bepalend of een rentevastperiode in de lijst wordt opgenomen.</returns>
    Private Function IncludeRentevastperiode(ByVal cd_Modules As String, _
                                             ByVal cd_Mij As String, _
                                             ByVal cd_Arrangement As Int16, _
                                             ByVal an_Vast_Mnd As Integer) As Boolean
        If cd_Modules = "" Then Return True

        ' InStr returns a position, so "HTI" anywhere in the module string counts, also inside a
        ' longer code.
        If InStr(cd_Modules, "HTI") Then
            If cd_Mij = "DL" Then
                Dim laRenteVormen As New ArrayList

                ' An arrangement not listed falls out of the Select Case and returns the default
                ' False. For this module and lender, only arrangements 1, 3 and 5 can show
                ' periods.
                Select Case cd_Arrangement
                    Case 1, 5
                        ' The list holds boxed Integers and an_Vast_Mnd is an Integer.
                        ' ArrayList.Contains compares with Equals, which is False across different
                        ' numeric types, so the element type and the parameter type must stay the
                        ' same.
                        laRenteVormen.AddRange(New Integer() {12, 24, 60, 72, 84, 120, 180, 240, 360})
                        Return laRenteVormen.Contains(an_Vast_Mnd)

                    Case 3
                        laRenteVormen.AddRange(New Integer() {12, 24, 60, 72, 84, 120})
                        Return laRenteVormen.Contains(an_Vast_Mnd)

                End Select
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Geeft het hoogste marktwaardepercentage dat voor de opgegeven eisen in Rentebox voorkomt; 999 als er een klasse zonder bovengrens is.
    ''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
    ''' <param name="cd_Soort">Rentesoort.</param>
    ''' <param name="cd_Rentevorm1">Rentevorm van de eerste afspraak.</param>
    ''' <param name="cd_Rentevorm2">Rentevorm van een tweede afspraak.</param>
    ''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
    ''' <param name="cd_Nhg">1 met NHG, 0 zonder NHG, -1 niet filteren.</param>
    Function GetPc_MaxMarktwaarde(ByVal cd_Mij As String, _
                                  ByVal cd_Arrangement As Int16, _
                                  ByVal cd_Hypvorm As Int16, _
                                  ByVal cd_Soort As Int16, _
                                  ByVal cd_Rentevorm1 As Int16, _
                                  ByVal cd_Rentevorm2 As Int16, _
                                  Optional ByVal cd_Bouwtype As Int16 = -32767, _
                                  Optional cd_Nhg As Int16 = -1) As Single Implements IRentebox.GetPc_MaxMarktwaarde
        Dim lsSQL, lsWhereBTWN, lsWhereRentevorm As String
        Dim lbIsOpen As Boolean = False
        Dim lfOutput As Single = 0
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader
        Dim lfMwTotMet As Single

        cd_Mij = SafeMij(cd_Mij)

        ' Kijk of de verbinding al wel open staat
        If _RenteboxConnection.State = ConnectionState.Closed Then
            _RenteboxConnection.Open()
        Else
            lbIsOpen = True
        End If

        ' Formuleer de query
        lsSQL = "SELECT [Ren_Pc_MwTotMet] FROM Rente_" & cd_Mij & " "
        ' Rows with a negative Ren_Pc are never considered. GetPc_MaxExecutie and HasRentes apply
        ' the same condition.
        lsSQL = lsSQL & "WHERE Ren_Pc >= 0 "

        ' Here an arrangement or mortgage form of 0 or lower means no filter.
        If cd_Arrangement > 0 Then lsSQL = lsSQL & " AND Ren_Cd_Arrangement = " & cd_Arrangement & " "
        If cd_Hypvorm > 0 Then lsSQL = lsSQL & " AND Ren_Cd_HypVorm = " & cd_Hypvorm & " "

        ' Rentevormen
        If Not cd_Rentevorm1 = 0 Then
            If Not cd_Rentevorm2 = 0 Then
                lsWhereRentevorm = "AND (Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " OR Ren_Cd_Rentevorm = " & cd_Rentevorm2 & ") "
            Else
                lsWhereRentevorm = "AND Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " "
            End If
        Else
            lsWhereRentevorm = ""
        End If

        ' Bouwsoort
        If Not cd_Bouwtype = -32767 Then
            lsWhereBTWN = "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Ren_Cd_Bouwtype=0)", "Ren_Cd_Bouwtype=0") & " "
        Else
            lsWhereBTWN = ""
        End If

        lsSQL = lsSQL & lsWhereRentevorm & lsWhereBTWN

        ' Rentesoort
        If cd_Soort > 0 Then lsSQL = lsSQL & "AND Ren_Cd_Soort=" & cd_Soort & " "

        ' Selectie op NHG
        If Not cd_Nhg = -1 Then
            lsSQL = lsSQL & "AND Ren_In_NHG = " & IIf(cd_Nhg = 1, "TRUE", "FALSE") & " "
        End If

        lsSQL = lsSQL & "ORDER BY Ren_Pc_MwVanaf, Ren_Pc_MwTotMet "

        lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then

            With lOleReader
                Do While .Read

                    lfMwTotMet = IIf(IsDBNull(lOleReader.Item("Ren_Pc_MwTotMet")), 0, lOleReader.Item("Ren_Pc_MwTotMet"))
                    ' A class with a Ren_Pc_MwTotMet of 0, or none, has no upper bound, so 999 is
                    ' returned and the search stops.
                    If lfMwTotMet = 0 Then
                        lfOutput = 999
                        Exit Do
                    Else
                        lfOutput = Math.Max(lfMwTotMet, lfOutput)
                    End If

                Loop
            End With

        Else
            ' No matching class at all gives 0.
            lfOutput = 0
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        ' Leaves an already open connection open, so a caller in the middle of its own work keeps
        ' its connection.
        If Not lbIsOpen Then _RenteboxConnection.Close()

        Return lfOutput
    End Function

    ''' <summary>
    ''' Geeft het hoogste executiepercentage dat voor de opgegeven eisen in Rentebox voorkomt.
    ''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
    ''' <param name="cd_Soort">Rentesoort.</param>
    ''' <param name="cd_Rentevorm1">Rentevorm van de eerste afspraak.</param>
    ''' <param name="cd_Rentevorm2">Rentevorm van een tweede afspraak.</param>
    ''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
    Function GetPc_MaxExecutie(ByVal cd_Mij As String, _
                               ByVal cd_Arrangement As Int16, _
                               ByVal cd_Hypvorm As Int16, _
                               ByVal cd_Soort As Int16, _
                               ByVal cd_Rentevorm1 As Int16, _
                               ByVal cd_Rentevorm2 As Int16, _
                               Optional ByVal cd_Bouwtype As Int16 = -32767) As Single Implements IRentebox.GetPc_MaxExecutie
        Dim lsSQL, lsWhereBTWN, lsWhereRentevorm As String
        Dim lbIsOpen As Boolean = False
        Dim lfOutput As Single = 0
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        cd_Mij = SafeMij(cd_Mij)

        ' Kijk of de verbinding al wel open staat
        If _RenteboxConnection.State = ConnectionState.Closed Then
            _RenteboxConnection.Open()
        Else
            ' GetRentePc, GetRentevastperiodes and HasRentes call this while they hold the
            ' connection open. Remembering that state keeps the close below from shutting their
            ' connection.
            lbIsOpen = True
        End If

        ' Formuleer de query
        lsSQL = "SELECT MAX(Ren_Pc_MaxExecutie) FROM Rente_" & cd_Mij & " "
        lsSQL = lsSQL & "WHERE Ren_Pc >= 0 "

        If cd_Arrangement > 0 Then lsSQL = lsSQL & " AND Ren_Cd_Arrangement = " & cd_Arrangement & " "
        If cd_Hypvorm > 0 Then lsSQL = lsSQL & " AND Ren_Cd_HypVorm = " & cd_Hypvorm & " "

        ' Rentevormen
        If Not cd_Rentevorm1 = 0 Then
            If Not cd_Rentevorm2 = 0 Then
                lsWhereRentevorm = "AND (Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " OR Ren_Cd_Rentevorm = " & cd_Rentevorm2 & ") "
            Else
                lsWhereRentevorm = "AND Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " "
            End If
        Else
            lsWhereRentevorm = ""
        End If

        ' Bouwsoort
        If Not cd_Bouwtype = -32767 Then
            lsWhereBTWN = "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Ren_Cd_Bouwtype=0)", "Ren_Cd_Bouwtype=0") & " "
        Else
            lsWhereBTWN = ""
        End If

        lsSQL = lsSQL & lsWhereRentevorm & lsWhereBTWN

        ' Rentesoort
        If cd_Soort > 0 Then lsSQL = lsSQL & "AND Ren_Cd_Soort=" & cd_Soort & " "

        lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then
            lOleReader.Read()

            ' MAX returns one row even when nothing matches, with DBNull as its value. That DBNull
            ' is mapped to 0, so 0 means "no maximum found".
            lfOutput = IIf(IsDBNull(lOleReader.Item(0)), 0, lOleReader.Item(0))
        Else
            lfOutput = 0
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        If Not lbIsOpen Then _RenteboxConnection.Close()

        Return lfOutput
    End Function

	''' <summary>
	''' Geeft de renteafspraak (Srt_Cd_Rentesoort) die hoort bij een rentevorm en rentesoort.
	''' </summary>
	''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <param name="cd_Rentevorm">Rentevorm.</param>
	''' <param name="cd_Rentesoort">Rentesoort.</param>
	''' <returns>De code van de renteafspraak, of 0.</returns>
    Function GetCd_Renteafspraak(ByVal cd_Mij As String, _
                                 ByVal cd_Rentevorm As Int16, _
                                 ByVal cd_Rentesoort As Int16) As Short Implements IRentebox.GetCd_Renteafspraak

        cd_Mij = SafeMij(cd_Mij)

        ' Kijk of de verbinding al wel open staat
        If _RenteboxConnection.State = ConnectionState.Closed Then
            _RenteboxConnection.Open()
        End If

        Dim output As Short = 0
        Dim lsSQL As String = "SELECT [Srt_Cd_Rentesoort] FROM Rentesoorten_" & cd_Mij & " WHERE [Srt_Cd_Rente] = " & cd_Rentesoort & " AND [Srt_Cd_Rentevorm] = " & cd_Rentevorm
        Dim lOleCmd As New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        Dim lOleReader As OleDb.OleDbDataReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then
            lOleReader.Read()

            ' Only the first row counts; a negative code is returned as 0.
            output = Math.Max(lOleReader.Item("Srt_Cd_Rentesoort"), 0)
        Else
            output = 0
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        ' sluit de verbinding
        _RenteboxConnection.Close()

        Return output
    End Function

	''' <summary>
	''' Geeft de rentesoort bij een rentevorm, renteafspraak en hypotheekvorm; een rentevaste soort heeft voorrang.
	''' </summary>
	''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <param name="cd_Rentevorm">Rentevorm.</param>
	''' <param name="cd_RenteAfspraak">Renteafspraak.</param>
	''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
	''' <returns>De code van de rentesoort, of 0.</returns>
    Function GetCd_Rente(ByVal cd_Mij As String, _
                         ByVal cd_Rentevorm As Int16, _
                         ByVal cd_RenteAfspraak As Int16, _
                         ByVal cd_Hypvorm As Int16) As Short Implements IRentebox.GetCd_Rente

        Dim output As Short

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        Dim lsSQL As String = "SELECT DISTINCT Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente, Rentesoorten_" & cd_Mij & ".Srt_Om_Rente" _
                              & " FROM Rente_" & cd_Mij & " INNER JOIN Rentesoorten_" & cd_Mij _
                              & " ON Rente_" & cd_Mij & ".Ren_Cd_Soort = Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente" _
                              & " WHERE" _
                              & " Rentesoorten_" & cd_Mij & ".Srt_Cd_Rentevorm = " & cd_Rentevorm _
                              & " AND Rentesoorten_" & cd_Mij & ".Srt_Cd_Rentesoort = " & cd_RenteAfspraak _
                              & " AND Rente_" & cd_Mij & ".Ren_Cd_HypVorm = " & cd_Hypvorm
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        output = 0
        Try
            TestResetConnection()

            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader

            ' Kijk of de query wat heeft opgeleverd
            If lOleReader.HasRows Then
                Do While lOleReader.Read()
                    ' Negative codes are returned as 0.
                    output = Math.Max(lOleReader.Item("Srt_Cd_Rente"), 0)

                    ' Stops at the first row whose description contains "rentevast", ignoring
                    ' case. If no row does, the code of the last row read is returned. The query
                    ' has no ORDER BY, so "last row" depends on the order the database returns.
                    If InStr(1, LCase(lOleReader.Item("Srt_Om_Rente")), "rentevast") > 0 Then Exit Do
                Loop
            End If

            lOleCmd.Cancel()
            lOleReader.Close()
            lOleReader = Nothing
        Catch ex As System.Data.OleDb.OleDbException
            _RenteboxConnection.Close()
            _RenteboxConnection = Nothing
            Initialize(_ConnectionString)
        End Try

        ' Closes the connection even when it was open before the call.
        _RenteboxConnection.Close()

        Return output
    End Function

    ''' <summary>
    ''' Although Private, this is reachable through IRentebox because it implements that interface
    ''' member.
    ''' </summary>
    Private Function GetCd_RenteMij(ByVal cd_Mij As String, _
                            ByVal cd_RenteboxSoort As Integer, _
                            ByVal cd_RenteAfspraak As Short) As String Implements IRentebox.GetCd_RenteMij

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        Dim output As String = ""

        ' Zoek de code van de maatschappij bij de rentesoort
        Dim lsSQL As String
        ' Takes the first row found for this rate type and agreement; an empty string means no row.
        lsSQL = "SELECT [Srt_Cd_RenteMij] FROM Rentesoorten_" & cd_Mij & " WHERE [Srt_Cd_Rente] = " & cd_RenteboxSoort & " AND [Srt_Cd_Rentesoort] = ?"

        Dim lOleCmd As New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleCmd.Parameters.AddWithValue("@Srt_Cd_Rentesoort", cd_RenteAfspraak)
        Dim lOleReader As OleDb.OleDbDataReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then
            lOleReader.Read()

            output = lOleReader.Item("Srt_Cd_RenteMij") & ""
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        _RenteboxConnection.Close()

        Return output
    End Function

	''' <summary>
	''' Geeft de hypotheekvorm (Hyp_Cd_Hypvorm) bij een arrangement en aflosvorm.
	''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="cd_Aflosvorm">Aflosvorm.</param>
    ''' <returns>De code van de hypotheekvorm, of 0.</returns>
    Function GetCd_Hypvorm(ByVal cd_Mij As String, _
                           ByVal cd_Arrangement As Int16, _
                           ByVal cd_Aflosvorm As Int16) As Integer Implements IRentebox.GetCd_Hypvorm

        Dim lsSQL As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        Dim output As Integer = 0

        ' Bereken de hypvorm bij de aflosvorm
        lsSQL = "SELECT [Hyp_Cd_Hypvorm] FROM Hypotheken_" & cd_Mij & " WHERE [Hyp_Cd_Aflosvorm] = " & cd_Aflosvorm & " AND [Hyp_Cd_Arrangement] = " & cd_Arrangement

        Try
            TestResetConnection()

            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader

            ' Kijk of de query wat heeft opgeleverd
            If lOleReader.HasRows Then
                lOleReader.Read()
                output = lOleReader.Item("Hyp_Cd_Hypvorm")
            End If

            lOleCmd.Cancel()
            lOleReader.Close()
            lOleReader = Nothing
        Catch ex As System.Data.OleDb.OleDbException
            _RenteboxConnection.Close()
            _RenteboxConnection = Nothing
            Initialize(_ConnectionString)
        End Try

        ' sluit de verbinding
        _RenteboxConnection.Close()

        Return output
    End Function

    ''' <summary>
    ''' Counts rows in Hypotheken_ for the arrangement and mortgage form; more than 0 gives True.
    ''' </summary>
    Function HasCd_Hypvorm(ByVal cd_Mij As String, _
                           ByVal cd_Arrangement As Int16, _
                           ByVal cd_Hypvorm As Int16) As Boolean Implements IRentebox.HasCd_Hypvorm

        Dim lsSQL As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader
        Dim _resultaat As Boolean = False

        cd_Mij = SafeMij(cd_Mij)

        Try
            If Not _RenteboxConnection Is Nothing Then
                If _RenteboxConnection.State = ConnectionState.Closed Then _
                    _RenteboxConnection.Open()
            End If
        Catch ex As Exception
            ' A connection that cannot be opened makes the answer False instead of raising an
            ' error.
            Return False
        End Try

        ' Tel de hypotheken met dit arrangement en deze hypvorm
        lsSQL = "SELECT COUNT(*) FROM Hypotheken_" & cd_Mij & " WHERE [Hyp_Cd_Arrangement] = " & cd_Arrangement & " AND [Hyp_Cd_Hypvorm] = " & cd_Hypvorm

        Try
            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader

            ' Kijk of de query wat heeft opgeleverd
            If lOleReader.HasRows Then
                lOleReader.Read()
                _resultaat = (lOleReader.Item(0) > 0)
            End If


            lOleCmd.Cancel()
            lOleReader.Close()

            ' sluit de verbinding
            _RenteboxConnection.Close()
        Catch ex As System.Data.OleDb.OleDbException
            ' A failing query also gives False, so False can mean "not found" or "not readable".
            _resultaat = False
        End Try

        Return _resultaat
    End Function

    ''' <summary>
    ''' Counts rates for the arrangement with the given NHG state; the other filters are optional.
    ''' </summary>
    Function HasToetsrente(ByVal cd_Mij As String, _
                           ByVal cd_Arrangement As Int16, _
                           ByVal an_Vast_Mnd As Int16, _
                           ByVal in_NHG As Boolean, _
                           Optional ByVal cd_Hypvorm As Int16 = 0, _
                           Optional ByVal cd_Bouwtype As Int16 = -32767, _
                           Optional ByVal Cd_Rentevorm As Int16 = 0) As Boolean Implements IRentebox.HasToetsrente

        cd_Mij = SafeMij(cd_Mij)

        ' Als de verbinding is gesloten open deze dan
        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ' Plaats een return waarde
        Dim result As Boolean = False

        ' Voer de nodige SQL commando uit
        Dim lsSQL As String

        ' Formuleer de query
        lsSQL = "SELECT COUNT(*) FROM Rente_" & cd_Mij & " WHERE Ren_Cd_Arrangement = " & cd_Arrangement

        ' Bij 0 maanden tellen ook de periodes tot en met 11 maanden mee
        If an_Vast_Mnd > -1 Then
            If an_Vast_Mnd = 0 Then
                ' A period of 0 months also covers every fixed period up to and including 11
                ' months. A negative value means no period filter. The NHG condition below is
                ' always added.
                lsSQL = lsSQL & " AND (Ren_An_Vast BETWEEN " & an_Vast_Mnd & " AND 11)"
            Else
                lsSQL = lsSQL & " AND Ren_An_Vast = " & an_Vast_Mnd
            End If
        End If

        ' Met of zonder garantie
        lsSQL = lsSQL & " AND Ren_In_NHG = " & IIf(in_NHG, "TRUE", "FALSE")

        ' Hypotheekvorm opgeven
        If cd_Hypvorm > 0 Then lsSQL = lsSQL & " AND Ren_Cd_HypVorm = " & cd_Hypvorm

        ' Bouwtype
        If Not cd_Bouwtype = -32767 Then lsSQL = lsSQL & " AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype = " & cd_Bouwtype & " OR Ren_Cd_Bouwtype = 0)", "Ren_Cd_Bouwtype = 0")

        ' Rentevormen
        If Cd_Rentevorm > 0 Then lsSQL = lsSQL & " AND Ren_Cd_Rentevorm = " & Cd_Rentevorm

        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        Try
            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader

            ' Kijk of de query wat heeft opgeleverd
            If lOleReader.HasRows Then
                lOleReader.Read()
                result = (lOleReader.Item(0) > 0)
            End If

            lOleCmd.Cancel()
            lOleReader.Close()

            ' Sluit de verbinding
            _RenteboxConnection.Close()

        Catch ex As System.Data.OleDb.OleDbException
            ' Lukt het niet om de query uit te voeren, stuur dan een false terug
            result = False
        End Try

        ' Stuur het resultaat terug
        Return result
    End Function

    ''' <summary>
    ''' Onderzoekt of Rentebox rentes kent die voldoen aan de gegeven parameters.
    ''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
    ''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
    ''' <param name="cd_Renteafspraak">Rentesoort.</param>
    ''' <param name="cd_Rentevorm1">Rentevorm van de eerste afspraak.</param>
    ''' <param name="cd_Rentevorm2">Rentevorm van een tweede afspraak.</param>
    ''' <param name="pc_Executie">Executiepercentage.</param>
    ''' <returns>True wanneer er rentes in de database voorkomen, anders False.</returns>
    Function HasRentes(ByVal cd_Mij As String, _
                       Optional ByVal cd_Arrangement As Int16 = 0, _
                       Optional ByVal cd_Hypvorm As Int16 = 0, _
                       Optional ByVal cd_RenteAfspraak As Int16 = 0, _
                       Optional ByVal cd_Rentevorm1 As Int16 = 0, _
                       Optional ByVal cd_Rentevorm2 As Int16 = 0, _
                       Optional ByVal cd_Bouwtype As Int16 = -32767, _
                       Optional ByVal an_Vast_Mnd As Int16 = 0, _
                       Optional ByVal an_Bedenk_Mnd As Int16 = 0, _
                       Optional ByVal pc_Executie As Single = 0, _
                       Optional ByVal pc_Marktwaarde As Single = -1, _
                       Optional ByVal cd_Nhg As Int16 = -1) As Boolean Implements IRentebox.HasRentes

        cd_Mij = SafeMij(cd_Mij)

        ' Als de verbinding is gesloten open deze dan
        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ' Plaats een return waarde
        Dim result As Boolean = False

        ' Voer de nodige SQL commando uit
        Dim lsSQL As String
        ' Formuleer de query
        lsSQL = "SELECT COUNT(*) FROM Rente_" & cd_Mij & " "
        lsSQL = lsSQL & "WHERE Ren_Pc >= 0 "

        ' Eerste eis: het arrangement
        If cd_Arrangement > 0 Then lsSQL = lsSQL & "AND Ren_Cd_Arrangement = " & cd_Arrangement & " "

        ' Tweede eis: de hypotheekvorm
        If cd_Hypvorm > 0 Then lsSQL = lsSQL & "AND Ren_Cd_HypVorm = " & cd_Hypvorm & " "

        ' De derde eis: de renteafspraak
        If cd_RenteAfspraak > 0 Then lsSQL = lsSQL & "AND Ren_Cd_Soort = " & cd_RenteAfspraak & " "

        ' 4 en 5: Rentevormen
        If Not cd_Rentevorm1 = 0 Then
            If Not cd_Rentevorm2 = 0 Then
                lsSQL = lsSQL & "AND (Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " OR Ren_Cd_Rentevorm = " & cd_Rentevorm2 & ") "
            Else
                lsSQL = lsSQL & "AND Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " "
            End If
        End If

        ' Bouwtype
        If Not cd_Bouwtype = -32767 Then
            lsSQL = lsSQL & "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype = " & cd_Bouwtype & " OR Ren_Cd_Bouwtype = 0)", "Ren_Cd_Bouwtype = 0") & " "
        End If

        ' Rentevaste periode en rentebedenktijd
        If an_Vast_Mnd > 0 Then lsSQL = lsSQL & "AND Ren_An_Vast = " & an_Vast_Mnd & " "
        If an_Bedenk_Mnd > 0 Then lsSQL = lsSQL & "AND Ren_An_Bedenk = " & an_Bedenk_Mnd & " "

        If Not pc_Marktwaarde = -1 Then
            If pc_Marktwaarde = 0 Then
                lsSQL = lsSQL & "AND Ren_Pc_MwVanaf = 0 "
            ElseIf pc_Marktwaarde > 0 Then
                lsSQL = lsSQL & "AND Ren_Pc_MwVanaf < " & Replace(pc_Marktwaarde, ",", ".") & " "
            End If
            lsSQL = lsSQL & _
                "AND (Ren_Pc_MwTotMet >= " & Replace(pc_Marktwaarde, ",", ".") & " OR Ren_Pc_MwTotMet = 0) "

            ' Als de Nhg een eis is, voeg deze dan ook toe
            If Not cd_Nhg = -1 Then
                lsSQL = lsSQL & "AND Ren_In_NHG = " & IIf(cd_Nhg = 1, "TRUE", "FALSE") & " "
            End If

        Else
            ' Without a market value, the default pc_Executie of 0 keeps only rows whose minimum
            ' and maximum execution are both 0.
            If pc_Executie = 0 Then
                ' Wanneer niets is ingevuld in de executie moeten de minimale en maximale executie 0 zijn
                lsSQL = lsSQL & "AND Ren_Pc_MinExecutie = 0 AND Ren_Pc_MaxExecutie = 0 "
            Else
                ' Begrens de executie op de hoogste executie die in de database voorkomt
                pc_Executie = Math.Min(pc_Executie, GetPc_MaxExecutie(cd_Mij, cd_Arrangement, cd_Hypvorm, cd_RenteAfspraak, cd_Rentevorm1, cd_Rentevorm2))
                lsSQL = lsSQL & "AND Ren_Pc_MinExecutie < " & Replace(pc_Executie, ",", ".") & _
                          " AND Ren_Pc_MaxExecutie >= " & Replace(pc_Executie, ",", ".") & " "
            End If
        End If

        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then
            lOleReader.Read()
            result = (lOleReader.Item(0) > 0)
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        ' sluit de verbinding
        _RenteboxConnection.Close()

        ' lever het resultaat
        Return result
    End Function

	''' <summary>
	''' Geeft een XML-document met alle maatschappijen waarvoor een tabel Arrangementen_ in de Rentebox-database bestaat.
	''' </summary>
	''' <returns>Een XML-document met de bestaande maatschappijen.</returns>
	Function GetMaatschappijen() As String Implements IRentebox.GetMaatschappijen

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        Dim loOleConnection As OleDb.OleDbConnection = _RenteboxConnection
        ' The four Nothing restrictions ask for every catalog, schema, table name and type. Tables
        ' are picked out by TABLE_TYPE below, so views and system tables are left out.
        Dim tables As DataTable = loOleConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, Nothing})

        Dim _isLast, _thisTable As String
        _isLast = ""
        _thisTable = ""

        Dim xml_output As New Xml.XmlDocument

        xml_output.AppendChild(xml_output.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        Dim mainnode As Xml.XmlElement = xml_output.CreateElement("maatschappijen")


        Dim i As Int16
        ' i is an Int16, which limits the loop to 32767 schema rows.
        For i = 0 To tables.Rows.Count - 1
            If tables.Rows(i).Item("TABLE_TYPE").ToString = "TABLE" Then
                _thisTable = tables.Rows(i).Item("TABLE_NAME").ToString

                ' Left(…, 14) matches the 14 characters of "Arrangementen_", and Mid from 15 takes
                ' the rest, so "Arrangementen_ab" yields "AB". _isLast drops only a name equal to
                ' the one in the previous matching row.
                If _thisTable <> _isLast And Left(_thisTable, 14) = "Arrangementen_" Then
                    Dim lNode As Xml.XmlElement = xml_output.CreateElement("maatschappij")
                    lNode.InnerText = UCase(Mid(_thisTable, 15))

                    mainnode.AppendChild(lNode)
                    _isLast = _thisTable
                End If
            End If
        Next i


        xml_output.AppendChild(mainnode)
        _RenteboxConnection.Close()

        Return xml_output.OuterXml
    End Function

	''' <summary>
	''' Geeft een XML-document met alle arrangementen van een maatschappij.
	''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <returns>Een XML-document met de arrangementen, of een lege string als er geen zijn.</returns>
    Function GetArrangementen(ByRef cd_Mij As String) As String Implements IRentebox.GetArrangementen
        Dim lsSQL, lsPost As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader
        Dim loXML As Xml.XmlDocument
        Dim loXMLe, loXMLeArrangement As Xml.XmlElement

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        lsPost = ""

        ' arrangementen ophalen voor de gekozen maatschappij en deze in de xml zetten
        lsSQL = "SELECT Arr_Cd_Arrangement, Arr_Om_Arrangement " & _
                "FROM Arrangementen_" & SafeMij(cd_Mij) & " " & _
                "ORDER BY Arr_Cd_Arrangement"


        lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleReader = lOleCmd.ExecuteReader

        ' With no arrangements the result is an empty string, not an XML document.
        If lOleReader.HasRows Then
            loXML = New Xml.XmlDocument
            loXML.AppendChild(loXML.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

            loXMLe = loXML.CreateElement("arrangementen")

            With lOleReader
                Do While .Read
                    loXMLeArrangement = loXML.CreateElement("arrangement")
                    loXMLeArrangement.AppendChild(loXML.CreateElement("cd_arrangement")).InnerText = !Arr_Cd_Arrangement
                    loXMLeArrangement.AppendChild(loXML.CreateElement("om_arrangement")).InnerText = !Arr_Om_Arrangement

                    loXMLe.AppendChild(loXMLeArrangement)
                Loop

            End With

            loXML.AppendChild(loXMLe)
            lsPost = loXML.OuterXml
        End If


        ' close the connection
        _RenteboxConnection.Close()

        Return lsPost
    End Function

	''' <summary>
	''' Geeft een XML-document met alle beschikbare aflosvormen van de opgegeven maatschappijen.
	''' </summary>
	''' <param name="cd_Mij">Afkortingen van de maatschappijen. Dit zijn NIET de namen van de databases.</param>
	''' <param name="cd_Bouwtype">Het bouwtype; 0 betekent: niet filteren.</param>
	''' <param name="cd_Arrangement">Rentebox-arrangement-code; 0 betekent: niet filteren.</param>
	''' <returns>Een XML-document met de gevraagde informatie.</returns>
    Function GetAflosvormen(ByRef cd_Mij As String(), _
                            Optional ByVal cd_Bouwtype As Int16 = 0, _
                            Optional ByVal cd_Arrangement As Int16 = 0) As String Implements IRentebox.GetAflosvormen
        Dim lbIsSet() As Boolean
        Dim li As Int16
        Dim lsVorm, lsSQL As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

		Dim lXMLelement, lXMLeVorm As Xml.XmlElement
		Dim lXMLdoc As Xml.XmlDocument

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ReDim lbIsSet(0)

        ' doorloop alle maatschappijen
        For Each lsVorm In cd_Mij

            ' skip de lege maatschappijen
            If Not lsVorm = "" Then
                lsVorm = SafeMij(lsVorm)

                ' maak de query string voor de uitlezing aan
                lsSQL = "SELECT DISTINCT Hyp_Cd_Aflosvorm " & _
                        "FROM Hypotheken_" & lsVorm & " INNER JOIN Rente_" & lsVorm & " ON Rente_" & lsVorm & ".Ren_Cd_Arrangement=Hypotheken_" & lsVorm & ".Hyp_Cd_Arrangement " & _
                        "AND Rente_" & lsVorm & ".Ren_Cd_Hypvorm=Hypotheken_" & lsVorm & ".Hyp_Cd_Hypvorm " & _
                        "WHERE Hyp_Cd_Aflosvorm <> -1 "

                If cd_Arrangement <> 0 Then lsSQL = lsSQL & "AND Rente_" & lsVorm & ".Ren_Cd_Arrangement=" & cd_Arrangement & " "
                ' Here a building type of 0 means no filter, unlike members where 0 selects only
                ' the general rows.
                If cd_Bouwtype <> 0 Then lsSQL = lsSQL & "AND (Rente_" & lsVorm & ".Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Rente_" & lsVorm & ".Ren_Cd_Bouwtype=0) "

                lsSQL = lsSQL & "ORDER BY Hypotheken_" & lsVorm & ".Hyp_Cd_Aflosvorm"

                ' Voer de query uit
                lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
                lOleReader = lOleCmd.ExecuteReader


                With lOleReader
                    Do While .Read

                        ' lbIsSet is indexed by the repayment code itself and grows to the highest
                        ' code seen. A code offered by several lenders sets the same slot, so it
                        ' is listed once.
                        If !Hyp_Cd_Aflosvorm > UBound(lbIsSet) Then
                            ReDim Preserve lbIsSet(!Hyp_Cd_Aflosvorm)
                        End If

                        lbIsSet(!Hyp_Cd_Aflosvorm) = True
                    Loop

                    .Close()
                End With
            End If
        Next

        ' Bouw het XML document op
		lXMLdoc = New Xml.XmlDocument
		lXMLdoc.AppendChild(lXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

		lXMLelement = lXMLdoc.CreateElement("aflossingsvormen")

        ' Lees de array uit en zet de vormen in volgorde
        For li = LBound(lbIsSet) + 1 To UBound(lbIsSet)
            If lbIsSet(li) Then
                lXMLeVorm = lXMLdoc.CreateElement("aflossingsvorm")

                lXMLeVorm.InnerText = li
                lXMLelement.AppendChild(lXMLeVorm)
            End If
        Next

		lXMLdoc.AppendChild(lXMLelement)
		
		_RenteboxConnection.Close()

        Return lXMLdoc.OuterXml
    End Function

	''' <summary>
	''' Geeft een XML-document met alle beschikbare renteafspraken van de opgegeven maatschappijen.
	''' </summary>
	''' <param name="cd_Mij">Afkortingen van de maatschappijen. Dit zijn NIET de namen van de databases.</param>
	''' <param name="cd_Aflosvorm">Aflosvorm; 0 betekent: niet filteren.</param>
	''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
	''' <param name="cd_Arrangement">Rentebox-arrangement-code; 0 betekent: niet filteren.</param>
	''' <returns>Een XML-document met de gevraagde informatie.</returns>
    Function GetRentesoorten(ByRef cd_Mij As String(), _
        Optional ByVal cd_Aflosvorm As Int16 = 0, _
        Optional ByVal cd_Bouwtype As Int16 = -32767, _
        Optional ByVal cd_Arrangement As Int16 = 0) As String Implements IRentebox.GetRentesoorten

        Dim lbIsSet() As Boolean
        Dim cd_Soort As Short
        Dim lsSoort, lsWhere, lsSQL As String
        Dim lXMLelement As Xml.XmlElement
        Dim lXMLdoc As Xml.XmlDocument
        Dim lXMLeSoort As Xml.XmlElement
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ReDim lbIsSet(0)

        ' ** MAAK EERST EEN LIJST VAN RENTESOORTEN DIE AAN DE WHERE EISEN VOLDOEN
        ' doorloop alle maatschappijen
        For Each lsSoort In cd_Mij

            ' skip de lege maatschappijen
            If Not lsSoort = "" Then
                lsSoort = SafeMij(lsSoort)

                ' maak de query string voor de uitlezing aan
                lsSQL = "SELECT DISTINCT Srt_Cd_Rentesoort " & _
                        "FROM (Rentesoorten_" & lsSoort & " INNER JOIN Rente_" & lsSoort & " ON Rente_" & lsSoort & ".Ren_Cd_Rentevorm=Rentesoorten_" & lsSoort & ".Srt_Cd_Rentevorm " & _
                        "AND Rente_" & lsSoort & ".Ren_Cd_Soort=Rentesoorten_" & lsSoort & ".Srt_Cd_Rente) " & _
                        "INNER JOIN Hypotheken_" & lsSoort & " ON Hypotheken_" & lsSoort & ".Hyp_Cd_Arrangement=Rente_" & lsSoort & ".Ren_Cd_Arrangement " & _
                        "AND Hypotheken_" & lsSoort & ".Hyp_Cd_Hypvorm=Rente_" & lsSoort & ".Ren_Cd_Hypvorm "

                ' Eisen
                lsWhere = ""
                If Not cd_Arrangement = 0 Then lsWhere = lsWhere & "Rente_" & lsSoort & ".Ren_Cd_Arrangement=" & cd_Arrangement & " "
                If Not cd_Aflosvorm = 0 Then
                    If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                    lsWhere = lsWhere & "Hypotheken_" & lsSoort & ".Hyp_Cd_Aflosvorm=" & cd_Aflosvorm & " "
                End If
                If Not cd_Bouwtype = -32767 Then
                    If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                    lsWhere = lsWhere & "(Rente_" & lsSoort & ".Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Rente_" & lsSoort & ".Ren_Cd_Bouwtype=0) "
                End If
                ' WHERE is only added when at least one condition exists. Each later condition
                ' prefixes "AND " only when something precedes it.
                If Not lsWhere = "" Then lsWhere = "WHERE " & lsWhere

                lsSQL = lsSQL & _
                    lsWhere & _
                    "ORDER BY Rentesoorten_" & lsSoort & ".Srt_Cd_Rentesoort"

                ' Voer de query uit
                lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
                lOleReader = lOleCmd.ExecuteReader


                With lOleReader
                    Do While .Read

                        ' Same indexing by code as in GetAflosvormen: the array grows to the
                        ' highest agreement code, and duplicates across lenders set the same slot.
                        If !Srt_Cd_Rentesoort > UBound(lbIsSet) Then
                            ReDim Preserve lbIsSet(!Srt_Cd_Rentesoort)
                        End If

                        lbIsSet(!Srt_Cd_Rentesoort) = True
                    Loop

                    .Close()
                End With

                lOleReader.Close()
            End If
        Next


        ' Bouw het XML document op
        lXMLdoc = New Xml.XmlDocument
        lXMLdoc.AppendChild(lXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        lXMLelement = lXMLdoc.CreateElement("soorten")

        ' Lees de array uit
        For cd_Soort = LBound(lbIsSet) + 1 To UBound(lbIsSet)
            If lbIsSet(cd_Soort) Then
                lXMLeSoort = lXMLdoc.CreateElement("soort")
                lXMLeSoort.InnerText = cd_Soort

                lXMLelement.AppendChild(lXMLeSoort)
            End If
        Next

        'Set to the document element
        lXMLdoc.AppendChild(lXMLelement)

        ' sluit de verbinding
        _RenteboxConnection.Close()

        Return lXMLdoc.OuterXml
    End Function

	''' <summary>
	''' Geeft een XML document met alle rentes van de opgegeven maatschappijen die aan de eisen voldoen.
	''' </summary>
    ''' <param name="cd_Maatschappij">Afkortingen van de maatschappijen. Dit zijn NIET de namen van de databases.</param>
	''' <param name="cd_Aflosvorm">Aflosvorm; 0 betekent: niet filteren.</param>
	''' <param name="cd_Rentesoort">Renteafspraak; 0 betekent: niet filteren.</param>
	''' <param name="an_Rentevast">Rentevaste periode in maanden; -1 betekent: niet filteren.</param>
	''' <param name="an_Rentebedenk">Rentebedenktijd in maanden; -1 betekent: niet filteren.</param>
	''' <param name="pc_Bandbreedte">Bandbreedte in procenten.</param>
	''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
	''' <param name="cd_Arrangement">Rentebox-arrangement-code; 0 betekent: niet filteren.</param>
	''' <returns>Een XML-document met de renteinformatie.</returns>
    Function GetRentes(ByRef cd_Maatschappij As String(), _
                       ByVal cd_Aflosvorm As Int16, _
                       ByVal cd_Rentesoort As Int16, _
                       ByVal an_Rentevast As Int16, _
                       ByVal an_Rentebedenk As Int16, _
                       ByVal pc_Bandbreedte As Single, _
                       Optional ByVal cd_Bouwtype As Int16 = -32767, _
                       Optional ByVal cd_Arrangement As Int16 = 0, _
                       Optional ByVal pc_Marktwaarde As Single = -1, _
                       Optional ByVal cd_Nhg As Int16 = -1) As String Implements IRentebox.GetRentes

        Dim lsSQL, lsWhere As String
        Dim lsCd_Maatschappij As String
        Dim lXMLdoc As Xml.XmlDocument
        Dim lXMLelement, lXMLeRente As Xml.XmlElement
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ' Plaats alle resultaten in een xml-document
        lXMLdoc = New Xml.XmlDocument
        lXMLdoc.AppendChild(lXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        lXMLelement = lXMLdoc.CreateElement("rentes")

        ' doorloop alle te selecteren maatschappijen
        For Each lsCd_Maatschappij In cd_Maatschappij
            If Not lsCd_Maatschappij = "" Then
                lsCd_Maatschappij = SafeMij(lsCd_Maatschappij)

                Try
                    lsSQL = "SELECT Rentesoorten_" & lsCd_Maatschappij & ".Srt_Om_Rente, " & _
                            "Rentesoorten_" & lsCd_Maatschappij & ".Srt_Cd_Rente, " & _
                            "Rentesoorten_" & lsCd_Maatschappij & ".Srt_Cd_Rentesoort, " & _
                            "Hypotheken_" & lsCd_Maatschappij & ".Hyp_Om_Hypotheek, " & _
                            "Hypotheken_" & lsCd_Maatschappij & ".Hyp_Cd_Hypvorm, " & _
                            "Arrangementen_" & lsCd_Maatschappij & ".Arr_Om_Arrangement, " & _
                            "Arrangementen_" & lsCd_Maatschappij & ".Arr_Cd_Arrangement, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_An_Vast, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_An_Bedenk, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc_Bandbreedte, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc_MinExecutie, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc_MaxExecutie, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc_MwVanaf, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc_MwTotMet, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_In_NHG, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc " & _
                            "FROM ((Rente_" & lsCd_Maatschappij & " INNER JOIN Arrangementen_" & lsCd_Maatschappij & " ON Arrangementen_" & lsCd_Maatschappij & ".Arr_Cd_Arrangement=Rente_" & lsCd_Maatschappij & ".Ren_Cd_Arrangement) " & _
                            "INNER JOIN Rentesoorten_" & lsCd_Maatschappij & " ON Rente_" & lsCd_Maatschappij & ".Ren_Cd_Rentevorm=Rentesoorten_" & lsCd_Maatschappij & ".Srt_Cd_Rentevorm AND Rente_" & lsCd_Maatschappij & ".Ren_Cd_Soort=Rentesoorten_" & lsCd_Maatschappij & ".Srt_Cd_Rente) " & _
                            "INNER JOIN Hypotheken_" & lsCd_Maatschappij & " ON Hypotheken_" & lsCd_Maatschappij & ".Hyp_Cd_Arrangement=Rente_" & lsCd_Maatschappij & ".Ren_Cd_Arrangement AND Hypotheken_" & lsCd_Maatschappij & ".Hyp_Cd_Hypvorm=Rente_" & lsCd_Maatschappij & ".Ren_Cd_Hypvorm "

                    ' bepaal de extra eisen van het arrangement
                    lsWhere = ""
                    If Not cd_Arrangement = 0 Then lsWhere = lsWhere & "Ren_Cd_Arrangement=" & cd_Arrangement & " "
                    If Not cd_Aflosvorm = 0 Then
                        If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                        lsWhere = lsWhere & "Hypotheken_" & lsCd_Maatschappij & ".Hyp_Cd_Aflosvorm=" & cd_Aflosvorm & " "
                    End If
                    If Not cd_Rentesoort = 0 Then
                        If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                        lsWhere = lsWhere & "Rentesoorten_" & lsCd_Maatschappij & ".Srt_Cd_Rentesoort=" & cd_Rentesoort & " "
                    End If
                    If Not an_Rentevast = -1 Then
                        If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                        ' Filtering on a fixed period also requires an exact bandwidth match, so
                        ' pass 0 to get periods without bandwidth.
                        lsWhere = lsWhere & "Rente_" & lsCd_Maatschappij & ".Ren_An_Vast=" & an_Rentevast & " AND " & _
                                  "Rente_" & lsCd_Maatschappij & ".Ren_Pc_Bandbreedte=" & Replace(pc_Bandbreedte, ",", ".") & " "
                    End If
                    If Not an_Rentebedenk = -1 Then
                        If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                        lsWhere = lsWhere & "Rente_" & lsCd_Maatschappij & ".Ren_An_Bedenk=" & an_Rentebedenk & " "
                    End If

                    If Not cd_Bouwtype = -32767 Then
                        If Not lsWhere = "" Then lsWhere = lsWhere & "AND "
                        lsWhere = lsWhere & "(Rente_" & lsCd_Maatschappij & ".Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Rente_" & lsCd_Maatschappij & ".Ren_Cd_Bouwtype=0) "
                    End If


                    If Not pc_Marktwaarde = -1 Then
                        If pc_Marktwaarde = 0 Then
                            lsWhere = lsWhere & "AND Ren_Pc_MwVanaf = 0 "
                        ElseIf pc_Marktwaarde > 0 Then
                            lsWhere = lsWhere & "AND Rente_" & lsCd_Maatschappij & ".Ren_Pc_MwVanaf < " & Replace(pc_Marktwaarde, ",", ".") & " "
                        End If
                        lsWhere = lsWhere & _
                            "AND (Rente_" & lsCd_Maatschappij & ".Ren_Pc_MwTotMet >= " & Replace(pc_Marktwaarde, ",", ".") & " OR Rente_" & lsCd_Maatschappij & ".Ren_Pc_MwTotMet = 0) "

                        ' Als de Nhg een eis is, voeg deze dan ook toe
                        If Not cd_Nhg = -1 Then
                            lsWhere = lsWhere & "AND Rente_" & lsCd_Maatschappij & ".Ren_In_NHG = " & IIf(cd_Nhg = 1, "TRUE", "FALSE") & " "
                        End If
                    End If

                    ' The market-value conditions start with AND, also when nothing precedes them.
                    If lsWhere.StartsWith("AND ") Then lsWhere = lsWhere.Substring(4)
                    If Not lsWhere = "" Then lsWhere = "WHERE " & lsWhere

                    ' Zet een query op die gegevens voor de lijst gaan ophalen
                    lsSQL = lsSQL & _
                            lsWhere & _
                            "ORDER BY Rente_" & lsCd_Maatschappij & ".Ren_Cd_Arrangement, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Cd_Hypvorm, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Cd_Soort, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_An_Bedenk ASC, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_An_Vast, " & _
                            "Rente_" & lsCd_Maatschappij & ".Ren_Pc_Bandbreedte"

                    ' open een reader op basis van de query
                    lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
                    lOleReader = lOleCmd.ExecuteReader


                    With lOleReader
                        Do While .Read
                            ' Voeg de desbetreffende values toe aan het XML document
                            lXMLeRente = lXMLdoc.CreateElement("rente")
                            ' The abbreviation is written as filtered by SafeMij, not as the
                            ' caller passed it.
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("cd_maatschappij")).InnerText = lsCd_Maatschappij
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("cd_arrangement")).InnerText = !Arr_Cd_Arrangement
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("om_arrangement")).InnerText = !Arr_Om_Arrangement
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("cd_hypotheek")).InnerText = !Hyp_Cd_Hypvorm
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("om_hypotheek")).InnerText = !Hyp_Om_Hypotheek
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("cd_renteafspraak")).InnerText = !Srt_Cd_Rentesoort
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("cd_rentesoort")).InnerText = !Srt_Cd_Rente
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("om_rentesoort")).InnerText = !Srt_Om_Rente
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("an_rentevast")).InnerText = !Ren_An_Vast
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("an_rentebedenk")).InnerText = !Ren_An_Bedenk
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("pc_bandbreedte")).InnerText = !Ren_Pc_Bandbreedte
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("pc_minexecutie")).InnerText = !Ren_Pc_MinExecutie
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("pc_maxexecutie")).InnerText = !Ren_Pc_MaxExecutie
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("pc_mwvanaf")).InnerText = !Ren_Pc_MwVanaf
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("pc_mwtotmet")).InnerText = !Ren_Pc_MwTotMet
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("in_nhg")).InnerText = !Ren_In_NHG
                            lXMLeRente.AppendChild(lXMLdoc.CreateElement("pc_rente")).InnerText = !Ren_Pc
                            lXMLelement.AppendChild(lXMLeRente)
                        Loop

                        ' sluit de reader
                        .Close()
                    End With

                    lOleReader.Close()
                Catch ex As System.Data.OleDb.OleDbException
                    ' Query is onlogisch ingevuld, en daarom wordt deze overgeslagen
                End Try

            End If
        Next

        'Set to the document element
        lXMLdoc.AppendChild(lXMLelement)

        ' sluit de verbinding
        _RenteboxConnection.Close()

        ' return alle resultaten
        Return lXMLdoc.OuterXml
    End Function

	''' <summary>
	''' Geeft de ingangsdatum van een arrangement van een maatschappij.
	''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
    ''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
	''' <returns>Een date.</returns>
    Function GetDt_IngangArrangement(ByVal cd_Mij As String, _
                                     ByVal cd_Arrangement As Int16) As Date Implements IRentebox.GetDt_IngangArrangement
        Dim lsSQL As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        cd_Mij = SafeMij(cd_Mij)

        ' kijk of de connectie is geopend
        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        ' With no matching arrangement the result stays Nothing, which for Date is the type's
        ' default value.
        GetDt_IngangArrangement = Nothing

        ' maak de query aan
        lsSQL = "SELECT Arr_Dt_Ingang " & _
                "FROM Arrangementen_" & cd_Mij & " " & _
                "WHERE Arr_Cd_Arrangement = " & cd_Arrangement


        lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then
            lOleReader.Read()

            GetDt_IngangArrangement = lOleReader!Arr_Dt_Ingang
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        ' sluit de verbinding
        _RenteboxConnection.Close()

    End Function

	''' <summary>
	''' Geeft een XML document met de marktwaardekolommen (NHG, vanaf en tot en met) van Rentebox.
	''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <param name="cd_Arrangement">Rentebox-arrangement-code.</param>
	''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
	''' <param name="cd_Renteafspraak">Renteafspraak.</param>
	''' <param name="cd_Rentevorm1">Rentevorm van de eerste afspraak.</param>
	''' <param name="cd_Rentevorm2">Rentevorm van een tweede afspraak.</param>
	''' <param name="cd_Bouwtype">Het bouwtype; -32767 betekent: niet filteren.</param>
	''' <returns>Een XML document met de marktwaardekolommen.</returns>
    Function GetMarktwaardeKolommen(ByVal cd_Mij As String, _
                                    ByVal cd_Arrangement As Int16, _
                                    ByVal cd_Hypvorm As Int16, _
                                    ByVal cd_Renteafspraak As Int16, _
                                    ByVal cd_Rentevorm1 As Int16, _
                                    ByVal cd_Rentevorm2 As Int16, _
                                    Optional ByVal cd_Bouwtype As Int16 = -32767) As String Implements IRentebox.GetMarktwaardeKolommen

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        Dim lsSQL, lsWhere As String, lsWhereBTWN, lsWhereRentevorm As String
        Dim lXMLdoc As Xml.XmlDocument
        Dim lXMLeKolom, lXMLeMainNode As Xml.XmlElement
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        lsSQL = ""
        lsWhere = ""
        lsWhereBTWN = ""

        ' Let op, we willen een XML document laten retourneren
        lXMLdoc = New Xml.XmlDocument
        lXMLdoc.AppendChild(lXMLdoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))

        ' Check eerste eis
        If Not cd_Hypvorm = 0 Then
            ' A mortgage form of 0 is turned into "any form above 0".
            lsWhere = "WHERE Ren_Cd_HypVorm = " & cd_Hypvorm & " "
        Else
            lsWhere = "WHERE Ren_Cd_HypVorm > " & cd_Hypvorm & " "
        End If

        ' Tweede eis
        If Not cd_Arrangement = 0 Then lsWhere = lsWhere & "AND Ren_Cd_Arrangement = " & cd_Arrangement & " "

        ' Derde eis
        If Not cd_Renteafspraak = 0 Then lsWhere = lsWhere & "AND Rentesoorten_" & cd_Mij & ".Srt_Cd_Rentesoort = " & cd_Renteafspraak & " "

        ' Vierde en vijfde eis
        If Not cd_Rentevorm1 = 0 Then
            If Not cd_Rentevorm2 = 0 Then
                lsWhereRentevorm = "AND (Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " OR Ren_Cd_Rentevorm = " & cd_Rentevorm2 & ") "
            Else
                lsWhereRentevorm = "AND Ren_Cd_Rentevorm = " & cd_Rentevorm1 & " "
            End If
        Else
            lsWhereRentevorm = ""
        End If
        lsWhere = lsWhere & lsWhereRentevorm

        ' Bouwtype
        If Not cd_Bouwtype = -32767 Then
            lsWhereBTWN = "AND " & IIf(cd_Bouwtype <> 0, "(Ren_Cd_Bouwtype=" & cd_Bouwtype & " OR Ren_Cd_Bouwtype=0)", "Ren_Cd_Bouwtype=0") & " "
        Else
            lsWhereBTWN = ""
        End If
        lsWhere = lsWhere & lsWhereBTWN


        ' Query samenstellen voor het gereedmaken van de waardekolom
        lsSQL = _
            "SELECT DISTINCT [Ren_In_NHG], [Ren_Pc_MwVanaf], [Ren_Pc_MwTotMet] " & _
            "FROM Rente_" & cd_Mij & " INNER JOIN Rentesoorten_" & cd_Mij & " ON Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente = Rente_" & cd_Mij & ".Ren_Cd_Soort " & _
            lsWhere & _
            "ORDER BY [Ren_In_NHG], [Ren_Pc_MwVanaf], [Ren_Pc_MwTotMet]"

        ' DISTINCT over NHG, from and to-and-including gives one column per class combination.
        lXMLeMainNode = lXMLdoc.CreateElement("marktwaardekolommen")

        Try
            TestResetConnection()

            ' Voer de query uit
            lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
            lOleReader = lOleCmd.ExecuteReader

            With lOleReader
                Do While .Read
                    lXMLeKolom = lXMLdoc.CreateElement("marktwaardekolom")
                    lXMLeKolom.AppendChild(lXMLdoc.CreateElement("in_nhg")).InnerText = !Ren_In_NHG
                    lXMLeKolom.AppendChild(lXMLdoc.CreateElement("pc_mwvanaf")).InnerText = !Ren_Pc_MwVanaf
                    lXMLeKolom.AppendChild(lXMLdoc.CreateElement("pc_mwtotmet")).InnerText = !Ren_Pc_MwTotMet
                    lXMLeMainNode.AppendChild(lXMLeKolom)

                Loop
            End With

            lOleCmd.Cancel()
            lOleReader.Close()
        Catch ex As System.Data.OleDb.OleDbException
            _RenteboxConnection.Close()
            _RenteboxConnection = Nothing
            Initialize(_ConnectionString)
        End Try

        lXMLdoc.AppendChild(lXMLeMainNode)
        _RenteboxConnection.Close()

        Return lXMLdoc.OuterXml
    End Function

	''' <summary>
	''' Geeft de omschrijving van een rentesoort bij een rentevorm en hypotheekvorm.
	''' </summary>
    ''' <param name="cd_Mij">Afkorting van de maatschappij. Dit is NIET de naam van de database.</param>
	''' <param name="cd_Rentevorm">Rentevorm.</param>
	''' <param name="cd_Renteboxsoort">Rentesoort.</param>
	''' <param name="cd_Hypvorm">Hypotheekvorm.</param>
	''' <returns>De omschrijving, of een lege string.</returns>
    Function GetOm_Renteafspraak(ByVal cd_Mij As String, _
                                 ByVal cd_Rentevorm As Int16, _
                                 ByVal cd_Renteboxsoort As Int16, _
                                 ByVal cd_Hypvorm As Int16) As String Implements IRentebox.GetOm_Renteafspraak

        cd_Mij = SafeMij(cd_Mij)

        If _RenteboxConnection.State = ConnectionState.Closed Then _
            _RenteboxConnection.Open()

        Dim lsOutput As String
        Dim lsSQL As String
        Dim lOleCmd As OleDb.OleDbCommand
        Dim lOleReader As OleDb.OleDbDataReader

        ' Zoek de omschrijving van de rentesoort
        lsSQL = "SELECT DISTINCT Rentesoorten_" & cd_Mij & ".Srt_Om_Rente " & _
                "FROM Rente_" & cd_Mij & " " & _
                "INNER JOIN Rentesoorten_" & cd_Mij & " ON Rente_" & cd_Mij & ".Ren_Cd_Soort = Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente " & _
                "WHERE Rentesoorten_" & cd_Mij & ".Srt_Cd_Rentevorm = " & cd_Rentevorm & " " & _
                "AND Rentesoorten_" & cd_Mij & ".Srt_Cd_Rente = " & cd_Renteboxsoort & " AND Rente_" & cd_Mij & ".Ren_Cd_HypVorm = " & cd_Hypvorm

        lOleCmd = New OleDb.OleDbCommand(lsSQL, _RenteboxConnection)
        lOleReader = lOleCmd.ExecuteReader

        ' Kijk of de query wat heeft opgeleverd
        If lOleReader.HasRows Then
            lOleReader.Read()
            ' Only the first description is returned when several match.
            lsOutput = lOleReader!Srt_Om_Rente
        Else
            lsOutput = ""
        End If

        lOleCmd.Cancel()
        lOleReader.Close()

        ' sluit de verbinding
        _RenteboxConnection.Close()

        Return lsOutput
    End Function

#Region " Initialize "

    ''' <summary>
    ''' Houdt alleen letters, cijfers en underscores over van de afkorting van een maatschappij, omdat deze in tabelnamen wordt gebruikt.
    ''' </summary>
    Private Shared Function SafeMij(ByVal cd_Mij As String) As String
        ' The abbreviation is pasted into table names such as Rente_ and Rentesoorten_, so every
        ' character other than ASCII letters, digits and underscore is removed; "a-b c" becomes
        ' "abc". Case is kept, so later comparisons such as cd_Mij = "DL" stay case sensitive.
        ' Nothing is returned unchanged.
        If cd_Mij Is Nothing Then Return cd_Mij
        Return System.Text.RegularExpressions.Regex.Replace(cd_Mij, "[^A-Za-z0-9_]", "")
    End Function

    ''' <summary>
    ''' Counts uses of the shared connection. Once the count has passed 100 and _In_LockReset is
    ''' False, it closes the connection, builds a new one from _ConnectionString, opens it and
    ''' starts counting from zero. Because _RenteboxConnection is replaced here, callers must run
    ''' this before creating their OleDbCommand. A command created earlier would still hold the old,
    ''' closed connection.
    ''' </summary>
    Private Sub TestResetConnection()
        ' kijk hoe vaak er gebruik wordt gemaakt van de verbinding:
        ' _An_Reads > 100 en we zijn niet bezig de connectie te resetten
        If _An_Reads > 100 And Not _In_LockReset Then
            _RenteboxConnection.Close()
            _RenteboxConnection = Nothing
            GC.Collect()

            Initialize(_ConnectionString)
            ' The new connection is opened straight away because the caller opened the old one and
            ' carries on as if it were still open.
            _RenteboxConnection.Open()

            _An_Reads = 0

        Else
            _An_Reads = _An_Reads + 1
        End If
    End Sub

    ''' <summary>
    ''' Maakt een verbinding met de Rentebox-database. Een connectionstring ziet er bijvoorbeeld als volgt uit:
    ''' "Provider=Microsoft.Jet.OLEDB.4.0;Persist Security Info=False;Jet OLEDB:Database Password=&lt;wachtwoord&gt;"
    ''' </summary>
    ''' <param name="connectionString">De connectionstring van de database.</param>
    Public Sub Initialize(ByVal connectionString As String) Implements IRentebox.Initialize

        ' The connection is only created here; every member opens it on demand.
        _RenteboxConnection = New OleDb.OleDbConnection
        _RenteboxConnection.ConnectionString = connectionString

        ' Stored because TestResetConnection and the error handlers rebuild the connection from
        ' this string.
        _ConnectionString = connectionString

    End Sub

#End Region

#End Region

#Region "Constructors Destructors"
    ''' <summary>
    ''' Creates the connection object without opening it.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        Initialize(connectionString)
    End Sub

    ''' <summary>
    ''' COM clients create the class through this constructor. Initialize must then be called before
    ''' any other member, because _RenteboxConnection stays Nothing until then.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

End Class
