''' <summary>
''' Exposes an NHG mortgage calculation to COM under a fixed interface identifier: maximum mortgage
''' and property limits, a weighted test rate, the woonquote taken from tariff tables, monthly
''' burden and remaining room per period, and checks that return a message through a ByRef string.
''' The implementing Nhg class reads loan parts from an XML lending element and falls back to the
''' staatsrente where no such element exists. Many results come back through ByRef parameters of
''' subs instead of return values.
''' </summary>
<System.Runtime.InteropServices.Guid("FD2EDC78-1E5F-3768-8F29-65CC59A44C0E")>
Public Interface INhg
	WriteOnly Property Tarieven As TariefLibrary.Cyrilia.TariefLibrary.Tarieven
	WriteOnly Property Bd_OndergrensWoonquoteTweeverdieners As Double
	ReadOnly Property Jr_Zwaarst As Byte
	ReadOnly Property Pc_BijleenRegeling As Single
	Property Pc_Toetsrente As Single
	ReadOnly Property Bd_BorgtochtProvisie(ByVal Bd_Hypotheek As Double) As Double
	ReadOnly Property Bd_MaxKosten As Double
	Property In_VerruimdeNormOversluiten As Boolean
	ReadOnly Property Bd_MaxKostenOversluitenVerruimdeNorm As Double
	ReadOnly Property Bd_MaxKoopsomPand(ByVal In_Nieuwbouw As Boolean) As Double
	ReadOnly Property Bd_MaxKoopsomPandOversluiten As Double
	ReadOnly Property Bd_MaxHypotheekPand(ByVal In_Nieuwbouw As Boolean, ByVal Bd_WaardePand As Double) As Double
	ReadOnly Property Bd_MaxHypotheekPandOversluiten(ByVal Bd_WaardePand As Double) As Double
	ReadOnly Property Bd_Marktwaarde As Double
	ReadOnly Property Bd_WaardePand As Double
	ReadOnly Property Bd_MaximaleHypotheekWerkelijkeMaandlast As Double
	Sub InitializeAdvies(ByRef AdviesXml As String)
	Function GetMaxHypotheekMarktwaarde() As Double
	Function GetMaxHypotheek(ByVal pc_Toetsrente As Single, Optional ByVal in_Ghf As Boolean = False) As Double
	Function CheckAflossingsvrijNormen(ByRef om_Melding As String, Optional ByVal in_Ghf As Boolean = False) As Boolean
	Function CheckAcceptatienormen(ByRef om_Melding As String) As Boolean
	''' <summary>
	''' GetWoonquote and GetWoonquoteConsumptief both hand their arguments to
	''' Tarieven.Nhg.GetPc_Toegestane_FinLast unchanged, differing only in the consumptive flag:
	''' False here, True in the next member.
	''' </summary>
	Function GetWoonquote(ByVal Bd_Inkomen As Double, ByVal In_Buitenlands As Boolean, ByVal In_AOW As Boolean, ByVal pc_Toetsrente As Single) As Single
	Function GetWoonquoteConsumptief(ByVal Bd_Inkomen As Double, ByVal In_Buitenlands As Boolean, ByVal In_AOW As Boolean, ByVal pc_Toetsrente As Single) As Single
	''' <summary>
	''' Weights each loan part's rate by amount times term in months, skipping starter and
	''' restschuld parts, parts with no term and parts ending before the test-rate date, and rounds
	''' to three decimals. Example: 100000 over 360 months at 4 and 50000 over 120 at 5 give
	''' 174000000 / 42000000 = 4.143. With no lending element, or a zero sum, the staatsrente is
	''' returned.
	''' </summary>
	Function CalcToetsrente() As Single
	ReadOnly Property Pc_Woonquote As Single
	ReadOnly Property Jr_Extra_Aflossing As Short
	ReadOnly Property Bd_Extra_Aflossing As Double
	ReadOnly Property Bd_MaxHypotheekVoorstel As Double
	Function GetMaxHypotheekGhf(ByVal pc_Toetsrente As Single) As Double
	Property Cd_Geldgever As String
	Property Cd_Arrangement As Integer
	Function GetMaxHypotheekOnderpandGhf() As Double
	Function CalcPc_Marktwaarde() As Double
	Function CalcBd_Marktwaarde() As Double
	Property In_StartersRenteregeling As Boolean
	Function CalcAn_Restschuld(Optional ByVal In_Ghf As Boolean = False) As Integer
	Property Pc_Restschuld As Single
	Property Cd_AflosvormRestschuld As Integer
	Property Bd_Restschuld As Double
	Property An_RestschuldMnd As Integer
	''' <summary>
	''' Returns 0 unless rate, months and restschuld are all positive. The deductible part costs an
	''' annuity (or, for GHF with linear repayment, principal/n plus interest on the average of the
	''' first two balances: 12000 over 120 months at 6 gives 100 + 11950 × 0.005 = 159.75); the rest
	''' is scaled by box1/box3 woonquote of month mnd, or dropped when that box3 quote is 0.
	''' </summary>
	Function CalcMaandlastRestschuld(Optional ByVal mnd As Integer = 1) As Double
	Function GetMaxHypotheekMarktwaardeNHG() As Double
	ReadOnly Property In_OpslagWoonquote As Single
	ReadOnly Property Bd_FictieveJaarlast(ByVal Jaar As Short) As Double
	ReadOnly Property Bd_LeningBox3 As Double
	ReadOnly Property Bd_MaxHypotheekBox3 As Double
	ReadOnly Property Bd_IndicatieMeerLenen As Double
	ReadOnly Property Bd_IndicatieMeerLenenWerkelijkeMaandlasten As Double
	Property Bd_Toetsinkomen(ByVal Jaar As Short) As Double
	Property In_Ghf As Boolean
	Property Dt_Toets As Date
	''' <summary>
	''' In the Nhg code, loan parts ending before _Dt_Toetsrente leave the test rate out, and a
	''' current part whose fixed-rate period ends within 120 months after it is normally tested at
	''' no less than the staatsrente.
	''' </summary>
	Property Dt_Toetsrente As Date
	Property Bd_Inkomen(ByVal Anv_Id As Short, ByVal Jaar As Short) As Double
	ReadOnly Property An_LagenToegestaneMaandlast As Integer
	Sub Get_LaagToegestandeMaandlast(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, ByRef bd_ToegestaneMaandlast As Double, ByRef bd_FictieveMaandlast As Double, ByRef bd_Ruimte As Double)
	Sub Get_MaandlastEnRuimte(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, ByRef bd_ToegestaneMaandlast As Double, ByRef bd_FictieveMaandlast As Double, ByRef bd_Ruimte As Double)
	Sub Get_WerkelijkeMaandlastEnRuimte(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, ByRef bd_ToegestaneMaandlastBox1 As Double, ByRef bd_WerkelijkeMaandlast As Double, ByRef bd_Ruimte As Double)
	Sub Get_WerkelijkeMaandlastEnRuimteV2(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, ByRef bd_MaxMaandlast As Double, ByRef bd_RuimteFictMaandlast As Double, ByRef bd_ToegestaneMaandlast As Double, ByRef bd_WerkelijkeMaandlast As Double, ByRef bd_RuimteWerkMaandlast As Double)
	Property In_OverrulePensioen As Boolean
	Sub Get_ExtraAflossing(ByVal index As Short, ByRef bd_ExtraAflossing As Double, ByRef an_Mnd As Short, ByRef pc_Rente As Single)
	ReadOnly Property Bd_IndicatieExtraAflossingen As Double
	ReadOnly Property Mnd_IndicatieExtraAflossingen As Short
	''' <summary>
	''' With _In_Sneltoets set, the Nhg code takes _Pc_Toetsrente (initially 6) as every loan part's
	''' rate and assumes 180 months in CalcMaandlastRestschuld when _An_RestschuldMnd is 0.
	''' </summary>
	Property In_Sneltoets As Boolean
	Function Check_RuimteToegestaneMaandlast(ByRef om_Melding As String) As Boolean
	Property In_Overleden(ByVal Anv_Id As Short) As Boolean
	Function GetFictieveMaandlast(ByVal Mnd As Short, ByVal BoxNr As Short) As Double
	Function GetInkomen(ByVal Anv_Id As Short, ByVal Mnd As Short) As Double
	Function GetPcWoonquote(ByVal Mnd As Short, Optional ByVal BoxNr As Short = 0) As Single
	ReadOnly Property Bd_VerplichteExtraAflossing As Double
	Function GetBd_JaarlastKredieten(ByVal Anv_Id As Integer, ByVal Jr As Integer) As Object
	Function GetAn_MaandlastEnRuimte() As Integer
	Function GetAn_WerkelijkeMaandlastEnRuimte() As Integer
	Function Get_MeldingMeetellenInkomen() As String
	ReadOnly Property Bd_VerruimingEbv As Double
	ReadOnly Property Cd_ToetsinkomenComponenten(ByVal Anv_Id As Short) As Integer
	Property In_WerkelijkeMaandlastToets As Boolean
	Function Get_ToegestaneLast(ByVal Mnd As Integer) As Double
	Function Get_WerkelijkeLast(ByVal Mnd As Integer) As Double
	Function Get_WerkelijkeLastKrediet(ByVal Mnd As Integer) As Double
	Property In_Wlt As Boolean
	ReadOnly Property Mnd_Zwaarst As Integer
	Function In_HasEbv() As Boolean
	Function In_HasEbb() As Boolean
End Interface
