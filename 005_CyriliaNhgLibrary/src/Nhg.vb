' Exposes the results of a mortgage affordability test through INhg, reading per-month arrays and
' per-period lists that the rest of the partial class fills. Month-indexed arrays hold the allowed
' monthly cost, the actual and fictitious monthly cost and the room between them; single months
' are read through bounds-checked getters. Fill_MaandlastEnRuimte and
' Fill_WerkelijkeMaandlastEnRuimte turn these arrays into from/to month periods. Each list is
' built once, when its count or an indicator is requested while the list is still Nothing, and the
' Get_ routines only read the cached entries. Layers in _LaagToegestaneMaandlastList drive the
' required and indicated extra repayments. A few setters do more than store a value: they
' recalculate results, mark income as overruled, or copy the test rate.
#Region "IMPORTS"
Imports System.Xml
Imports TariefLibrary.Cyrilia.TariefLibrary
Imports System.Math
Imports Cyrilia.NhgLibrary.modNhgConstants

#End Region


Partial Public Class Nhg
    Implements INhg
#Region "VARIABLES"

#Region "PRIVATE VARIABLES"

    Private _Jr_Zwaarst As Short
    Private _Mnd_Zwaarst As Short
    Private _Bd_LeningBox3 As Double
    Private _Bd_AftrekbaarVerlopen As Double
    Private _Tarieven As Tarieven
    Private _Bd_Extra_Aflossing As Double
    Private _Jr_Extra_Aflossing As Short
    Private _Pc_Woonquote As Single
    Private _Bd_MaxHypotheekBox3 As Double
    Private _In_OpslagWoonquote As Single
    Private _Bd_IndicatieMeerLenen As Double
    ''' <summary>
    ''' Indexed by month and read or written through Bd_Toetsinkomen with no bounds check.
    ''' </summary>
    Private _Bd_Toetsinkomen() As Double
    Private _In_Ghf As Boolean
    Private _In_Overleden() As Boolean
    Private _AdviesElement As XmlElement
    Private _LeningElement As XmlElement
    Private _PandElement As XmlElement
    Private _In_Sneltoets As Boolean
    Private _In_LosseSneltoets As Boolean
    Private _LooptijdJr As Short
    ''' <summary>
    ''' Month on which the last period of the actual-cost list ends. The loops in both Fill_
    ''' routines run to _LooptijdJrToets * 12 instead.
    ''' </summary>
    Private _LooptijdMnd As Integer
    Private _LooptijdJrToets As Integer
    Private _LooptijdMndToets As Integer
    Private _An_Aanvragers As Byte
    Private _Cd_Opties As Long
    Private _Cd_Geldgever As String
    Private _Dt_Toets As Date
    Private _Dt_Toetsrente As Date
    Private _Pc_Staatsrente As Single
    Private _Bd_EersteHypRest As Double
    Private _Cd_Financiering As modNhgConstants.ENUM_TypeFinanciering
    Private _Bd_Aanvangsstorting As Double
    Private _Bd_BestaandNHG As Double
    Private _Bd_Waardeopbouw() As Double
    Private _Bd_Afgelost() As Double
    ''' <summary>
    ''' Two-dimensional arrays such as _Bd_Inkomen are indexed by applicant first and month second,
    ''' as Bd_Inkomen(Anv_Id, Maand) shows.
    ''' </summary>
    Private _Bd_RisKap(,) As Double
    Private _Bd_Inkomen(,) As Double
    Private _Bd_InkomenGhf(,) As Double
    Private _Bd_Pensioen(,) As Double
    Private _Bd_Inkomensvorm(,,,) As Double
    Private _In_Inkomensvorm(,,) As Boolean
    Private _In_Inkomenspecificatie() As Boolean
    Private _Cd_Dienstverband(,) As Integer
    Private _Bd_VastInkomen(,) As Double
    Private _Bd_KaalInkomen(,) As Double
    Private _Bd_Overwerk(,) As Double
    Private _Bd_Onregelmatigheidstoeslag(,) As Double
    Private _Bd_Inkomstentoeslag(,) As Double
    Private _Bd_Provisie(,) As Double
    Private _Bd_Gratificatie(,) As Double
    Private _In_LoonverklaringUWV(,) As Boolean
    Private _In_Arbeidsmarktscan(,) As Boolean
    Private _In_Accountantsverklaring(,) As Boolean
    Private _Cd_ResultaatGemiddeldWinst(,) As Integer
    Private _Jr_ResultaatWinstBoekjaar(,) As Integer
    Private _Bd_ResultaatWinstJaar1(,) As Double
    Private _Bd_ResultaatWinstJaar2(,) As Double
    Private _Bd_ResultaatWinstJaar3(,) As Double
    Private _Cd_ResultaatGemiddeldOverig(,) As Integer
    Private _Jr_ResultaatOverigBoekjaar(,) As Integer
    Private _Bd_ResultaatOverigJaar1(,) As Double
    Private _Bd_ResultaatOverigJaar2(,) As Double
    Private _Bd_ResultaatOverigJaar3(,) As Double
    Private _Bd_MaandlastVerplichtingen(,) As Double
    Private _Bd_MaandlastKredieten(,) As Double
    Private _Bd_VrijVermogen() As Double
    Private _Bd_Koopsom As Double
    Private _Bd_Meerwerk As Double
    Private _Bd_MeerwerkEBV As Double
    Private _Bd_EnergieBespaarBudget As Double
    Private _Bd_Verbouw As Double
    Private _Bd_Vov As Double
    Private _Bd_Grond As Double
    Private _Bd_BouwrenteNaAankoop As Double
    Private _Bd_BouwrenteVoorAankoop As Double
    Private _Bd_Renteverlies As Double
    Private _Bd_VovNa As Double
    Private _Bd_Executie As Double
    Private _Bd_ExecutieNa As Double
    Private _Bd_Woz As Double
    Private _Bd_Marktwaarde As Double
    Private _In_Marktwaarde As Double
    Private _Bd_AfkoopErfpacht As Double
    Private _Bd_AfsluitProvisie As Double
    Private _Bd_Advieskosten As Double
    Private _Bd_Adviseringskosten As Double
    Private _Bd_AdvieskostenOverig As Double
    Private _Bd_ProvisieStarterslening As Double
    Private _Bd_AfsluitkostenObk As Double
    Private _Bd_Dossiervergoeding As Double
    Private _Bd_Royementskosten As Double
    Private _Bd_Bereidstellingsprovisie As Double
    Private _Bd_OverigeKosten As Double
    Private _Bd_Garantie As Double
    Private _Bd_Hypotheekakte As Double
    Private _Bd_ArbeidskostenNotaris As Double
    Private _Bd_Taxatiekosten As Double
    Private _Bd_Boeterente As Double
    Private _Bd_InTeLossenKredieten As Double
    Private _Bd_InTeLossenKredietenBox1 As Double
    Private _Bd_InTeLossenKredietenBox3 As Double
    Private _Bd_VergoedingPartner As Double
    Private _Bd_Overdrachtsbelasting As Double
    Private _Bd_Restschuld As Double
    Private _Bd_RestschuldAftrekbaar As Double
    Private _Bd_ErfpachtCanon As Double
    Private _Dt_ErfpachtEind As Date
    Private _Cd_Energieklasse As modNhgConstants.ENUM_EnergieklasseType
    Private _Dt_Energieklasse As Date
    Private _Bd_Starterslening As Double
    Private _Bd_GewensteHypotheek As Double
    Private _Bd_DoorlopendeLeningdelen As Double
    Private _Bd_InbrengKrediet As Double
    Private _Bd_Familielening As Double
    Private _Bd_HypotheekOpPand As Double
    Private _Bd_WoonlastenKoopsom As Double
    Private _In_KostenKoper As Boolean
    Private _In_PostcodeInRandstad As Boolean
    Private _Cd_AardOnderpand As Integer
    Private _In_Verhuurd As Boolean
    Private _Bd_MaxHypotheekVoorstel As Double
    Private _Dt_Geboorte() As Date
    Private _In_BuitenlandsInkomen() As Boolean
    Private _Dt_Pensioen() As Date
    Private _Mnd_Pensioen() As Short
    Private _Jr_Pensioen() As Byte
    Private _Dt_AOW() As Date
    Private _Dt_Passeer As Date
    Private _In_StartersRenteregeling As Boolean
    Private _An_RestschuldMnd As Integer
    Private _Pc_Restschuld As Single
    Private _Cd_AflosvormRestschuld As Integer
    Private _In_Aankoop As Boolean
    Private _Bd_EwsOvergangsrecht As Double
    Private _Bd_EigenGeld As Double
    Private _Bd_KostenInEigendom As Double
    Private _Bd_Ltv As Double
    Private _Bd_Transportakte As Double
    Private _Cd_Garantie As Integer
    Private _Bd_VerplichteExtraAflossing As Double
    Private _In_KredietToetslastEigenInvoer As Boolean
    Private _Bd_KredietToetslastEigenInvoer As Double
    Private _In_Starter As Boolean
    Private _Len_Id As Integer
    ''' <summary>
    ''' Room per month between the allowed and the fictitious cost, read at the first month of each
    ''' period or layer.
    ''' </summary>
    Private _Bd_RuimteToegestaneMaandlast() As Double
    Private _Bd_ToegestaneMaandlast() As Double
    ''' <summary>
    ''' Allowed monthly cost per month, used for box 1. Get_ToegestaneLast and
    ''' Fill_MaandlastEnRuimte read this array. The actual-cost routines read
    ''' _Bd_ToegestaneMaandlast instead.
    ''' </summary>
    Private _Bd_ToegestaneMaandlastBox1() As Double
    Private _Bd_ToegestaneMaandlastBox3() As Double
    Private _GhfToetsInfo As Tarieven.GhfToetsInfoStructure
    Private _In_OverruleInkomen As Boolean
    Private _In_OverrulePensioen As Boolean
    ''' <summary>
    ''' Layers ordered from index 0, which ends on the latest month, to the last index, which starts
    ''' at month 1. Each layer starts one month after the end month of the layer at the next index.
    ''' </summary>
    Private _LaagToegestaneMaandlastList As List(Of ToegestaneMaandlastStructure)
    Private _Mnd_LooptijdFictief As Integer
    ''' <summary>
    ''' Indexed by month and box. Column 0 is the one copied into the period lists and layers.
    ''' </summary>
    Private _Bd_FictieveMaandlast(,) As Double
    Private _Pc_WoonquoteBox1() As Single
    Private _Pc_WoonquoteBox3() As Single
    ''' <summary>
    ''' Box used by GetPcWoonquote when the caller passes no box of 1 or 3.
    ''' </summary>
    Private _Cd_WoonquoteBoxNr As Integer
    ''' <summary>
    ''' Cached period lists. They stay Nothing until first requested, then are filled once by their
    ''' Fill_ routine.
    ''' </summary>
    Private _MaandlastEnRuimteList As List(Of MaandlastEnRuimteStructure)
    Private _WerkelijkeMaandlastEnRuimteList As List(Of WerkelijkeMaandlastEnRuimteStructure)
    Private _Om_MeldingInkomenMeetellen As String
    Private _Bd_VrijstellingEbv As Double
    Private _Cd_ToetsinkomenComponenten() As modNhgConstants.ENUM_ToetsinkomenOpties
    ''' <summary>
    ''' Actual monthly cost per month. Every reader in this file adds _Bd_WlBox3Correctie for the
    ''' same month.
    ''' </summary>
    Private _Bd_WerkelijkeMaandlast() As Double
    Private _Bd_WlBox3Correctie() As Double
    Private _Bd_WerkelijkeMaandlastKrediet() As Double
    Private _In_WerkelijkeMaandlastToets As Boolean
    Private _Bd_Lnd_FictieveMaandlast As Double
    Private _Bd_MaximaleHypotheekWerkelijkeMaandlast As Double
    Private _In_Wlt As Boolean


#End Region
#End Region

#Region "FUNCTIONS"

    ''' <summary>
    ''' Returns 0 for a month outside the array bounds instead of throwing, but the array itself
    ''' must already be allocated, because GetLowerBound on Nothing throws.
    ''' </summary>
    Public Function Get_ToegestaneLast(ByVal Mnd As Integer) As Double Implements INhg.Get_ToegestaneLast
        If Mnd >= _Bd_ToegestaneMaandlastBox1.GetLowerBound(0) And Mnd <= _Bd_ToegestaneMaandlastBox1.GetUpperBound(0) Then
            Return _Bd_ToegestaneMaandlastBox1(Mnd)
        Else : Return 0
        End If
    End Function

    ''' <summary>
    ''' Builds the actual-cost period list first when it is missing. That build runs
    ''' Fill_Box3CorrectieWerkelijkeMaandlast, so the correction added here is read only after that
    ''' step has run.
    ''' </summary>
    Public Function Get_WerkelijkeLast(ByVal Mnd As Integer) As Double Implements INhg.Get_WerkelijkeLast
        If Mnd >= _Bd_WerkelijkeMaandlast.GetLowerBound(0) And Mnd <= _Bd_WerkelijkeMaandlast.GetUpperBound(0) Then
            If _WerkelijkeMaandlastEnRuimteList Is Nothing Then Fill_WerkelijkeMaandlastEnRuimte()
            Return _Bd_WerkelijkeMaandlast(Mnd) + _Bd_WlBox3Correctie(Mnd)
        Else : Return 0
        End If
    End Function

    ''' <summary>
    ''' Same bounds rule as Get_ToegestaneLast: a month outside the array gives 0.
    ''' </summary>
    Public Function Get_WerkelijkeLastKrediet(ByVal Mnd As Integer) As Double Implements INhg.Get_WerkelijkeLastKrediet

        If Mnd >= _Bd_WerkelijkeMaandlastKrediet.GetLowerBound(0) And Mnd <= _Bd_WerkelijkeMaandlastKrediet.GetUpperBound(0) Then
            Return _Bd_WerkelijkeMaandlastKrediet(Mnd)
        Else : Return 0
        End If

    End Function

    Public Property In_WerkelijkeMaandlastToets As Boolean Implements INhg.In_WerkelijkeMaandlastToets
        Get
            Return _In_WerkelijkeMaandlastToets
        End Get
        Set(ByVal value As Boolean)
            _In_WerkelijkeMaandlastToets = value
        End Set
    End Property

    Public Property In_Wlt As Boolean Implements INhg.In_Wlt
        Get
            Return _In_Wlt
        End Get
        Set(ByVal value As Boolean)
            _In_Wlt = value
        End Set
    End Property

    ''' <summary>
    ''' An explicit BoxNr of 1 or 3 takes precedence over _Cd_WoonquoteBoxNr, and any other BoxNr
    ''' falls back to the stored box. Mnd is not bounds-checked.
    ''' </summary>
    Public Function GetPcWoonquote(ByVal Mnd As Short, Optional ByVal BoxNr As Short = 0) As Single Implements INhg.GetPcWoonquote
        ' Both guards test the requested box and the stored box together. With BoxNr 3 and a
        ' stored box of 1, a missing box-1 array already returns 0 here.
        If (BoxNr = 1 Or _Cd_WoonquoteBoxNr = 1) And _Pc_WoonquoteBox1 Is Nothing Then Return 0
        If (BoxNr = 3 Or _Cd_WoonquoteBoxNr = 3) And _Pc_WoonquoteBox3 Is Nothing Then Return 0

        If BoxNr = 1 Then
            Return _Pc_WoonquoteBox1(Mnd)
        ElseIf BoxNr = 3 Then
            Return _Pc_WoonquoteBox3(Mnd)
        ElseIf _Cd_WoonquoteBoxNr = 1 Then
            Return _Pc_WoonquoteBox1(Mnd)
        ElseIf _Cd_WoonquoteBoxNr = 3 Then
            Return _Pc_WoonquoteBox3(Mnd)
        Else
            Return 0
        End If
    End Function

    Public ReadOnly Property Bd_VerruimingEbv() As Double Implements INhg.Bd_VerruimingEbv
        Get
            Return _Bd_VrijstellingEbv
        End Get
    End Property

    ''' <summary>
    ''' Converts the per-applicant enum value to its integer code. Anv_Id must be within the array
    ''' bounds.
    ''' </summary>
    Public ReadOnly Property Cd_ToetsinkomenComponenten(ByVal Anv_Id As Short) As Integer Implements INhg.Cd_ToetsinkomenComponenten
        Get
            Return CInt(_Cd_ToetsinkomenComponenten(Anv_Id))
        End Get
    End Property

    Public Function Get_MeldingMeetellenInkomen() As String Implements INhg.Get_MeldingMeetellenInkomen
        Return _Om_MeldingInkomenMeetellen
    End Function

    ''' <summary>
    ''' No bounds check. Mnd and BoxNr must both lie inside the array.
    ''' </summary>
    Public Function GetFictieveMaandlast(ByVal Mnd As Short, ByVal BoxNr As Short) As Double Implements INhg.GetFictieveMaandlast
        Return _Bd_FictieveMaandlast(Mnd, BoxNr)
    End Function

    ''' <summary>
    ''' Unlike Bd_Inkomen, which reads the stored array directly, this goes through
    ''' Fetch_Bd_Inkomen.
    ''' </summary>
    Public Function GetInkomen(ByVal Anv_Id As Short, ByVal Mnd As Short) As Double Implements INhg.GetInkomen
        Return Fetch_Bd_Inkomen(Anv_Id, Mnd, False)
    End Function

    ''' <summary>
    ''' Gives 0 when the layer list was never created. This lets the extra-repayment properties test
    ''' for at least two layers without a null check.
    ''' </summary>
    Public ReadOnly Property An_LagenToegestaneMaandlast() As Integer Implements INhg.An_LagenToegestaneMaandlast
        Get
            If _LaagToegestaneMaandlastList IsNot Nothing Then
                Return _LaagToegestaneMaandlastList.Count
            Else
                Return 0
            End If
        End Get
    End Property


    ''' <summary>
    ''' The first call builds and caches the period list. Get_MaandlastEnRuimte only reads that
    ''' cache, so call this first.
    ''' </summary>
    Public Function GetAn_MaandlastEnRuimte() As Integer Implements INhg.GetAn_MaandlastEnRuimte
        If _MaandlastEnRuimteList Is Nothing Then
            Fill_MaandlastEnRuimte()
        End If
        Return _MaandlastEnRuimteList.Count()
    End Function
    ''' <summary>
    ''' Builds the actual-cost list on first use, as Get_WerkelijkeLast and
    ''' Bd_IndicatieMeerLenenWerkelijkeMaandlasten also do.
    ''' </summary>
    Public Function GetAn_WerkelijkeMaandlastEnRuimte() As Integer Implements INhg.GetAn_WerkelijkeMaandlastEnRuimte
        If _WerkelijkeMaandlastEnRuimteList Is Nothing Then
            Fill_WerkelijkeMaandlastEnRuimte()
        End If
        Return _WerkelijkeMaandlastEnRuimteList.Count
    End Function


    ''' <summary>
    ''' The layer list must exist, because Count is read without a Nothing check. An out-of-range
    ''' index returns early and leaves every ByRef argument unchanged.
    ''' </summary>
    Public Sub Get_LaagToegestandeMaandlast(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, _
                                        ByRef bd_ToegestaneMaandlast As Double, ByRef bd_FictieveMaandlast As Double, _
                                        ByRef bd_Ruimte As Double) Implements INhg.Get_LaagToegestandeMaandlast

        If index < 0 Or index > _LaagToegestaneMaandlastList.Count - 1 Then Exit Sub

        Dim ToegestaneMaandlastInfo As ToegestaneMaandlastStructure = _LaagToegestaneMaandlastList.Item(index)
        ' The last entry covers the earliest months, so it starts at month 1. For example, with
        ' end months 360 at index 0 and 120 at index 1, index 1 covers 1–120 and index 0 covers
        ' 121–360.
        If index = _LaagToegestaneMaandlastList.Count - 1 Then
            mnd_Van = 1
        Else
            mnd_Van = _LaagToegestaneMaandlastList.Item(index + 1).An_LooptijdMnd + 1
        End If
        mnd_TotMet = ToegestaneMaandlastInfo.An_LooptijdMnd
        bd_ToegestaneMaandlast = ToegestaneMaandlastInfo.Bd_ToegestaneMaandlast
        ' The fictitious cost and the room are taken at the layer's first month, not averaged over
        ' the layer.
        bd_FictieveMaandlast = _Bd_FictieveMaandlast(mnd_Van, 0)
        bd_Ruimte = _Bd_RuimteToegestaneMaandlast(mnd_Van)

    End Sub

    Public Sub Get_MaandlastEnRuimte(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, _
                                        ByRef bd_ToegestaneMaandlast As Double, ByRef bd_FictieveMaandlast As Double, _
                                        ByRef bd_Ruimte As Double) Implements INhg.Get_MaandlastEnRuimte

        ' Returns nothing until GetAn_MaandlastEnRuimte has built the list. An early exit leaves
        ' the ByRef arguments as the caller passed them.
        If _MaandlastEnRuimteList Is Nothing Then
            Exit Sub
        End If

        If index < 0 Or index > _MaandlastEnRuimteList.Count - 1 Then Exit Sub

        Dim MaandlastEnRuimte As MaandlastEnRuimteStructure = _MaandlastEnRuimteList.Item(index)

        mnd_Van = MaandlastEnRuimte.Mnd_Van
        mnd_TotMet = MaandlastEnRuimte.Mnd_TotMet
        bd_ToegestaneMaandlast = MaandlastEnRuimte.Bd_ToegestaneMaandlast
        bd_FictieveMaandlast = MaandlastEnRuimte.Bd_FictieveMaandlast
        bd_Ruimte = MaandlastEnRuimte.Bd_Ruimte

    End Sub

    ''' <summary>
    ''' Groups consecutive months into periods, starting a new period whenever the box-1 allowed
    ''' cost or the room changes. A change in the fictitious cost alone does not split a period; its
    ''' value comes from the period's first month. With _LooptijdJrToets of 0 the loop never runs
    ''' and the list stays empty.
    ''' </summary>
    Private Sub Fill_MaandlastEnRuimte()
        Dim oldToegestaneMaandlast As Double = 0
        Dim oldRuimte As Double = 0
        ' Replaced at month 1 before it is ever added.
        Dim MaandlastEnRuimte As New MaandlastEnRuimteStructure

        _MaandlastEnRuimteList = New List(Of MaandlastEnRuimteStructure)

        For Mnd As Short = 1 To _LooptijdJrToets * 12
            ' Month 1 always opens a period, whatever the starting comparison values of 0.
            If Mnd = 1 Or (_Bd_ToegestaneMaandlastBox1(Mnd) <> oldToegestaneMaandlast) Or (_Bd_RuimteToegestaneMaandlast(Mnd) <> oldRuimte) Then
                ' A change closes the open period on the previous month before the new period
                ' starts. For example, with allowed 1000 in months 1–120 and 900 from month 121,
                ' the first period ends at 120.
                If Mnd > 1 Then
                    MaandlastEnRuimte.Mnd_TotMet = Mnd - 1
                    _MaandlastEnRuimteList.Add(MaandlastEnRuimte)
                End If
                MaandlastEnRuimte = New MaandlastEnRuimteStructure
                With MaandlastEnRuimte
                    .Mnd_Van = Mnd
                    .Bd_ToegestaneMaandlast = _Bd_ToegestaneMaandlastBox1(Mnd)
                    .Bd_FictieveMaandlast = _Bd_FictieveMaandlast(Mnd, 0)
                    .Bd_Ruimte = _Bd_RuimteToegestaneMaandlast(Mnd)
                End With
                ' Remembers the values that opened this period, so later months are compared with
                ' them.
                oldToegestaneMaandlast = _Bd_ToegestaneMaandlastBox1(Mnd)
                oldRuimte = _Bd_RuimteToegestaneMaandlast(Mnd)
            End If
            ' The final month closes whatever period is open. If that month itself opened a new
            ' period, the closing period is one month long.
            If Mnd = _LooptijdJrToets * 12 Then
                MaandlastEnRuimte.Mnd_TotMet = Mnd
                _MaandlastEnRuimteList.Add(MaandlastEnRuimte)
            End If
        Next
    End Sub


    Public Sub Get_WerkelijkeMaandlastEnRuimte(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, _
                                       ByRef bd_FictieveMaandlastBox1 As Double, ByRef bd_WerkelijkeMaandlast As Double, _
                                       ByRef bd_Ruimte As Double) Implements INhg.Get_WerkelijkeMaandlastEnRuimte

        ' As V2, with the capped room of the period.
        If _WerkelijkeMaandlastEnRuimteList Is Nothing Then Exit Sub
        ' An out-of-range index leaves the ByRef arguments unchanged.
        If index < 0 Or index > _WerkelijkeMaandlastEnRuimteList.Count - 1 Then Exit Sub

        With _WerkelijkeMaandlastEnRuimteList.Item(index)
            mnd_Van = .Mnd_Van
            mnd_TotMet = .Mnd_TotMet
            bd_FictieveMaandlastBox1 = .Bd_FictieveMaandlastBox1
            bd_WerkelijkeMaandlast = .Bd_WerkelijkeMaandlast
            bd_Ruimte = .Bd_Ruimte
        End With
    End Sub


    ''' <summary>
    ''' Fills the ByRef arguments from the same cached entries as Get_WerkelijkeMaandlastEnRuimte.
    ''' Here the fictitious box-1 cost comes out as bd_MaxMaandlast and the uncapped room as
    ''' bd_RuimteWerkMaandlast.
    ''' </summary>
    Public Sub Get_WerkelijkeMaandlastEnRuimteV2(ByVal index As Short, ByRef mnd_Van As Short, ByRef mnd_TotMet As Short, _
                                       ByRef bd_MaxMaandlast As Double, ByRef bd_RuimteFictMaandlast As Double, _
                                       ByRef bd_ToegestaneMaandlast As Double, ByRef bd_WerkelijkeMaandlast As Double, ByRef bd_RuimteWerkMaandlast As Double) Implements INhg.Get_WerkelijkeMaandlastEnRuimteV2


        ' Returns nothing until one of the building callers has filled the list.
        If _WerkelijkeMaandlastEnRuimteList Is Nothing Then
            Exit Sub
        End If

        If index < 0 Or index > _WerkelijkeMaandlastEnRuimteList.Count - 1 Then Exit Sub

        Dim WerkelijkeMaandlastEnRuimte As WerkelijkeMaandlastEnRuimteStructure = _WerkelijkeMaandlastEnRuimteList.Item(index)

        mnd_Van = WerkelijkeMaandlastEnRuimte.Mnd_Van
        mnd_TotMet = WerkelijkeMaandlastEnRuimte.Mnd_TotMet
        bd_MaxMaandlast = WerkelijkeMaandlastEnRuimte.Bd_FictieveMaandlastBox1

        bd_RuimteFictMaandlast = WerkelijkeMaandlastEnRuimte.Bd_RuimteFictMaandlast
        bd_ToegestaneMaandlast = WerkelijkeMaandlastEnRuimte.Bd_ToegestaneMaandlast

        bd_WerkelijkeMaandlast = WerkelijkeMaandlastEnRuimte.Bd_WerkelijkeMaandlast
        bd_RuimteWerkMaandlast = WerkelijkeMaandlastEnRuimte.Bd_RuimteNietAfgetopt
    End Sub

    ''' <summary>
    ''' Computes the room under the actual cost per month, caps it to a running minimum and groups
    ''' the months into periods. A new period starts where the capped room or the allowed cost
    ''' differs from the values at the start of the open period.
    ''' </summary>
    Private Sub Fill_WerkelijkeMaandlastEnRuimte()
        Dim first_WerkelijkeMaandlast As Double
        Dim first_WerkelijkeRuimte As Double
        Dim first_WerkelijkeRuimteNietAfgetopt As Double
        Dim first_ToegestaneMaandlast As Double
        Dim mnd_MinimumWerkelijkeRuimte As Integer = 0

        Fill_Box3CorrectieWerkelijkeMaandlast()

        ' Sized to _LooptijdJrToets * 12 + 1 elements, so the arrays can be indexed by month
        ' number with index 0 unused.
        Dim WerkelijkeRuimte() As Double = New Double(_LooptijdJrToets * 12) {}

        Dim WerkelijkeRuimteNietAfgetopt() As Double = New Double(_LooptijdJrToets * 12) {}

        For mnd As Short = 1 To _LooptijdJrToets * 12

            ' Uncapped room is allowed cost minus actual cost minus the box-3 correction. It is
            ' kept separately so V2 can report it.
            WerkelijkeRuimteNietAfgetopt(mnd) = _Bd_ToegestaneMaandlast(mnd) - _Bd_WerkelijkeMaandlast(mnd) - _Bd_WlBox3Correctie(mnd)
            ' The capped room never rises from one month to the next. Uncapped values 200, 150 and
            ' 180 give capped values 200, 150 and 150.
            If mnd > 1 Then
                'Minimum.
                WerkelijkeRuimte(mnd) = Min(WerkelijkeRuimteNietAfgetopt(mnd), WerkelijkeRuimte(mnd - 1))
            Else
                WerkelijkeRuimte(mnd) = WerkelijkeRuimteNietAfgetopt(mnd)
            End If
        Next

        ' Start values of the first period, compared against every later month.
        first_WerkelijkeMaandlast = _Bd_WerkelijkeMaandlast(1) + _Bd_WlBox3Correctie(1)
        first_WerkelijkeRuimte = WerkelijkeRuimte(1)
        first_WerkelijkeRuimteNietAfgetopt = WerkelijkeRuimteNietAfgetopt(1)
        first_ToegestaneMaandlast = _Bd_ToegestaneMaandlast(1)

        _WerkelijkeMaandlastEnRuimteList = New List(Of WerkelijkeMaandlastEnRuimteStructure)

        For mnd As Short = 1 To _LooptijdJrToets * 12
            ' The final month always closes the open period. A change that falls on the final
            ' month itself is not given a period of its own.
            If mnd = _LooptijdJrToets * 12 Or (WerkelijkeRuimte(mnd) <> first_WerkelijkeRuimte) _
                Or (_Bd_ToegestaneMaandlast(mnd) <> first_ToegestaneMaandlast) Then
                Dim mndVan As Integer = IIf(mnd = _LooptijdJrToets * 12, _LooptijdMnd, mnd) - mnd_MinimumWerkelijkeRuimte
                ' The last period ends on _LooptijdMnd rather than on the loop's last month. Every
                ' other period ends the month before the change.
                Dim mndTotMet As Integer = IIf(mnd = _LooptijdJrToets * 12, _LooptijdMnd, mnd - 1)

                Dim WerkelijkeMaandlastEnRuimte As New WerkelijkeMaandlastEnRuimteStructure
                With WerkelijkeMaandlastEnRuimte
                    ' The first period starts at month 1 because mnd_MinimumWerkelijkeRuimte
                    ' starts at 0. Each later period starts at the change month after the
                    ' previous one closed and carries the values read in that month.
                    .Mnd_Van = Max(mnd_MinimumWerkelijkeRuimte, 1)
                    .Mnd_TotMet = mndTotMet
                    .Bd_ToegestaneMaandlast = first_ToegestaneMaandlast
                    .Bd_WerkelijkeMaandlast = first_WerkelijkeMaandlast
                    .Bd_Ruimte = first_WerkelijkeRuimte
                    .Bd_RuimteNietAfgetopt = first_WerkelijkeRuimteNietAfgetopt
                    ' The fictitious cost and its room, as in Fill_MaandlastEnRuimte, from the first month.
                    .Bd_FictieveMaandlastBox1 = _Bd_FictieveMaandlast(.Mnd_Van, 0)
                    .Bd_RuimteFictMaandlast = _Bd_RuimteToegestaneMaandlast(.Mnd_Van)
                End With
                _WerkelijkeMaandlastEnRuimteList.Add(WerkelijkeMaandlastEnRuimte)
                ' The values at the change month become the start values of the next period.
                first_WerkelijkeMaandlast = _Bd_WerkelijkeMaandlast(mnd) + _Bd_WlBox3Correctie(mnd)
                first_WerkelijkeRuimte = WerkelijkeRuimte(mnd)
                first_WerkelijkeRuimteNietAfgetopt = WerkelijkeRuimteNietAfgetopt(mnd)
                first_ToegestaneMaandlast = _Bd_ToegestaneMaandlast(mnd)
                ' Holds the first month of the next period, which Max then turns into Mnd_Van.
                mnd_MinimumWerkelijkeRuimte = mnd
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the layer's Bd_MaximaleHypotheek value, its end month and the current test rate. An
    ''' out-of-range index leaves all three arguments unchanged.
    ''' </summary>
    Public Sub Get_ExtraAflossing(ByVal index As Short, ByRef bd_ExtraAflossing As Double, _
                        ByRef an_Mnd As Short, ByRef pc_Rente As Single) Implements INhg.Get_ExtraAflossing

        If index < 0 Or index > _LaagToegestaneMaandlastList.Count - 1 Then Exit Sub

        Dim ToegestaneMaandlastInfo As ToegestaneMaandlastStructure = _LaagToegestaneMaandlastList.Item(index)
        bd_ExtraAflossing = ToegestaneMaandlastInfo.Bd_MaximaleHypotheek
        an_Mnd = ToegestaneMaandlastInfo.An_LooptijdMnd
        pc_Rente = _Pc_Toetsrente

    End Sub

    ''' <summary>
    ''' The required extra repayment applies only with at least two layers and a positive desired
    ''' mortgage. It is the desired mortgage minus the layer-0 maximum, floored at 0. For example,
    ''' desired 300000 against a layer-0 maximum of 280000 gives 20000.
    ''' </summary>
    Private Sub Fill_VerplichteExtraAflossing(ByVal Bd_MaximaleHypotheek As Double)

        Dim ExtraAflossing As Double = 0
        If (An_LagenToegestaneMaandlast >= 2) And (_Bd_GewensteHypotheek > 0) Then
            ''''er zijn twee lagen toegestane maandlasten dan is een verplichte extra aflossing verschuldigd om in één laag uit te komen''''
            ''''Bepaal het verschil tussen de gewenste hyp en de maximale hyp volgens de toetsrente''''
            ExtraAflossing = Max(_Bd_GewensteHypotheek - _LaagToegestaneMaandlastList.Item(0).Bd_MaximaleHypotheek, 0)
        End If

        _Bd_VerplichteExtraAflossing = ExtraAflossing
        ' CheckAcceptatienormen asks for it within the years of the shortest layer above the first.
        _Bd_Extra_Aflossing = ExtraAflossing
        ' Integer division by 12 turns months into whole years, so 119 months gives 9. With fewer
        ' than two layers the month indicator is 0, so the year is 0.
        _Jr_Extra_Aflossing = Mnd_IndicatieExtraAflossingen \ 12

    End Sub

    Public ReadOnly Property Bd_VerplichteExtraAflossing() As Double Implements INhg.Bd_VerplichteExtraAflossing
        Get
            Return _Bd_VerplichteExtraAflossing
        End Get
    End Property

    ''' <summary>
    ''' Sums Bd_MaximaleHypotheek of layers last down to 1. Layer 0 is never added. For example,
    ''' layers 2 and 1 with 15000 and 5000 give 20000. With fewer than two layers the result is 0.
    ''' </summary>
    Public ReadOnly Property Bd_IndicatieExtraAflossingen() As Double Implements INhg.Bd_IndicatieExtraAflossingen

        Get
            Dim an_Mnd As Integer
            Dim bd_ExtraAflossing As Double
            Dim bd_TotaalExtraAflossingen As Double = 0
            If An_LagenToegestaneMaandlast >= 2 Then
                For Laag As Short = An_LagenToegestaneMaandlast - 1 To 1 Step -1
                    bd_ExtraAflossing = 0
                    an_Mnd = 0
                    Dim Pc_Rente As Single = 0
                    Get_ExtraAflossing(Laag, bd_ExtraAflossing, an_Mnd, Pc_Rente)
                    bd_TotaalExtraAflossingen += bd_ExtraAflossing
                Next
            End If
            Return bd_TotaalExtraAflossingen
        End Get

    End Property


    ''' <summary>
    ''' Takes the smallest end month over layers last down to 1. -1 marks that no layer has been
    ''' read yet. For example, end months 120 and 60 give 60.
    ''' </summary>
    Public ReadOnly Property Mnd_IndicatieExtraAflossingen() As Short Implements INhg.Mnd_IndicatieExtraAflossingen

        Get
            Dim an_mnd As Integer
            Dim bd_ExtraAflossing As Double
            Dim MndIndicatieExtraAflossingen As Short = -1
            If An_LagenToegestaneMaandlast >= 2 Then
                For Laag As Short = An_LagenToegestaneMaandlast - 1 To 1 Step -1
                    bd_ExtraAflossing = 0
                    an_mnd = 0
                    Dim Pc_Rente As Single = 0
                    Get_ExtraAflossing(Laag, bd_ExtraAflossing, an_mnd, Pc_Rente)
                    If MndIndicatieExtraAflossingen = -1 Then MndIndicatieExtraAflossingen = an_mnd Else MndIndicatieExtraAflossingen = Min(MndIndicatieExtraAflossingen, an_mnd)
                Next
            End If
            ' Turns the -1 sentinel into 0 when there are fewer than two layers.
            Return Max(MndIndicatieExtraAflossingen, 0)
        End Get

    End Property

    Public Property An_RestschuldMnd() As Integer Implements INhg.An_RestschuldMnd
        Get
            Return _An_RestschuldMnd
        End Get
        Set(ByVal Value As Integer)
            _An_RestschuldMnd = Value
        End Set
    End Property


    Public Property Bd_Restschuld() As Double Implements INhg.Bd_Restschuld

        Get
            Return _Bd_Restschuld
        End Get
        Set(ByVal Value As Double)
            _Bd_Restschuld = Value
        End Set

    End Property

    Public Property Cd_AflosvormRestschuld() As Integer Implements INhg.Cd_AflosvormRestschuld

        Get
            Return _Cd_AflosvormRestschuld
        End Get
        Set(ByVal Value As Integer)
            _Cd_AflosvormRestschuld = Value
        End Set

    End Property

    Public Property Pc_Restschuld() As Single Implements INhg.Pc_Restschuld

        Get

            Return _Pc_Restschuld

        End Get

        Set(ByVal Value As Single)

            _Pc_Restschuld = Value

        End Set

    End Property

    Public Property In_StartersRenteregeling() As Boolean Implements INhg.In_StartersRenteregeling

        Get

            Return _In_StartersRenteregeling

        End Get

        Set(ByVal Value As Boolean)

            _In_StartersRenteregeling = Value

        End Set

    End Property

    ''' <summary>
    ''' Every assignment reruns ReCalc_GemiddeldResultaatOnderneming, even one that does not change
    ''' the value.
    ''' </summary>
    Public Property In_Ghf() As Boolean Implements INhg.In_Ghf
        Get
            Return _In_Ghf
        End Get
        Set(ByVal Value As Boolean)
            _In_Ghf = Value
            ReCalc_GemiddeldResultaatOnderneming()
        End Set

    End Property

    Public Property In_OverrulePensioen() As Boolean Implements INhg.In_OverrulePensioen
        Get
            Return _In_OverrulePensioen
        End Get
        Set(ByVal Value As Boolean)
            _In_OverrulePensioen = Value
        End Set

    End Property

    Public Property In_Sneltoets() As Boolean Implements INhg.In_Sneltoets
        Get
            Return _In_Sneltoets
        End Get
        Set(ByVal Value As Boolean)
            _In_Sneltoets = Value
        End Set

    End Property

    Public Property Dt_Toets() As Date Implements INhg.Dt_Toets
        Get
            Return _Dt_Toets
        End Get
        Set(ByVal Value As Date)
            _Dt_Toets = Value
        End Set
    End Property

    Public Property Dt_Toetsrente() As Date Implements INhg.Dt_Toetsrente
        Get
            Return _Dt_Toetsrente
        End Get
        Set(ByVal Value As Date)
            _Dt_Toetsrente = Value
        End Set
    End Property

    Public ReadOnly Property Bd_MaxHypotheekVoorstel() As Double Implements INhg.Bd_MaxHypotheekVoorstel
        Get
            Return _Bd_MaxHypotheekVoorstel
        End Get
    End Property

    Public ReadOnly Property Bd_MaxHypotheekBox3() As Double Implements INhg.Bd_MaxHypotheekBox3
        Get
            Return _Bd_MaxHypotheekBox3
        End Get
    End Property

    Public ReadOnly Property Bd_IndicatieMeerLenen() As Double Implements INhg.Bd_IndicatieMeerLenen
        Get
            Return _Bd_IndicatieMeerLenen
        End Get
    End Property

    ''' <summary>
    ''' Converts the capped room of the last actual-cost period into an amount: room × 12 / (rate /
    ''' 100). For example, room 100 at rate 5 gives 1200 / 0.05 = 24000. A negative room gives a
    ''' negative amount. A zero rate yields Infinity or NaN from floating-point division rather than
    ''' an exception.
    ''' </summary>
    Public ReadOnly Property Bd_IndicatieMeerLenenWerkelijkeMaandlasten() As Double Implements INhg.Bd_IndicatieMeerLenenWerkelijkeMaandlasten
        Get
            If _WerkelijkeMaandlastEnRuimteList Is Nothing Then Fill_WerkelijkeMaandlastEnRuimte()
            Dim Bd_WerkelijkeRuimte As Double = _WerkelijkeMaandlastEnRuimteList.Last.Bd_Ruimte
            Return Bd_WerkelijkeRuimte * 12 / (_Pc_Toetsrente / 100)
        End Get
    End Property
    Public WriteOnly Property Tarieven() As Tarieven Implements INhg.Tarieven
        Set(ByVal Value As Tarieven)
            _Tarieven = Value
        End Set

    End Property

    Public ReadOnly Property Jr_Extra_Aflossing() As Short Implements INhg.Jr_Extra_Aflossing
        Get
            Return _Jr_Extra_Aflossing
        End Get
    End Property

    Public ReadOnly Property Bd_Extra_Aflossing() As Double Implements INhg.Bd_Extra_Aflossing
        Get
            Return _Bd_Extra_Aflossing
        End Get
    End Property

    Public ReadOnly Property Pc_Woonquote() As Single Implements INhg.Pc_Woonquote
        Get
            Return _Pc_Woonquote
        End Get
    End Property

    Public WriteOnly Property Bd_OndergrensWoonquoteTweeverdieners() As Double Implements INhg.Bd_OndergrensWoonquoteTweeverdieners
        Set(ByVal Value As Double)
            _Bd_OndergrensWoonquoteTweeverdieners = Value
        End Set
    End Property

    ''' <summary>
    ''' Not part of INhg, so it is reachable only through the Nhg type itself.
    ''' </summary>
    Public ReadOnly Property Bd_Toegestane_Jaarlast(ByVal Jaar As Short) As Double
        Get
            Return _Bd_Toegestane_Jaarlast(Jaar)
        End Get
    End Property

    Public ReadOnly Property Bd_FictieveJaarlast(ByVal Jaar As Short) As Double Implements INhg.Bd_FictieveJaarlast
        Get
            Return _Bd_FictieveJaarlast(Jaar)
        End Get
    End Property

    ''' <summary>
    ''' Unlike Bd_Inkomen, writing here does not set any overrule flag.
    ''' </summary>
    Public Property Bd_Toetsinkomen(ByVal Maand As Short) As Double Implements INhg.Bd_Toetsinkomen
        Get
            Return _Bd_Toetsinkomen(Maand)
        End Get
        Set(ByVal Value As Double)
            _Bd_Toetsinkomen(Maand) = Value
        End Set
    End Property

    Public Property In_Overleden(ByVal anv_Id As Short) As Boolean Implements INhg.In_Overleden
        Get
            Return _In_Overleden(anv_Id)
        End Get
        Set(ByVal Value As Boolean)
            _In_Overleden(anv_Id) = Value
        End Set

    End Property

    ''' <summary>
    ''' Any write marks income as overruled through _In_OverruleInkomen. This file never clears that
    ''' flag.
    ''' </summary>
    Public Property Bd_Inkomen(ByVal Anv_Id As Short, ByVal Maand As Short) As Double Implements INhg.Bd_Inkomen
        Get
            Return _Bd_Inkomen(Anv_Id, Maand)
        End Get
        Set(ByVal Value As Double)
            _Bd_Inkomen(Anv_Id, Maand) = Value
            _In_OverruleInkomen = True
        End Set
    End Property

    Public ReadOnly Property Bd_LeningBox3() As Double Implements INhg.Bd_LeningBox3
        Get
            Return _Bd_LeningBox3
        End Get
    End Property

    Public ReadOnly Property Jr_Zwaarst() As Byte Implements INhg.Jr_Zwaarst
        Get
            Return _Jr_Zwaarst
        End Get
    End Property

    Public ReadOnly Property Mnd_Zwaarst() As Integer Implements INhg.Mnd_Zwaarst
        Get
            Return _Mnd_Zwaarst
        End Get
    End Property

    Public ReadOnly Property Pc_BijleenRegeling() As Single Implements INhg.Pc_BijleenRegeling
        Get
            Return _Tarieven.Nhg.Pc_Bijleenregeling
        End Get
    End Property

    ''' <summary>
    ''' Only in Sneltoets mode is the rate copied into _Pc_Restschuld, so In_Sneltoets must be set
    ''' before the rate. A later Pc_Restschuld assignment overwrites the copy.
    ''' </summary>
    Public Property Pc_Toetsrente() As Single Implements INhg.Pc_Toetsrente
        Get
            Return _Pc_Toetsrente
        End Get
        Set(ByVal Value As Single)
            _Pc_Toetsrente = Value
            If _In_Sneltoets Then
                _Pc_Restschuld = _Pc_Toetsrente
            End If
        End Set
    End Property

    ''' <summary>
    ''' Percentage of the mortgage plus a fixed amount, passed through Math.Round, which rounds a .5
    ''' tie to the even whole number. For example, rate 1 and fixed 10 on 250000 give 2510. A
    ''' mortgage of zero or less gives 0.
    ''' </summary>
    Public ReadOnly Property Bd_BorgtochtProvisie(ByVal Bd_Hypotheek As Double) As Double Implements INhg.Bd_BorgtochtProvisie
        Get
            If Bd_Hypotheek > 0 Then
                Return Round(Bd_Hypotheek * _Tarieven.Nhg.Pc_Provisie / 100 + _Tarieven.Nhg.Bd_Provisie)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Assigns to the property name as its return value. It starts from the tariff limit and adds
    ''' the CalcOpslagEbv surcharge only when In_HasEbv holds.
    ''' </summary>
    Public ReadOnly Property Bd_MaxKosten() As Double Implements INhg.Bd_MaxKosten
        Get
            Bd_MaxKosten = _Tarieven.Nhg.Bd_MaxKosten

            If In_HasEbv() Then
                Bd_MaxKosten += CalcOpslagEbv()
            End If
        End Get
    End Property

    Public Property In_VerruimdeNormOversluiten() As Boolean Implements INhg.In_VerruimdeNormOversluiten
        Get
            Return _In_VerruimdeNormOversluiten
        End Get
        Set(ByVal Value As Boolean)
            _In_VerruimdeNormOversluiten = Value
        End Set
    End Property

    ''' <summary>
    ''' With the relaxed norm it returns Bd_MaxKosten, which already contains any surcharge.
    ''' Otherwise it returns the refinancing limit plus the surcharge, so the surcharge is added
    ''' once in either branch.
    ''' </summary>
    Public ReadOnly Property Bd_MaxKostenOversluitenVerruimdeNorm() As Double Implements INhg.Bd_MaxKostenOversluitenVerruimdeNorm
        Get
            If _In_VerruimdeNormOversluiten Then
                Bd_MaxKostenOversluitenVerruimdeNorm = Bd_MaxKosten
            Else
                Bd_MaxKostenOversluitenVerruimdeNorm = _Tarieven.Nhg.Bd_MaxKostenOversluiten
                If In_HasEbv() Then Bd_MaxKostenOversluitenVerruimdeNorm += CalcOpslagEbv()
            End If
        End Get
    End Property

    Public ReadOnly Property Bd_MaxKoopsomPand(ByVal In_Nieuwbouw As Boolean) As Double Implements INhg.Bd_MaxKoopsomPand

        Get
            ' Divides the tariff cost limit by the maximum collateral percentage and rounds the
            ' result. For example, 400000 at 104 gives 384615.38, which becomes 384615. The
            ' surcharge is added afterwards and is not divided.
            Dim MaxHoofdsom As Double = Round(_Tarieven.Nhg.Bd_MaxKosten / (_Tarieven.Ghf.Pc_MaxOnderpand / 100))
            If In_HasEbv() Then
                MaxHoofdsom += CalcOpslagEbv()
            End If
            Return MaxHoofdsom
        End Get

    End Property

    Public ReadOnly Property Bd_MaxKoopsomPandOversluiten() As Double Implements INhg.Bd_MaxKoopsomPandOversluiten
        Get
            ' Subtracting 0.5 before Round makes fractions round down: 100.3 and 100.7 both give
            ' 100. For a whole quotient, Math.Round's to-even rule on the .5 decides, so 101 gives
            ' 100 and 100 stays 100.
            Return Round(Bd_MaxKostenOversluitenVerruimdeNorm / (1 + (_Tarieven.Nhg.Pc_BijtelBestaandEBV / 100)) - 0.5)
        End Get
    End Property

#End Region

End Class
