' Computes a maximum mortgage amount for up to two applicants across years 1 to 10 and, when a
' later year allows a lower annual charge than year 1, a lump-sum extra repayment covering the
' earlier years' surplus. Callers set Tarieven and the inputs through the properties, with
' applicant index 1..2 and year 1..10 and index 0 never read. They call Init to clear most inputs
' and set defaults, then Calc. Calc folds the restschuld charge into Bd_OverigeLasten and runs
' Calc_Jaar for each year from 10 down to 1. Each run overwrites the shared result fields, so the
' results describe the year computed last; Calc_Extra_Aflossing then works from the per-year
' allowed charges.
Imports TariefLibrary.Cyrilia.TariefLibrary

Public Class Ghf
	Implements IGhf

	'Properties
	Private _Tarieven As Tarieven
	Private _An_ExtraAflossing As Short
	Private _An_Mnd_Looptijd As Short
	Private _An_Rentevast As Short
	''' <summary>
	''' Indexed (applicant, year); Calc_Jaar reads only applicants 1 and 2 and the year it is
	''' computing.
	''' </summary>
	Private _Bd_Alimentatie(2, 10) As Double
	Private _Bd_Consumptief As Double
	Private _Bd_ConsumptiefInkomen As Double
	Private _Bd_Erfpacht As Double
	Private _Bd_ExtraAflossing As Double
	Private _Bd_Inkomen(2, 10) As Double
	Private _Bd_MaxHypotheek As Double
	''' <summary>
	''' Annual amount per year 1..10, subtracted from the yearly allowed charge in Calc_Jaar; Calc
	''' adds _Bd_MaandlastRestschuld into it once per month, so Calc must not run twice without Init
	''' and fresh input or the restschuld is counted twice.
	''' </summary>
	Private _Bd_OverigeLasten(10) As Double
	''' <summary>
	''' Filled by Calc_Jaar for every year; Calc picks _Jr_Zwaarst as the year holding the lowest
	''' value here.
	''' </summary>
	Private _Bd_Toegestane_Jaarlast(10) As Double
	Private _Bd_Vermogen(2) As Double
	Private _In_BuitenlandsInkomen(2) As Boolean
	''' <summary>
	''' Calc_Jaar adds (Jaar - 1) * 12 to this before comparing with _Lt_Aow, so both must be kept
	''' in the unit of that 12-per-year step.
	''' </summary>
	Private _Leeftijd(2) As Short
	Private _Pc_Ghf_Toetsrente As Single
	Private _Pc_Consumptief As Single
	Private _Pc_Staatsrente As Single
	Private _Pc_Toetsrente As Single
	Private _Pc_Woonquote As Single
	Private _Jr_Zwaarst As Byte
	Private _Lt_Pensioen(2) As Short
	Private _Lt_Aow(2) As Short
	Private _Cd_Energieklasse As Integer
	''' <summary>
	''' Lower bound on the combined income; below it the smaller income is left out of the woonquote
	''' income.
	''' </summary>
	Private _Bd_OndergrensWoonquoteTweeverdieners As Double = 0
	Private _In_Box3Bruteren As Boolean
	Private _Cd_Financiering As modNhgConstants.ENUM_TypeFinanciering
	''' <summary>
	''' Kept in step with _Cd_Financiering by its setter and read only by the EBV step in Calc_Jaar.
	''' </summary>
	Private _In_Aankoop As Boolean
	Private _Bd_MaandlastRestschuld As Double 'Leningen maximaal 6 jaar aflossen of de maandlast verminderen met leningen die binnen 6 jaar aflopen.
	Private _An_RestschuldMnd As Short
	Private _Bd_Restschuld As Double 'Saldo restant hypotheek op einde looptijd.
	Private _In_OpslagWoonquote As Boolean

	'Public functions
	Public WriteOnly Property Tarieven() As Tarieven Implements IGhf.Tarieven
		Set(ByVal Value As Tarieven)
			_Tarieven = Value
		End Set
	End Property
	Public Property An_ExtraAflossing() As Short Implements IGhf.An_ExtraAflossing
		Get
			Return _An_ExtraAflossing
		End Get
		Set(ByVal Value As Short)
			_An_ExtraAflossing = Value
		End Set
	End Property

	Public Property An_Mnd_Looptijd() As Short Implements IGhf.An_Mnd_Looptijd
		Get
			Return _An_Mnd_Looptijd
		End Get
		Set(ByVal Value As Short)
			_An_Mnd_Looptijd = Value
		End Set
	End Property

	Public Property An_Rentevast() As Short Implements IGhf.An_Rentevast
		Get
			Return _An_Rentevast
		End Get
		Set(ByVal Value As Short)
			_An_Rentevast = Value
		End Set
	End Property

	Public Property Bd_Alimentatie(ByVal Anv_Id As Short, ByVal Jaar As Short) As Double
		Get
			Return _Bd_Alimentatie(Anv_Id, Jaar)
		End Get
		Set(ByVal Value As Double)
			_Bd_Alimentatie(Anv_Id, Jaar) = Value
		End Set
	End Property

	''' <summary>
	''' Set per computed year as Int(adjusted income * _Pc_Ghf_Factor / 100).
	''' </summary>
	Private _Bd_Ghf_Factor As Double
	Public ReadOnly Property Bd_Ghf_Factor() As Double Implements IGhf.Bd_Ghf_Factor
		Get
			Return _Bd_Ghf_Factor
		End Get
	End Property

	Public Property Bd_Consumptief() As Double Implements IGhf.Bd_Consumptief
		Get
			Return _Bd_Consumptief
		End Get
		Set(ByVal value As Double)
			_Bd_Consumptief = value
		End Set
	End Property

	Public ReadOnly Property Bd_ConsumptiefInkomen() As Double Implements IGhf.Bd_ConsumptiefInkomen
		Get
			Return _Bd_ConsumptiefInkomen
		End Get
	End Property

	Public Property Bd_Erfpacht() As Double Implements IGhf.Bd_Erfpacht
		Get
			Return _Bd_Erfpacht
		End Get
		Set(ByVal Value As Double)
			_Bd_Erfpacht = Value
		End Set
	End Property

	Public Property Bd_ExtraAflossing() As Double Implements IGhf.Bd_ExtraAflossing
		Get
			Return _Bd_ExtraAflossing
		End Get
		Set(ByVal Value As Double)
			_Bd_ExtraAflossing = Value
		End Set
	End Property

	Private _Bd_GewensteHypotheek As Double
	Public Property Bd_GewensteHypotheek() As Double Implements IGhf.Bd_GewensteHypotheek
		Get
			Return _Bd_GewensteHypotheek
		End Get
		Set(ByVal Value As Double)
			_Bd_GewensteHypotheek = Value
		End Set
	End Property

	Public Property Bd_Inkomen(ByVal Anv_Id As Short, ByVal Jaar As Short) As Double Implements IGhf.Bd_Inkomen
		Get
			Return _Bd_Inkomen(Anv_Id, Jaar)
		End Get
		Set(ByVal Value As Double)
			_Bd_Inkomen(Anv_Id, Jaar) = Value
		End Set
	End Property

	Public Property Bd_MaxHypotheek() As Double Implements IGhf.Bd_MaxHypotheek
		Get
			Return _Bd_MaxHypotheek
		End Get
		Set(ByVal Value As Double)
			_Bd_MaxHypotheek = Value
		End Set
	End Property

	Public Property Bd_OverigeLasten(ByVal Jaar As Short) As Double Implements IGhf.Bd_OverigeLasten
		Get
			Return _Bd_OverigeLasten(Jaar)
		End Get
		Set(ByVal Value As Double)
			_Bd_OverigeLasten(Jaar) = Value
		End Set
	End Property

	Public Property Bd_Toegestane_Jaarlast(ByVal Jaar As Short) As Double Implements IGhf.Bd_Toegestane_Jaarlast
		Get
			Return _Bd_Toegestane_Jaarlast(Jaar)
		End Get
		Set(ByVal Value As Double)
			_Bd_Toegestane_Jaarlast(Jaar) = Value
		End Set
	End Property

	Public Property Bd_Vermogen(ByVal Anv_Id As Short) As Double Implements IGhf.Bd_Vermogen
		Get
			Return _Bd_Vermogen(Anv_Id)
		End Get
		Set(ByVal Value As Double)
			_Bd_Vermogen(Anv_Id) = Value
		End Set
	End Property

	Public Property In_BuitenlandsInkomen(ByVal Anv_Id As Short) As Boolean Implements IGhf.In_BuitenlandsInkomen
		Get
			Return _In_BuitenlandsInkomen(Anv_Id)
		End Get
		Set(ByVal Value As Boolean)
			_In_BuitenlandsInkomen(Anv_Id) = Value
		End Set
	End Property

	Public Property Leeftijd(ByVal Anv_Id As Short) As Short Implements IGhf.Leeftijd
		Get
			Return _Leeftijd(Anv_Id)
		End Get
		Set(ByVal Value As Short)
			_Leeftijd(Anv_Id) = Value
		End Set
	End Property

	Public Property Lt_Pensioen(ByVal Anv_Id As Short) As Short Implements IGhf.Lt_Pensioen
		Get
			Return _Lt_Pensioen(Anv_Id)
		End Get
		Set(ByVal Value As Short)
			_Lt_Pensioen(Anv_Id) = Value
		End Set
	End Property

	Public Property Lt_AOW(ByVal Anv_Id As Short) As Short Implements IGhf.Lt_AOW
		Get
			Return _Lt_Aow(Anv_Id)
		End Get
		Set(ByVal Value As Short)
			_Lt_Aow(Anv_Id) = Value
		End Set
	End Property

	''' <summary>
	''' Returns the Single field widened to Double.
	''' </summary>
	Public ReadOnly Property Pc_Ghf_Factor() As Double Implements IGhf.Pc_Ghf_Factor
		Get
			Return _Pc_Ghf_Factor
		End Get
	End Property

	Private _Pc_Ghf_Factor As Single
	Public Property Pc_Ghf_Toetsrente() As Single Implements IGhf.Pc_Ghf_Toetsrente
		Get
			Return _Pc_Ghf_Toetsrente
		End Get
		Set(ByVal Value As Single)
			_Pc_Ghf_Toetsrente = Value
		End Set
	End Property

	Public Property Pc_Consumptief() As Single Implements IGhf.Pc_Consumptief
		Get
			Return _Pc_Consumptief
		End Get
		Set(ByVal Value As Single)
			_Pc_Consumptief = Value
		End Set
	End Property

	Public Property Pc_Staatsrente() As Single Implements IGhf.Pc_Staatsrente
		Get
			Return _Pc_Staatsrente
		End Get
		Set(ByVal Value As Single)
			_Pc_Staatsrente = Value
		End Set
	End Property

	Public Property Pc_Toetsrente() As Single Implements IGhf.Pc_Toetsrente
		Get
			Return _Pc_Toetsrente
		End Get
		Set(ByVal Value As Single)
			_Pc_Toetsrente = Value
		End Set
	End Property

	Public Property Pc_Woonquote() As Single Implements IGhf.Pc_Woonquote
		Get
			Return _Pc_Woonquote
		End Get
		Set(ByVal Value As Single)
			_Pc_Woonquote = Value
		End Set
	End Property

	Public Property Jr_Zwaarst() As Byte Implements IGhf.Jr_Zwaarst
		Get
			Return _Jr_Zwaarst
		End Get
		Set(ByVal Value As Byte)
			_Jr_Zwaarst = Value
		End Set
	End Property

	Private _In_VermogenAchteraf As Boolean
	Public Property In_VermogenAchteraf() As Boolean Implements IGhf.In_VermogenAchteraf
		Get
			Return _In_VermogenAchteraf
		End Get
		Set(ByVal Value As Boolean)
			_In_VermogenAchteraf = Value
		End Set
	End Property

	Private _Pc_VermogenMeetellen As Single
	Public Property Pc_VermogenMeetellen() As Single Implements IGhf.Pc_VermogenMeetellen
		Get
			Return _Pc_VermogenMeetellen
		End Get
		Set(ByVal Value As Single)
			_Pc_VermogenMeetellen = Value
		End Set
	End Property

	Public Property Cd_Energieklasse() As Integer Implements IGhf.Cd_Energieklasse
		Get
			Return _Cd_Energieklasse
		End Get
		Set(ByVal Value As Integer)
			_Cd_Energieklasse = Value
		End Set
	End Property

	Public Property Cd_Financiering() As Integer Implements IGhf.Cd_Financiering
		Get
			Return _Cd_Financiering
		End Get
		Set(ByVal Value As Integer)
			_Cd_Financiering = Value
			' Recomputed on every set, so the EBV bonuses for purchases only apply once this
			' property has been assigned; Init does not reset it.
			_In_Aankoop = _Cd_Financiering = modNhgConstants.ENUM_TypeFinanciering.E_tfAankoopBestaandeBouw Or _
							_Cd_Financiering = modNhgConstants.ENUM_TypeFinanciering.E_tfAankoopNieuwbouw
		End Set
	End Property

	Private _In_LaagsteInkomenMeenemen As Boolean
	Public Property In_LaagsteInkomenMeenemen() As Boolean Implements IGhf.In_LaagsteInkomenMeenemen
		Get
			Return _In_LaagsteInkomenMeenemen
		End Get
		Set(ByVal Value As Boolean)
			_In_LaagsteInkomenMeenemen = Value
		End Set
	End Property

	Private _In_ErfpachtAchteraf As Boolean
	Public Property In_ErfpachtAchteraf() As Boolean Implements IGhf.In_ErfpachtAchteraf
		Get
			Return _In_ErfpachtAchteraf
		End Get
		Set(ByVal value As Boolean)
			_In_ErfpachtAchteraf = value
		End Set
	End Property

	Private _In_AlimentatieAchteraf As Boolean
	Public Property In_AlimentatieAchteraf() As Boolean Implements IGhf.In_AlimentatieAchteraf
		Get
			Return _In_AlimentatieAchteraf
		End Get
		Set(ByVal Value As Boolean)
			_In_AlimentatieAchteraf = Value
		End Set
	End Property

	Public WriteOnly Property Bd_OndergrensWoonquoteTweeverdieners() As Double Implements IGhf.Bd_OndergrensWoonquoteTweeverdieners
		Set(ByVal Value As Double)
			_Bd_OndergrensWoonquoteTweeverdieners = Value
		End Set
	End Property

	Public Property In_Box3Bruteren() As Boolean Implements IGhf.In_Box3Bruteren
		Get
			Return _In_Box3Bruteren
		End Get
		Set(ByVal value As Boolean)
			_In_Box3Bruteren = value
		End Set
	End Property

	Public Property Bd_MaandlastRestschuld() As Double Implements IGhf.Bd_MaandlastRestschuld
		Get
			Return _Bd_MaandlastRestschuld
		End Get
		Set(ByVal value As Double)
			_Bd_MaandlastRestschuld = value
		End Set
	End Property

	Public Property An_RestschuldMnd() As Short Implements IGhf.An_RestschuldMnd
		Get
			Return _An_RestschuldMnd
		End Get
		Set(ByVal Value As Short)
			_An_RestschuldMnd = Value
		End Set
	End Property

	Public Property Bd_Restschuld() As Double Implements IGhf.Bd_Restschuld
		Get
			Return _Bd_Restschuld
		End Get
		Set(ByVal value As Double)
			_Bd_Restschuld = value
		End Set
	End Property

	Public Property In_OpslagWoonquote() As Boolean Implements IGhf.In_OpslagWoonquote
		Get
			Return _In_OpslagWoonquote
		End Get
		Set(ByVal Value As Boolean)
			_In_OpslagWoonquote = Value
		End Set
	End Property

	''' <summary>
	''' Clears the arrays with Array.Clear and zeroes or defaults the scalars; this matters because
	''' Calc adds into _Bd_OverigeLasten and Calc_Extra_Aflossing adds into _Bd_ExtraAflossing. Ages
	''' for AOW and pension, energy class, financing type and the desired amount are not touched and
	''' keep earlier values.
	''' </summary>
	Public Sub Init() Implements IGhf.Init
		_An_ExtraAflossing = Nothing
		_An_Mnd_Looptijd = Nothing
		_An_Rentevast = Nothing
		' For this 2-D array, Length is the full 3 x 11 element count, so every cell is cleared,
		' including the unused row and column 0.
		Array.Clear(_Bd_Alimentatie, 0, _Bd_Alimentatie.Length)
		_Bd_Consumptief = Nothing
		_Bd_ConsumptiefInkomen = Nothing
		_Bd_Erfpacht = Nothing
		_Bd_ExtraAflossing = Nothing
		Array.Clear(_Bd_Inkomen, 0, _Bd_Inkomen.Length)
		_Bd_MaxHypotheek = Nothing
		Array.Clear(_Bd_OverigeLasten, 0, _Bd_OverigeLasten.Length)
		Array.Clear(_Bd_Toegestane_Jaarlast, 0, _Bd_Toegestane_Jaarlast.Length)
		Array.Clear(_Bd_Vermogen, 0, _Bd_Vermogen.Length)
		Array.Clear(_In_BuitenlandsInkomen, 0, _In_BuitenlandsInkomen.Length)
		Array.Clear(_Leeftijd, 0, _Leeftijd.Length)
		_Pc_Ghf_Toetsrente = Nothing
		_Pc_Staatsrente = Nothing
		_Pc_Toetsrente = Nothing
		_Pc_Woonquote = Nothing
		_Jr_Zwaarst = 1

		_In_VermogenAchteraf = False
		_In_LaagsteInkomenMeenemen = True
		_Bd_OndergrensWoonquoteTweeverdieners = Nothing
		_In_ErfpachtAchteraf = False
		_In_AlimentatieAchteraf = False
		' Used as a percentage of each applicant's vermogen counted as yearly income, so by
		' default 3% of it is added.
		_Pc_VermogenMeetellen = 3
		_In_Box3Bruteren = False
		_Bd_MaandlastRestschuld = Nothing
		_An_RestschuldMnd = Nothing
		_Bd_Restschuld = Nothing
		_In_OpslagWoonquote = True
	End Sub

	Public Sub Calc() Implements IGhf.Calc
		' Despite its name, iAnv is the year index into _Bd_OverigeLasten, starting at year 1.
		Dim iAnv As Short = 1
		Dim Maand As Integer = 1
		'Calculate amounts for each months instead for each years.

		For Maand = Maand To _An_RestschuldMnd
			_Bd_OverigeLasten(iAnv) += _Bd_MaandlastRestschuld
			If Maand Mod 12 = 0 Then iAnv += 1
			If iAnv > _Bd_OverigeLasten.GetUpperBound(0) Then Exit For
		Next
		_Jr_Zwaarst = 10
		_Bd_MaxHypotheek = 0
		' Walks from year 10 to 1 and uses <=, so on a tie the earlier year wins. Example: if
		' years 3 and 7 share the lowest charge, _Jr_Zwaarst ends at 3. The first pass compares
		' year 10 with itself.
		For Jaar As Short = 10 To 1 Step -1
			Calc_Jaar(Jaar)
			If _Bd_Toegestane_Jaarlast(Jaar) <= _Bd_Toegestane_Jaarlast(_Jr_Zwaarst) Then _Jr_Zwaarst = Jaar
		Next

		' If year 1 is heaviest, the shared fields already hold year 1's results and there is no
		' extra repayment. Otherwise that year is computed again so the max amount and rates
		' reflect it before Calc_Extra_Aflossing adds to _Bd_MaxHypotheek.
		If _Jr_Zwaarst <> 1 Then
			Calc_Jaar(_Jr_Zwaarst)
			Calc_Extra_Aflossing()
		End If
	End Sub

	''' <summary>
	''' Computes one year's woonquote, allowed annual charge, max amount and Ghf factor into the
	''' shared fields, replacing any earlier year's values.
	''' </summary>
	Private Sub Calc_Jaar(ByVal Jaar As Short)

		Dim dblMaxHypotheek_Factor As Double
		Dim dblInkomenKlein As Double
		Dim dblWoonquoteGrondslag As Double
		Dim dblInkomenTotaal As Double
		Dim siAnv1 As Short
		Dim siAnv2 As Short
		Dim dblConsumptiefMaand As Double 'Bedrag consumptiefgoed per jaar voor consumptief
		Dim dblBoxDrie As Double
		Dim dblInkomen(2) As Double

		'Init
		dblInkomen(1) = _Bd_Inkomen(1, Jaar)
		dblInkomen(2) = _Bd_Inkomen(2, Jaar)

		' Adding vermogen to each applicant's own income before the split can change who counts as
		' the main applicant; in the Achteraf case it reaches only the total below.
		If Not _In_VermogenAchteraf Then 'Tel vermogen bij inkomen op
			dblInkomen(1) = _Bd_Inkomen(1, Jaar) + _Bd_Vermogen(1) * _Pc_VermogenMeetellen / 100
			dblInkomen(2) = _Bd_Inkomen(2, Jaar) + _Bd_Vermogen(2) * _Pc_VermogenMeetellen / 100
		End If

		If Not _In_AlimentatieAchteraf Then
			' Per-applicant alimentatie floored at 0: income 20000 with alimentatie 25000 gives 0.
			dblInkomen(1) = System.Math.Max(dblInkomen(1) - _Bd_Alimentatie(1, Jaar), 0)
			dblInkomen(2) = System.Math.Max(dblInkomen(2) - _Bd_Alimentatie(2, Jaar), 0)
		End If

		'Bepaal aanvrager en zijn partner:
		siAnv1 = CShort(IIf(dblInkomen(1) < dblInkomen(2), 2, 1))
		' siAnv1, set just above, is the higher adjusted income, with applicant 1 winning a tie;
		' siAnv2 is the other one.
		siAnv2 = CShort(IIf(siAnv1 = 1, 2, 1))

		dblWoonquoteGrondslag = dblInkomen(siAnv1) 'Woonquote berekeend op inkomen
		dblInkomenKlein = dblInkomen(siAnv2)

		' This total only feeds the ondergrens test below; inside the main branch it is replaced
		' by the woonquote income before any amount is derived from it.
		dblInkomenTotaal = CDbl(dblInkomen(1) + dblInkomen(2) + IIf(_In_VermogenAchteraf, _Bd_Vermogen(1) * (_Pc_VermogenMeetellen / 100), 0) + IIf(_In_VermogenAchteraf, _Bd_Vermogen(2) * (_Pc_VermogenMeetellen / 100), 0))


		'Bepaal het percentage growsrente dat gehanteerd moet worden:
		_Pc_Ghf_Toetsrente = CSng(IIf(_An_Rentevast > 0 And _An_Rentevast < 120, _Pc_Staatsrente, _Pc_Toetsrente)) 'Als rente vast, dan staatsrente

		' The rate just chosen is the staatsrente when rentevast lies between 1 and 119, otherwise
		' the toetsrente; without a positive rate and looptijd the year falls to the zero results
		' at the end.
		If _Pc_Ghf_Toetsrente > 0 And _An_Mnd_Looptijd > 0 Then
			'Init
			If _In_LaagsteInkomenMeenemen And dblInkomenTotaal >= _Bd_OndergrensWoonquoteTweeverdieners Then 'Als inkomen laagste iemand meenemen en inkomen hoger als ondergrens, dan 1/3 deel inkomen anderptoe voegen.
				' The smaller income counts for a third: 60000 and 30000 give 60000 + 10000 =
				' 70000. With Init's ondergrens of 0, any non-negative total passes the test.
				dblInkomenKlein = dblWoonquoteGrondslag + dblInkomenKlein / 3
			Else
				dblInkomenKlein = dblWoonquoteGrondslag
			End If

			'Bereken de woonquote:
			_Pc_Woonquote = _Tarieven.Nhg.GetPc_Toegestane_FinLast(dblInkomenKlein, _In_BuitenlandsInkomen(siAnv1), False, (_Leeftijd(siAnv1) + ((Jaar - 1) * 12)) >= _Lt_AOW(siAnv1), _Pc_Ghf_Toetsrente)

			' The woonquote just looked up uses this combined income and switches to the AOW table
			' once the main applicant's age, advanced by this year, reaches _Lt_AOW. Inside the
			' opslag income band it is raised by the opslag but capped at the quote for the band's
			' upper income. Example: 25 + 1 with a cap of 25.5 gives 25.5.
			If _In_OpslagWoonquote And _Tarieven.Nhg.Pc_OpslagWoonquote > 0 Then
				If dblInkomenKlein >= _Tarieven.Nhg.Bd_OpslagInkomenMin And dblInkomenKlein < _Tarieven.Nhg.Bd_OpslagInkomenMax Then
					Dim sngWoonquoteMax As Single = _Tarieven.Nhg.GetPc_Toegestane_FinLast(_Tarieven.Nhg.Bd_OpslagInkomenMax, _In_BuitenlandsInkomen(siAnv1), False, (_Leeftijd(siAnv1) + ((Jaar - 1) * 12)) >= _Lt_AOW(siAnv1), _Pc_Ghf_Toetsrente)
					_Pc_Woonquote = Math.Min(_Pc_Woonquote + _Tarieven.Nhg.Pc_OpslagWoonquote, sngWoonquoteMax)
				End If
			End If

			'HIER wordt berekend op inkomen excl.
			'Zoals ik begrepen had moest het inclusief.

			dblInkomenTotaal = dblInkomenKlein

			'Trek de alimentatie betaling van het toetsingsinkomen af (1-10):
			If _In_AlimentatieAchteraf Then
				' In this mode both applicants' alimentatie comes off the combined income, floored
				' at 0, instead of per applicant earlier.
				dblInkomenTotaal = System.Math.Max(dblInkomenTotaal - _Bd_Alimentatie(1, Jaar) - _Bd_Alimentatie(2, Jaar), 0)
			End If

			'Trek ook erfpacht erfdienstbaarheden en canonen af:
			If Not _In_ErfpachtAchteraf Then
				' Erfpacht comes off income here, or off the allowed charge in the Achteraf case,
				' never both.
				dblInkomenTotaal = System.Math.Max(dblInkomenTotaal - _Bd_Erfpacht, 0)
			End If

			'Bereken de toegestane maandlast en neem de overige leningen in mindering.
			dblConsumptiefMaand = System.Math.Max(((dblInkomenTotaal * _Pc_Woonquote / 100) - _Bd_OverigeLasten(Jaar)), 0)

			' The figure computed just above is income times woonquote percent less overige
			' lasten, floored at 0. It is annual, being divided by 12 below. Example: 70000 * 25 /
			' 100 - 2000 = 15500.
			If _In_ErfpachtAchteraf Then
				dblConsumptiefMaand = System.Math.Max(dblConsumptiefMaand - _Bd_Erfpacht, 0)
			End If

			'Reken de hiervan af te trekken rente ook voor Growsrente uit:
			dblMaxHypotheek_Factor = -PV(_Pc_Ghf_Toetsrente / 1200.0#, _An_Mnd_Looptijd, dblConsumptiefMaand / 12, 0, DueDate.EndOfPeriod)

			'Bereken de restruimte voor consumptiefgoederen
			_Pc_Consumptief = CSng(_Pc_Woonquote - (_Pc_Ghf_Toetsrente * 1.6) + 0.1)

			' The factor just computed is minus the present value of (annual charge / 12) per
			' month at rate / 1200 over looptijd months; 15500 at 5% over 360 months gives about
			' 240,600. _Pc_Consumptief is woonquote - 1.6 * rate + 0.1, e.g. 25 and 5 give 17.1.
			' dblBoxDrie stays 0 without a consumptief amount.
			If _Bd_Consumptief > 0 Then
				If _In_Box3Bruteren Then
					' Annual annuity on the consumptief amount times 1.5, turned back into a
					' present value; the part above the original amount is what gets deducted.
					Dim dblBruteBedrag As Double = Pmt(_Pc_Ghf_Toetsrente / 1200.0#, _An_Mnd_Looptijd, -_Bd_Consumptief) * 12 * 1.5
					'Dat was een annuiteit en hier was een lineair opgenomen kapitaal verwacht.
					dblBoxDrie = (-PV(_Pc_Ghf_Toetsrente / 1200.0#, _An_Mnd_Looptijd, dblBruteBedrag / 12) - _Bd_Consumptief)
				Else
					' Example: 10000 * 25 / 17.1 - 10000 is about 4620.
					dblBoxDrie = _Bd_Consumptief * (_Pc_Woonquote / _Pc_Consumptief) - _Bd_Consumptief
				End If
			End If

			' When the deduction leaves a positive amount, the annual charge is recomputed as 12
			' annuity payments on it, so charge and amount stay consistent.
			If dblMaxHypotheek_Factor - dblBoxDrie > 0 Then
				_Bd_MaxHypotheek = dblMaxHypotheek_Factor - dblBoxDrie
				_Bd_Toegestane_Jaarlast(Jaar) = 12 * Pmt(_Pc_Ghf_Toetsrente / 1200.0#, _An_Mnd_Looptijd, -_Bd_MaxHypotheek)
			Else
				' Fallback using the _Pc_Consumptief percentage instead of the woonquote;
				' dblBoxDrie is not subtracted in this branch.
				_Bd_Toegestane_Jaarlast(Jaar) = System.Math.Max(((dblInkomenTotaal * _Pc_Consumptief / 100) - _Bd_OverigeLasten(Jaar)), 0)

				If _In_ErfpachtAchteraf Then
					_Bd_Toegestane_Jaarlast(Jaar) = System.Math.Max(_Bd_Toegestane_Jaarlast(Jaar) - _Bd_Erfpacht, 0)
				End If

				_Bd_MaxHypotheek = -PV(_Pc_Ghf_Toetsrente / 1200.0#, _An_Mnd_Looptijd, _Bd_Toegestane_Jaarlast(Jaar) / 12, 0, DueDate.EndOfPeriod)

			End If


			' Added after the annual charge is fixed, so restschuld raises the max amount without
			' affecting the choice of the heaviest year.
			_Bd_MaxHypotheek = _Bd_MaxHypotheek + _Bd_Restschuld


			'Bereken verhoging EBV
			If dblInkomenTotaal > _Tarieven.Ghf.Bd_EbvInkomenMin Then
				If (_Cd_Energieklasse = modNhgConstants.ENUM_EnergieklasseType.E_eklEnergieNeutraal Or _Cd_Energieklasse = modNhgConstants.ENUM_EnergieklasseType.E_eklNulOpDeMeter) And _In_Aankoop Then
					_Bd_MaxHypotheek += _Tarieven.Ghf.Bd_VrijstellingEnergieNeutraal
				ElseIf (Array.IndexOf(New Integer() {modNhgConstants.ENUM_EnergieklasseType.E_eklA__, modNhgConstants.ENUM_EnergieklasseType.E_eklA___, modNhgConstants.ENUM_EnergieklasseType.E_eklA____}, _Cd_Energieklasse) > -1 And _In_Aankoop) Or
				 (_Cd_Financiering = modNhgConstants.ENUM_TypeFinanciering.E_tfAankoopNieuwbouw And _Cd_Energieklasse = modNhgConstants.ENUM_EnergieklasseType.E_eklOnbekend) Then

					' The energy-neutral bonus and this one are exclusive; this one applies to a
					' purchase with one of the three listed A codes, or to a new-build purchase
					' with unknown class.
					_Bd_MaxHypotheek += _Tarieven.Ghf.Bd_VrijstellingEBV
				End If
			End If


			'Bereken Ghf_Factor:
			_Pc_Ghf_Factor = _Tarieven.GetPc_CHF_Factor(dblWoonquoteGrondslag, (_Leeftijd(siAnv1) + ((Jaar - 1) * 12)) >= _Lt_AOW(siAnv1), _Pc_Ghf_Toetsrente)
			' Int floors the result: 65432 * 27.5 / 100 = 17993.8 gives 17993. The percentage
			' lookup uses the higher income alone, before the third of the other income is added.
			_Bd_Ghf_Factor = Int(dblInkomenTotaal * _Pc_Ghf_Factor / 100)
		Else
			' A zero charge makes this year the heaviest under the <= test in Calc; the Ghf factor
			' fields keep their previous values.
			_Bd_Toegestane_Jaarlast(Jaar) = 0
			_Pc_Woonquote = 0
			_Bd_MaxHypotheek = 0
		End If
	End Sub

	''' <summary>
	''' Runs only when _Jr_Zwaarst &gt; 1. It measures how far each earlier year's allowed charge
	''' exceeds the heaviest year's. It then repeatedly turns the surplus layer shared by a run of
	''' leading years into a lump via PV and peels that layer off, until none remains. The lump
	''' accumulates onto the existing _Bd_ExtraAflossing.
	''' </summary>
	Private Sub Calc_Extra_Aflossing()
		Dim Deel_Van_JaarLasten(10) As Double
		Dim i As Short
		Dim Hoogste_Jr_Lasten As Double
		Dim CompJaar As Short = _Jr_Zwaarst

		For i = 1 To CompJaar - 1
			' The running minimum makes surpluses non-increasing. Example: charges 20000, 19000,
			' 19500, 18000 with year 4 heaviest give 2000, 1000, 1000.
			Deel_Van_JaarLasten(i) = _Bd_Toegestane_Jaarlast(i) - _Bd_Toegestane_Jaarlast(CompJaar)
			If i > 1 Then Deel_Van_JaarLasten(i) = System.Math.Min(Deel_Van_JaarLasten(i), Deel_Van_JaarLasten(i - 1))
		Next

		' The last entry is the smallest, so it is the layer every year before CompJaar shares.
		Hoogste_Jr_Lasten = Deel_Van_JaarLasten(CompJaar - 1)
		Do Until Hoogste_Jr_Lasten = 0 Or CompJaar = 1
			' PV of the layer's monthly share over all months before CompJaar is negative; Int
			' floors it, so subtracting adds the amount rounded up to a whole unit.
			_Bd_ExtraAflossing = _Bd_ExtraAflossing - Int(PV(_Pc_Ghf_Toetsrente / 1200, ((CompJaar - 1) * 12), (Hoogste_Jr_Lasten / 12), 0, DueDate.EndOfPeriod))

			For i = 1 To CompJaar - 1
				' Example: 2000, 1000, 1000 less 1000 becomes 1000, 0, 0.
				Deel_Van_JaarLasten(i) = Math.Round(Deel_Van_JaarLasten(i) - Hoogste_Jr_Lasten)
			Next

			' Scans from year 1 for the leading run of positive surpluses, tracking its minimum;
			' the first non-positive year becomes the new CompJaar. Entries from the old CompJaar
			' on were never filled and stay 0, which ends the scan. Example: 1000, 0, 0 gives
			' CompJaar 2 and a 1000 layer over 12 months next round.
			Hoogste_Jr_Lasten = Deel_Van_JaarLasten(1)
			CompJaar = 1
			i = 1
			Do
				If Deel_Van_JaarLasten(i) > 0 Then
					Hoogste_Jr_Lasten = System.Math.Min(Deel_Van_JaarLasten(i), Hoogste_Jr_Lasten)
					i = i + 1
				Else
					CompJaar = i
				End If
			Loop Until i = CompJaar
		Loop

		' If a smaller desired amount is set, the extra repayment shrinks to the part of it above
		' the base amount. Example: base 200000 and extra 15000 with desired 205000 give 5000;
		' desired 190000 gives 0. _Bd_MaxHypotheek itself keeps the full sum.
		_Bd_MaxHypotheek = _Bd_MaxHypotheek + _Bd_ExtraAflossing
		If _Bd_GewensteHypotheek > 0 And _Bd_GewensteHypotheek < _Bd_MaxHypotheek Then
			_Bd_ExtraAflossing = System.Math.Max(_Bd_GewensteHypotheek - (_Bd_MaxHypotheek - _Bd_ExtraAflossing), 0)
		End If

		If _Bd_ExtraAflossing > 0 Then
			' Counts the years before the heaviest year.
			_An_ExtraAflossing = _Jr_Zwaarst - 1
		End If
	End Sub

End Class
