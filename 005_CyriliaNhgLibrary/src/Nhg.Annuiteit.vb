Imports System.Math
Imports TariefLibrary.Cyrilia.TariefLibrary

Partial Public Class Nhg
	Implements INhg

#Region "Declaraties"
	Private _Bd_Toegestane_Jaarlast(10) As Double
	Private _Pc_Toetsrente As Single = 6
	Private _In_VerruimdeNormOversluiten As Boolean = False
	Private _Bd_OndergrensWoonquoteTweeverdieners As Double = 0
	Private _Bd_FictieveJaarlast(10) As Double
	Private _Cd_Arrangement As Integer = 0
	Private _Bd_OverigeFinanciering(2) As Double
	Private _Bd_EWS_Bestaand As Double = 0
	Private _Pc_InkomenMeetellen(24, 9) As Single
	Private _Om_InkomenMeetellen(24, 9) As String

#End Region

#Region "Private structures"
	Private Structure MaandlastEnRuimteStructure
		Dim Bd_ToegestaneMaandlast As Double
		Dim Bd_FictieveMaandlast As Double
		Dim Bd_Ruimte As Double
		Dim Mnd_Van As Int16
		Dim Mnd_TotMet As Int16
	End Structure
	Private Structure WerkelijkeMaandlastEnRuimteStructure
		Dim Bd_FictieveMaandlastBox1 As Double
		Dim Bd_RuimteFictMaandlast As Double
		Dim Bd_ToegestaneMaandlast As Double
		Dim Bd_WerkelijkeMaandlast As Double
		Dim Bd_Ruimte As Double
		Dim Bd_RuimteNietAfgetopt As Double
		Dim Bd_ContanteWaarde As Double
		Dim Mnd_Van As Int16
		Dim Mnd_TotMet As Int16
	End Structure
	Private Structure ToegestaneMaandlastStructure
		Dim Bd_ToegestaneMaandlast As Double
		Dim An_LooptijdMnd As Integer
		Dim Bd_MaximaleHypotheek As Double
	End Structure
#End Region

#Region " ****** Routines t.b.v. NHG-module ******* "
	''' <summary>
	''' Monthly cost of the remaining debt: a deductible (box 1) part plus a non-deductible (box 3)
	''' part. It returns 0 unless rate, term and amount are all positive. mnd indexes both woonquote
	''' arrays, so they must hold that index.
	''' </summary>
	Function CalcMaandlastRestschuld(Optional ByVal mnd As Integer = 1) As Double Implements INhg.CalcMaandlastRestschuld
		' *****************************************************
		'Functie		: CalcMaandlastRestschuld
		'Syntax 		: double CalcMaandlastRestschuld()
		'Omschrijving 	: Bereken de maandlast voor de restschuld t.b.v. financiering
		'Parameters 	:
		'Afhankelijk van: AnnuiteitsFactorMnd
		'Input 	:
		'Output	:
		' *****************************************************

		Dim bd_MaandlastRestschuld As Double = 0
		Dim An_RestschuldMnd As Integer
		Dim jaarLastRestschuldBox1 As Double
		Dim jaarLastRestschuldBox3 As Double
		Dim bd_rest3 As Double

		'bij de sneltoets zonder opgegeven looptijd wordt 180 maanden aangenomen
		An_RestschuldMnd = IIf(Me._An_RestschuldMnd = 0 And Me._In_Sneltoets = True, 180, Me._An_RestschuldMnd)

		jaarLastRestschuldBox1 = 0
		jaarLastRestschuldBox3 = 0
		' The positive-term test also guards the divisions by An_RestschuldMnd below.
		If _Pc_Restschuld > 0 And An_RestschuldMnd > 0 And _Bd_Restschuld > 0 Then

			'het niet aftrekbare deel van de restschuld valt in box 3
			bd_rest3 = Max(_Bd_Restschuld - _Bd_RestschuldAftrekbaar, 0)

			' Box 3 is clamped at 0, so a deductible amount above the total debt gives no box 3
			' cost. Value 2 under GHF selects linear repayment; anything else uses the annuity
			' factor.
			If Me._In_Ghf And _Cd_AflosvormRestschuld = TYPAFLOSVORMLINEAIR Then
				If _Bd_RestschuldAftrekbaar > 0 Then
					' Linear repayment: one month's principal plus one month's interest (pc/1200)
					' on the average of the balance before and after that payment. For example,
					' 120000 over 240 months at 6 gives 500 + (120000 + 119500) / 2 * 0.005 =
					' 1098.75.
					jaarLastRestschuldBox1 = _Bd_RestschuldAftrekbaar / An_RestschuldMnd + ((_Bd_RestschuldAftrekbaar + (_Bd_RestschuldAftrekbaar - _Bd_RestschuldAftrekbaar / An_RestschuldMnd)) / 2 * (_Pc_Restschuld / 1200))
				End If
				' And does not short-circuit, so _Pc_WoonquoteBox3(mnd) is read even when bd_rest3
				' is 0. The > 0 test keeps the ratio below from dividing by zero.
				If bd_rest3 > 0 And _Pc_WoonquoteBox3(mnd) > 0 Then
					' The box 3 cost is scaled by the box 1 to box 3 woonquote ratio. For example,
					' quotes of 20 and 25 keep 0.8 of it.
					jaarLastRestschuldBox3 = (bd_rest3 / An_RestschuldMnd + (bd_rest3 + (bd_rest3 - bd_rest3 / An_RestschuldMnd)) / 2 * (_Pc_Restschuld / 1200)) * (_Pc_WoonquoteBox1(mnd) / _Pc_WoonquoteBox3(mnd))
				End If
			Else
				If _Bd_RestschuldAftrekbaar > 0 Then
					'consumptieve berekening via de annuiteitsfactor
					jaarLastRestschuldBox1 = _Bd_RestschuldAftrekbaar / AnnuiteitsFactorMnd(An_RestschuldMnd, _Pc_Restschuld)
				End If
				If bd_rest3 > 0 And _Pc_WoonquoteBox3(mnd) > 0 Then
					jaarLastRestschuldBox3 = bd_rest3 / AnnuiteitsFactorMnd(An_RestschuldMnd, _Pc_Restschuld) * (_Pc_WoonquoteBox1(mnd) / _Pc_WoonquoteBox3(mnd))
				End If

			End If
			bd_MaandlastRestschuld = jaarLastRestschuldBox1 + jaarLastRestschuldBox3
		End If

		Return bd_MaandlastRestschuld

	End Function

#End Region

#Region " ****** Overige Algoritmen ****** "

	''' <summary>
	''' _Tarieven must be set before this call. It differs from GetWoonquoteConsumptief only in the
	''' third argument, which is False here.
	''' </summary>
	Function GetWoonquote(ByVal Bd_Inkomen As Double, ByVal In_Buitenlands As Boolean, ByVal In_AOW As Boolean, ByVal pc_Toetsrente As Single) As Single Implements INhg.GetWoonquote
		' *****************************************************
		'Functie		: GetWoonquote
		'Syntax 		: double GetWoonquote()
		'Omschrijving 	: haal de woonquote
		'Parameters 	:
		'Afhankelijk van:
		'Input 	:
		'Output	:
		' *****************************************************

		Return Me._Tarieven.Nhg.GetPc_Toegestane_FinLast(Bd_Inkomen, In_Buitenlands, False, In_AOW, pc_Toetsrente)
	End Function

	Public Function GetWoonquoteConsumptief(ByVal Bd_Inkomen As Double, ByVal In_Buitenlands As Boolean, ByVal In_AOW As Boolean, ByVal pc_Toetsrente As Single) As Single Implements INhg.GetWoonquoteConsumptief
		' *****************************************************
		'Functie		: GetWoonquoteConsumptief
		'Syntax 		: double GetWoonquoteConsumptief()
		'Omschrijving 	: haal de woonquote voor consumptief
		'Parameters 	:
		'Afhankelijk van:
		'Input 	:
		'Output	:
		' *****************************************************

		Return Me._Tarieven.Nhg.GetPc_Toegestane_FinLast(Bd_Inkomen, In_Buitenlands, True, In_AOW, pc_Toetsrente)
	End Function
	''' <summary>
	''' Weighted rate = sum(amount * term * rate) / sum(amount * term), rounded to 3 decimals. For
	''' example, 100000 for 360 months at 5 and 50000 for 120 months at 3 give 198000000 / 42000000
	''' = 4.714. The state rate stays when there is no loan element or either sum is not positive.
	''' </summary>
	Function CalcToetsrente() As Single Implements INhg.CalcToetsrente
		' *****************************************************
		'Functie		: CalcToetsrente
		'Syntax 		: double CalcToetsrente()
		'Omschrijving 	: Berekent de gewogen toetsrente o.b.v. de lening
		'Parameters 	:
		'Afhankelijk van:
		'			GetToetsrenteTellerNoemer
		'Input 	: _LeningElement.SelectNodes("leningdeel")
		'Output	:
		' *****************************************************

		Dim bd_rtt As Double
		Dim bd_rtn As Double

		CalcToetsrente = Me._Pc_Staatsrente

		If Me._LeningElement Is Nothing Then
			Exit Function

		Else
			' bd_rtt and bd_rtn start at 0 here; the called sub only adds to them.
			GetToetsrenteTellerNoemer(bd_rtt, bd_rtn)
		End If

		If bd_rtn > 0 And bd_rtt > 0 Then
			CalcToetsrente = Round(bd_rtt / bd_rtn, 3)
		End If
	End Function

	''' <summary>
	''' Adds to the ByRef sums without resetting them, so callers must pass zeros.
	''' </summary>
	Private Sub GetToetsrenteTellerNoemer(ByRef teller As Double, ByRef noemer As Double)
		' *****************************************************
		'Functie		: GetToetsrenteTellerNoemer
		'Syntax 		: Private Sub GetToetsrenteTellerNoemer()
		'Omschrijving 	: Bepaal de teller en noemer t.b.v. de toetsrente
		'Parameters 	:
		'Afhankelijk van:
		'			GetToetsrenteTellerNoemerLnd
		'Input 	: _LeningElement.SelectNodes("leningdeel")
		'Output	:
		' *****************************************************
		Dim lnd As Xml.XmlElement
		Dim lndlst As Xml.XmlNodeList

		lndlst = _LeningElement.SelectNodes("leningdeel")
		'Alle leningdelen doornemen
		For Each lnd In lndlst
			GetToetsrenteTellerNoemerLnd(lnd, teller, noemer)
		Next 'leningdeel
	End Sub
	''' <summary>
	''' Each included part adds its amount * term to noemer and that weight times its rate to
	''' teller.
	''' </summary>
	Private Sub GetToetsrenteTellerNoemerLnd(ByRef leningdeelElement As Xml.XmlElement, ByRef teller As Double, ByRef noemer As Double)
		' *****************************************************
		'Functie		: GetToetsrenteTellerNoemerLnd
		'Syntax 		: Private Sub GetToetsrenteTellerNoemerLnd()
		'Omschrijving 	:
		'Parameters 	:
		'Afhankelijk van:
		'			Read_NodeAsBoolean
		'			Read_NodeAsDate
		'			Read_NodeAsDouble
		'			Read_NodeAsInteger
		'			Get_Pc_ToetsrenteLeningdeel
		'Input 	: leningdeelElement
		'Output	: teller: bedrag * looptijd * pc rente, opgeteld over de leningdelen
		'			noemer: bedrag * looptijd, opgeteld over de leningdelen
		'			starters- en restschuldleningdelen tellen niet mee
		' *****************************************************

		Dim Bd_LndBedrag As Double
		Dim Dt_End As Date
		Dim Dt_AanvangLnd As Date
		Dim In_Annuiteit As Boolean
		Dim Looptijd As Integer
		Dim Pc_RentevastLndW As Single
		Dim expectedAflosVormTypes() As Integer

		'niet meenemen als :
		If Read_NodeAsBoolean(leningdeelElement, "in_starterslening") = True Or
			Read_NodeAsBoolean(leningdeelElement, "in_restschuldfinanciering") = True Then
			Exit Sub

		Else

			'aanvangsdatum bepalen
			Dt_AanvangLnd = Read_NodeAsDate(leningdeelElement, "dt_aanvang")
			'bedrag
			Bd_LndBedrag = Read_NodeAsDouble(leningdeelElement, "bd")

			'looptijd bepalen
			In_Annuiteit = Read_NodeAsBoolean(leningdeelElement, "in_huidig")
			If In_Annuiteit = True Then
				'voor deze aflosvormen de totale looptijd, anders de restant looptijd
				expectedAflosVormTypes = New Integer() {TYPAFLOSVORMAFLOSVRIJ, TYPAFLOSVORMSPAAR, TYPAFLOSVORMSPAARREKENING}
				If Array.IndexOf(expectedAflosVormTypes, Read_NodeAsInteger(leningdeelElement, "cd_aflosvorm")) > -1 Then
					Looptijd = Read_NodeAsInteger(leningdeelElement, "an_mnd")
				Else
					Looptijd = Read_NodeAsInteger(leningdeelElement, "an_mnd_restant")
				End If

			Else
				'vorige leningdelen.
				Looptijd = Read_NodeAsInteger(leningdeelElement, "an_mnd")
			End If

			' Parts without a positive term are skipped before any date arithmetic.
			If Looptijd <= 0 Then
				Exit Sub
			End If

			'einddatum bepalen
			Dt_End = DateAdd("m", Looptijd, Dt_AanvangLnd)

			'leningdeel dat voor de toetsrentedatum afloopt telt niet mee
			If _Dt_Toetsrente > Dt_End Then
				Exit Sub
			End If

			'rentepercentage van het leningdeel
			Pc_RentevastLndW = Get_Pc_ToetsrenteLeningdeel(leningdeelElement)

			'teller en noemer bijwerken
			teller += Bd_LndBedrag * Looptijd * Pc_RentevastLndW

			' This is the same "bd" value as Bd_LndBedrag, so teller and noemer weigh each part
			' identically.
			noemer += Read_NodeAsDouble(leningdeelElement, "bd") * Looptijd
		End If

	End Sub
	''' <summary>
	''' Under the quick test every part gets _Pc_Toetsrente, whatever its own data says.
	''' </summary>
	Private Function Get_Pc_ToetsrenteLeningdeel(ByRef leningdeelElement As System.Xml.XmlElement) As Single
		' *****************************************************
		'Functie		: Get_Pc_ToetsrenteLeningdeel
		'Syntax 		: Private Function Get_Pc_ToetsrenteLeningdeel() As Single
		'Omschrijving 	: Bepaalt het rentepercentage van 1 hypotheekdeel of lening
		'Parameters 	:
		'Afhankelijk van:
		'			Read_NodeAsDouble
		'			Read_NodeAsInteger
		'			Check_OverruleWerkelijkeRente
		'Input 	: 		leningdeel xml-element
		'Output	: 		de rente van het leningdeel
		' *****************************************************
		Dim Pc_Ls As Single
		Dim Pc_Rentevast As Single

		If _In_Sneltoets = True Then
			Get_Pc_ToetsrenteLeningdeel = _Pc_Toetsrente
			Exit Function

		Else
			Pc_Ls = 0
			Pc_Rentevast = 0

			If Read_NodeAsInteger(leningdeelElement, "cd_renteafspraak") = ENUM_HDN_RenteAfspraken.E_raPlafondClick Then
				'plafondrente overnemen
				Pc_Rentevast = Read_NodeAsDouble(leningdeelElement, "pc_renteplafond")
			Else
				'Afspraak pc_rente
				Pc_Rentevast = Read_NodeAsDouble(leningdeelElement, "pc_rente")
			End If

			If Check_OverruleWerkelijkeRente(leningdeelElement) = True Then
				'de hoogste van staatsrente en werkelijke rente
				Pc_Ls = Max(Me._Pc_Staatsrente, Pc_Rentevast)
			Else
				'de werkelijke rente
				Pc_Ls = Pc_Rentevast
			End If

			' The 0.1 surcharge applies only when the result equals the part's own rate, which
			' includes a state rate that is not higher. It also needs arrangement 2 and bit 2 of
			' _Cd_Opties. For example, 4.5 becomes 4.6.
			If _Cd_Geldgever = "SN" And Pc_Ls = Pc_Rentevast Then
				'zie ook servicecontract
				If _Cd_Arrangement = 2 And (_Cd_Opties And 2) = 2 Then
					Pc_Ls = Pc_Ls + 0.1
				End If
			End If

			Get_Pc_ToetsrenteLeningdeel = Pc_Ls
		End If
	End Function
	''' <summary>
	''' True means the part is tested at no less than the state rate. The rules are checked in
	''' order: fixed to the end, then current parts, then all other parts.
	''' </summary>
	Private Function Check_OverruleWerkelijkeRente(ByRef leningdeelElement As System.Xml.XmlElement) As Boolean
		' *****************************************************
		'Functie		: Check_OverruleWerkelijkeRente
		'Syntax 		: Private function Check_OverruleWerkelijkeRente() as Boolean
		'Omschrijving 	: Bepaal of de werkelijke rente wordt overruled door
		'				de staatsrente
		'Parameters 	:
		'Afhankelijk van:
		'			Read_NodeAsDate
		'			Read_NodeAsInteger
		'			Read_NodeAsBoolean
		'			_Dt_Toetsrente
		'Input 	:
		'Output	: true als de rentevaste periode binnen 120 maanden na de toetsrentedatum eindigt
		' *****************************************************
		Check_OverruleWerkelijkeRente = False

		Dim Dt_AanvangRv As Date
		Dim Dt_AanvangWkl As Date
		Dim Dt_EindRv As Date
		Dim In_VerwachteAflosvorm As Boolean
		Dim expectedAflosVormTypes() As Integer
		Dim Lt As Integer
		Dim Lt_Rest As Integer
		Dim Lt_Verleden As Integer
		Dim Looptijd As Integer

		'Originele startdatum van het deel
		Dt_AanvangRv = Read_NodeAsDate(leningdeelElement, "dt_aanvang")
		'Originele looptijd
		Looptijd = Read_NodeAsInteger(leningdeelElement, "an_mnd")
		'einddatum rentevast
		Dt_EindRv = Read_NodeAsDate(leningdeelElement, "dt_rentevast")

		'Einddatum van de ingevoerde looptijd
		Dt_AanvangWkl = DateAdd("m", Looptijd, Dt_AanvangRv)
		' Current parts take their end date from the original start and original term, replacing
		' the value above.
		If Read_NodeAsBoolean(leningdeelElement, "in_huidig") = True Then
			'einddatum o.b.v. de oorspronkelijke looptijd
			Dt_AanvangWkl = DateAdd("m", Read_NodeAsInteger(leningdeelElement, "an_mnd_oorspronkelijk"),
									Read_NodeAsDate(leningdeelElement, "dt_aanvangoorspronkelijk"))
		End If

		expectedAflosVormTypes = New Integer() {TYPAFLOSVORMANNUITEIT, TYPAFLOSVORMANNUITEITBLOK, TYPAFLOSVORMANNUITEITUITGESTELD, TYPAFLOSVORMLINEAIR, TYPAFLOSVORMSPAAR, TYPAFLOSVORMSPAARREKENING}
		In_VerwachteAflosvorm = Array.IndexOf(expectedAflosVormTypes, Read_NodeAsInteger(leningdeelElement, "cd_aflosvorm")) > -1

		'vanaf normjaar 2018: rentevast tot einde looptijd
		If _Tarieven.GetNormjaar >= 2018 And Dt_AanvangWkl <= Dt_EindRv And In_VerwachteAflosvorm Then
			Check_OverruleWerkelijkeRente = False
		ElseIf Read_NodeAsBoolean(leningdeelElement, "in_huidig") = True Then

			'rentevast periode eindigt binnen 120 maanden na de toetsrentedatum
			If Dt_EindRv < DateAdd("m", 120, _Dt_Toetsrente) Then
				Check_OverruleWerkelijkeRente = True
			End If

		Else
			'Alle andere bestaande leningdelen
			Lt_Verleden = 0
			' Without _Len_Id > 0 no time counts as elapsed, so the whole fixed period counts as
			' remaining.
			If _Len_Id > 0 Then
				Lt_Verleden = DateDiff("m", Dt_AanvangRv, Dt_Toetsrente)
				'Als de dag van de aanvangsdatum na de dag van de toetsrentedatum ligt,
				'telt er een maand extra als verstreken.
				If Day(Dt_AanvangRv) > Day(_Dt_Toetsrente) Then
					' For example, a start on 15 March and a test date of 10 June give 3 + 1 = 4
					' months elapsed.
					Lt_Verleden += 1
				End If
				'wanneer de toetsdatum eerder dan de aanvangsdatum ligt, is er geen periode verstreken
				Lt_Verleden = Max(Lt_Verleden, 0)
			End If

			'restant rentevaste periode berekenen
			Lt = Read_NodeAsInteger(leningdeelElement, "an_rentevastmnd") + Read_NodeAsInteger(leningdeelElement, "an_rentebedenkmnd")
			Lt_Rest = Lt - Lt_Verleden

			' For example, 120 fixed months plus 0 extra months with 4 elapsed leave 116, so the
			' part is overruled.
			If Lt_Rest < 120 Then
				Check_OverruleWerkelijkeRente = True
			End If
		End If

	End Function
#End Region

End Class
