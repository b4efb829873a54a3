' Works out the property-value limits of a mortgage case in the Nhg class. These are the value
' with NHG (capped by a cost limit), the market value without NHG, and the lender's own collateral
' norm on execution or market value. The market value is kept in a field and rebuilt by
' CalcBd_Marktwaarde, while Calc_WaardePand builds an improved value per financing type from
' price, works, costs and existing debt. The EBV and EBB checks read _GhfToetsInfo, which the
' Cd_Arrangement setter loads for the lender set at that moment, so Cd_Geldgever must be set
' first. Monthly income is also netted against obligations, with a yield on free assets for GHF
' cases.
Imports Cyrilia.NhgLibrary.modNhgConstants

Partial Public Class Nhg
    Implements INhg

#Region "Algemene info"

#End Region

#Region "Aanvraaggegevens"

#End Region

#Region "Geldgeverinfo"

#End Region

#Region "Financieringinformatie"


#End Region

#Region "Persoongegevens"

#End Region

#Region "Onderpand"

    Public ReadOnly Property Bd_MaxHypotheekPand(ByVal In_Nieuwbouw As Boolean, ByVal Bd_WaardePand As Double) As Double Implements INhg.Bd_MaxHypotheekPand
        Get
            Dim lc_Bd_MaxHipotheek As Double
            ' Percentage of the given value, taking the EBV percentage when In_HasEbv holds.
            ' Example: 250000 at 100 gives 250000 before the cap. IIf evaluates both tariff fields
            ' every time.
            lc_Bd_MaxHipotheek = Bd_WaardePand * IIf(In_HasEbv(), _Tarieven.Ghf.Pc_MaxOnderpandEBV, _Tarieven.Ghf.Pc_MaxOnderpand) / 100
            ' Math.Round rounds halves to even by default, so 2.5 becomes 2. The rounded amount is
            ' then capped at Bd_MaxKosten.
            Return Math.Min(System.Math.Round(lc_Bd_MaxHipotheek), Bd_MaxKosten)
        End Get
    End Property
    Public ReadOnly Property Bd_MaxHypotheekPandOversluiten(ByVal Bd_WaardePand As Double) As Double Implements INhg.Bd_MaxHypotheekPandOversluiten
        Get
            ' No collateral percentage applies here. The value is only rounded and capped at
            ' Bd_MaxKostenOversluitenVerruimdeNorm.
            Return Math.Min(System.Math.Round(Bd_WaardePand), Bd_MaxKostenOversluitenVerruimdeNorm)
        End Get
    End Property

    ''' <summary>
    ''' The value limit with NHG: for a purchase Bd_MaxHypotheekPand, otherwise the refinancing
    ''' limit, both on Bd_WaardePand and so capped at the NHG cost limit.
    ''' </summary>
    Public Function GetMaxHypotheekMarktwaardeNHG() As Double Implements INhg.GetMaxHypotheekMarktwaardeNHG
        If _In_Aankoop Then Return Bd_MaxHypotheekPand(_Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw, Bd_WaardePand)
        Return Bd_MaxHypotheekPandOversluiten(Bd_WaardePand)
    End Function

    ''' <summary>
    ''' The value limit without NHG: the market value at the maximum collateral percentage (the EBV
    ''' one when the case has EBV), with no cost cap. Example: 300000 at 100% gives 300000.
    ''' </summary>
    Public Function GetMaxHypotheekMarktwaarde() As Double Implements INhg.GetMaxHypotheekMarktwaarde
        Return Math.Round(Bd_Marktwaarde * IIf(In_HasEbv(), _Tarieven.Ghf.Pc_MaxOnderpandEBV, _Tarieven.Ghf.Pc_MaxOnderpand) / 100)
    End Function

    ''' <summary>
    ''' The value limit of the lender's own collateral norm (Tbl_Mij_GhfNormOnderpand): Pc_Norm of
    ''' the execution value or of the market value, Pc_NormAlternatief where the norm depends on a
    ''' Randstad postcode, a self-employed applicant or a purchase that the case has. Without a norm,
    ''' or with a norm that follows NHG, the market-value limit without NHG applies.
    ''' </summary>
    Public Function GetMaxHypotheekOnderpandGhf() As Double Implements INhg.GetMaxHypotheekOnderpandGhf
        ' The norm comes back as a nullable structure for the current lender and arrangement.
        ' Nothing means no lender-specific norm exists.
        Dim norm As TariefLibrary.Cyrilia.TariefLibrary.Tarieven.OnderpandNormStructure? = _Tarieven.GetOnderpandNorm(_Cd_Geldgever, _Cd_Arrangement)
        If Not norm.HasValue OrElse norm.Value.In_NhgVolgend Then Return GetMaxHypotheekMarktwaarde()

        ' Base is the execution value after works when it is nonzero, else before. Example:
        ' _Bd_ExecutieNa 0 and _Bd_Executie 200000 gives 200000.
        Dim lc_Bd_Waarde As Double = IIf(_Bd_ExecutieNa <> 0, _Bd_ExecutieNa, _Bd_Executie)
        Dim lc_In_Alternatief As Boolean = False
        ' Both market-value norm types switch the base to Bd_Marktwaarde. Only the three
        ' execution-value types can set the alternative flag; any other type keeps Pc_Norm on the
        ' execution value.
        Select Case norm.Value.Cd_Norm
            Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_OnderpandNormType.E_onMarktwaarde, TariefLibrary.Cyrilia.TariefLibrary.ENUM_OnderpandNormType.E_onMarktwaardeobvOnderpand
                lc_Bd_Waarde = Bd_Marktwaarde
            Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_OnderpandNormType.E_onExecutiewaardeObvPostcode
                lc_In_Alternatief = _In_PostcodeInRandstad
            Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_OnderpandNormType.E_onExecutiewaardeObvAankoop
                lc_In_Alternatief = _In_Aankoop
            Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_OnderpandNormType.E_onExecutiewaardeObvOndernemer
                ' With no applicants the loop does not run and the flag stays False. Or evaluates
                ' both income checks for each applicant.
                For anv As Integer = 1 To _An_Aanvragers
                    lc_In_Alternatief = lc_In_Alternatief Or _In_Inkomensvorm(anv, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWinstUitOnderneming, 0) Or _In_Inkomensvorm(anv, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, 0)
                Next
        End Select

        ' Example: base 200000 with Pc_Norm 90 gives 180000, rounded as above.
        Return Math.Round(lc_Bd_Waarde * IIf(lc_In_Alternatief, norm.Value.Pc_NormAlternatief, norm.Value.Pc_Norm) / 100)
    End Function

    Public ReadOnly Property Bd_Marktwaarde As Double Implements INhg.Bd_Marktwaarde
        Get
            ' The cached value is rebuilt when it is 0 or when _In_Marktwaarde is set, so a result
            ' of 0 is recomputed on every read.
            If _Bd_Marktwaarde = 0 Or _In_Marktwaarde Then _Bd_Marktwaarde = CalcBd_Marktwaarde()
            Return _Bd_Marktwaarde
        End Get
    End Property
    Public ReadOnly Property In_OpslagWoonquote As Single Implements INhg.In_OpslagWoonquote
        Get
            Return _In_OpslagWoonquote
        End Get
    End Property
    Public Function In_HasEbv() As Boolean Implements INhg.In_HasEbv
        ' Without EBV extra work and without an energy budget there is no EBV, whatever the tariff
        ' info says.
        If _Bd_MeerwerkEBV = 0 And _Bd_EnergieBespaarBudget = 0 Then Return False
        ' Refinancing with lender code "VE" never counts as EBV.
        If _Cd_Geldgever = "VE" And _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten Then Return False
        Return _GhfToetsInfo.In_EBV
    End Function

    Public Function In_HasEbb() As Boolean Implements INhg.In_HasEbb
        If _Bd_EnergieBespaarBudget = 0 Then Return False
        Return _GhfToetsInfo.In_EBB
    End Function

    Private Function Fetch_Bd_Inkomen(ByVal anv_Id As Integer, ByVal mnd As Integer, Optional ByRef in_Overruled As Boolean = False) As Double

        Dim lc_Bd_Inkomen As Double = 0
        ' Year that month mnd falls in, rounded up: mnd 12 gives 1, mnd 13 gives Fix(1.08) = 1
        ' plus 1 = 2.
        Dim lc_In_Jaar As Byte = Fix(mnd / 12)
        If mnd Mod 12 > 0 Then lc_In_Jaar += 1

        ' GHF income is used unless the income is overruled. On that path in_Overruled keeps
        ' whatever value the caller passed in.
        If _In_Ghf And Not _In_OverruleInkomen Then
            'inkomen uit GHF koppeling nemen
            lc_Bd_Inkomen = _Bd_InkomenGhf(anv_Id, mnd)
        Else
            lc_Bd_Inkomen = _Bd_Inkomen(anv_Id, mnd)
            in_Overruled = _In_OverruleInkomen
        End If

        'verplichtingen aftrekken
        If Not _In_Ghf And Not _Tarieven.Nhg.In_AlimentatieAchteraf And Not _In_OverrulePensioen And Not _In_OverruleInkomen Then
            ' Obligations come off here only for non-GHF cases with no alimony-afterwards tariff
            ' and no pension or income override.
            lc_Bd_Inkomen -= _Bd_MaandlastVerplichtingen(anv_Id, mnd)
        End If

        ' The earlier block is skipped whenever the income override is set, so obligations come
        ' off once either way.
        If in_Overruled Then
            lc_Bd_Inkomen -= _Bd_MaandlastVerplichtingen(anv_Id, mnd)
            If _In_Ghf Then 'Controle uitsluitend GHF
                ' Lenders "BB" and "RE" only count free assets of 100000 or more; all other
                ' lenders count them at any amount.
                If (_Cd_Geldgever <> "BB" And _Cd_Geldgever <> "RE") Or _Bd_VrijVermogen(anv_Id) >= 100000 Then
                    ' Monthly yield is the assets times the lower of the GHF percentage and the
                    ' test rate, divided by 1200. Example: 120000 at min(4, 5) gives 400.
                    lc_Bd_Inkomen += _Bd_VrijVermogen(anv_Id) * (Math.Min(_GhfToetsInfo.Pc_VermogenMeetellen, _Pc_Toetsrente) / 1200) 'vermogen meetellen bij inkomen
                End If
            End If
        End If

        Return lc_Bd_Inkomen

    End Function

    ''' <summary>
    ''' New build: price, extra work, ground-lease buy-off and interest loss, as Bd_WaardeBepaling.
    ''' Otherwise the valuation after the works, or the valuation before them when that is 0.
    ''' </summary>
    Public Function CalcBd_Marktwaarde() As Double Implements INhg.CalcBd_Marktwaarde
        If _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw Then Return Bd_WaardeBepaling
        Return IIf(_Bd_VovNa = 0, _Bd_Vov, _Bd_VovNa)
    End Function

    ''' <summary>
    ''' Market value with the EBV share of the value increase removed, scaled by how much of the
    ''' renovation went to other work.
    ''' </summary>
    Private Function CalcBd_MarktwaardeZonderEbv() As Double
        Dim lc_Bd_Meerwaarde As Double
        Dim lc_Pc_Meerwaarde As Single
        Dim lc_Bd_Marktwaarde As Double

        ' When any input is 0, there is no uplift to split. New build then subtracts the EBV extra
        ' work, floored at 0.
        If _Bd_Vov = 0 _
         Or _Bd_VovNa = 0 _
         Or _Bd_Verbouw = 0 _
         Or _Bd_MeerwerkEBV + IIf(In_HasEbb(), _Bd_EnergieBespaarBudget, 0) = 0 Then

            ' Assigning to the function name sets the result that Exit Function returns.
            CalcBd_MarktwaardeZonderEbv = Bd_Marktwaarde

            If _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw Then
                CalcBd_MarktwaardeZonderEbv = Math.Max(CalcBd_MarktwaardeZonderEbv - _Bd_MeerwerkEBV, 0)
            End If

            Exit Function
        End If

        lc_Bd_Meerwaarde = _Bd_VovNa - _Bd_Vov

        lc_Pc_Meerwaarde = 0
        If (_Bd_Verbouw - _Bd_EnergieBespaarBudget) > 0 Then
            ' The numerator always subtracts the energy budget, even though the check above counts
            ' it only when In_HasEbb holds. Example: Vov 200000, VovNa 240000, Verbouw 50000, EBV
            ' 10000, budget 0 gives 0.8, so 200000 + 32000 = 232000.
            lc_Pc_Meerwaarde = (_Bd_Verbouw - _Bd_MeerwerkEBV - _Bd_EnergieBespaarBudget) / (_Bd_Verbouw - _Bd_EnergieBespaarBudget)
        Else
            ' A renovation no larger than the budget keeps the whole uplift.
            lc_Pc_Meerwaarde = 1
        End If

        ' A fall in value counts as no uplift, so the result never drops below _Bd_Vov.
        lc_Bd_Marktwaarde = Math.Max(lc_Bd_Meerwaarde, 0) * lc_Pc_Meerwaarde
        CalcBd_MarktwaardeZonderEbv = _Bd_Vov + lc_Bd_Marktwaarde


    End Function

    Public ReadOnly Property Bd_WaardePand As Double Implements INhg.Bd_WaardePand
        Get
            ' No caching: every read rebuilds the value with the purchase price capped at the
            ' valuation.
            Return Calc_WaardePand()  'Nodig voor berekeningen met (ingevulde) Waarde waaarin meerwerk, EBB en Meerwerk is verwerkt. 
        End Get
    End Property

    Public ReadOnly Property Bd_MaximaleHypotheekWerkelijkeMaandlast As Double Implements INhg.Bd_MaximaleHypotheekWerkelijkeMaandlast
        Get
            ' A stored 0 counts as not yet computed, so a result of 0 is recalculated on each
            ' read.
            If _Bd_MaximaleHypotheekWerkelijkeMaandlast = 0 Then
                _Bd_MaximaleHypotheekWerkelijkeMaandlast = Calc_MaximaleHypotheekWerkelijkeMaandlast()
            End If
            Return _Bd_MaximaleHypotheekWerkelijkeMaandlast
        End Get
    End Property
    Private Function Calc_WaardePand(Optional ByVal In_MinOfKoopsomMarktwaarde As Object = True) As Double


        Dim lc_Bd_AfsluitkostenHypotheek As Double
        Dim lc_Bd_WaardeVerbeterd As Double
        Dim lc_Bd_Koopsom As Double
        Dim lc_Bd_Overwaarde As Double

        ' Without a _PandElement, and for any financing type not listed below, the result stays 0.
        If _PandElement Is Nothing Then
        Else
            ' Total closing costs, used only by the refinancing-type cases that sum debts and
            ' costs.
            lc_Bd_AfsluitkostenHypotheek = _
              Math.Round(_Bd_AfsluitProvisie) + _
              _Bd_Adviseringskosten + _
              _Bd_Advieskosten + _
                _Bd_AdvieskostenOverig + _
                _Bd_ProvisieStarterslening + _
                _Bd_AfsluitkostenObk + _
                _Bd_Dossiervergoeding + _
                _Bd_Garantie + _
                _Bd_Hypotheekakte + _
                _Bd_ArbeidskostenNotaris + _
                _Bd_Bereidstellingsprovisie + _
                _Bd_Royementskosten

            ' With costs on the buyer or for new build the price is taken as is. Otherwise it is
            ' scaled by SNGPCVON.
            If _In_KostenKoper Or _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw Then
                lc_Bd_Koopsom = _Bd_Koopsom
            Else
                lc_Bd_Koopsom = _Bd_Koopsom * SNGPCVON
            End If

            ' Capped at the valuation unless this is a purchase called with False. Example: price
            ' 310000 and Vov 300000 gives 300000.
            lc_Bd_Overwaarde = IIf(In_MinOfKoopsomMarktwaarde Or Not _In_Aankoop, Math.Min(lc_Bd_Koopsom, _Bd_Vov), lc_Bd_Koopsom)

            Select Case _Cd_Financiering
                Case ENUM_TypeFinanciering.E_tfAankoopNieuwbouw
                    lc_Bd_WaardeVerbeterd = lc_Bd_Koopsom + _Bd_Meerwerk + _Bd_AfkoopErfpacht + _Bd_BouwrenteVoorAankoop + _Bd_Renteverlies
                Case ENUM_TypeFinanciering.E_tfAankoop
                    lc_Bd_WaardeVerbeterd = lc_Bd_Overwaarde + _Bd_AfkoopErfpacht + _Bd_Verbouw
                Case ENUM_TypeFinanciering.E_tfVerbouw
                    Dim Bd_Vereffening As Double

                    Bd_Vereffening = _Bd_EersteHypRest + lc_Bd_Koopsom + _Bd_Verbouw + _Bd_AfkoopErfpacht + _Bd_Boeterente + _Bd_Taxatiekosten + lc_Bd_AfsluitkostenHypotheek + _Bd_VergoedingPartner + _Bd_OverigeKosten + _Bd_InTeLossenKredieten + _Bd_Transportakte + _Bd_Overdrachtsbelasting
                    ' Renovation never goes below the existing NHG amount.
                    lc_Bd_WaardeVerbeterd = Math.Max(Bd_Vereffening, _Bd_BestaandNHG)

                Case ENUM_TypeFinanciering.E_tfHypotheekbedragAanwenden
                    lc_Bd_WaardeVerbeterd = _Bd_EersteHypRest + lc_Bd_Koopsom + _Bd_Verbouw + _Bd_AfkoopErfpacht + _Bd_Boeterente + _Bd_Taxatiekosten + lc_Bd_AfsluitkostenHypotheek + _Bd_VergoedingPartner + _Bd_OverigeKosten + _Bd_InTeLossenKredieten + _Bd_Transportakte + _Bd_Overdrachtsbelasting
                Case ENUM_TypeFinanciering.E_tInvestering
                    lc_Bd_WaardeVerbeterd = _Bd_EersteHypRest + _Bd_Verbouw + _Bd_AfkoopErfpacht + _Bd_Boeterente + _Bd_Taxatiekosten + lc_Bd_AfsluitkostenHypotheek + _Bd_VergoedingPartner + _Bd_OverigeKosten + _Bd_InTeLossenKredieten + _Bd_Transportakte + _Bd_Overdrachtsbelasting
                Case ENUM_TypeFinanciering.E_tfOntbrekendVermogen, ENUM_TypeFinanciering.E_tfOverwaarde, ENUM_TypeFinanciering.E_tfOversluitenCondities, ENUM_TypeFinanciering.E_tfOverwaardeNieuw
                    ' These types count only _Bd_InTeLossenKredietenBox1 rather than all credits
                    ' to repay.
                    lc_Bd_WaardeVerbeterd = _Bd_EersteHypRest + lc_Bd_Koopsom + _Bd_Verbouw + _Bd_AfkoopErfpacht + _Bd_Boeterente + _Bd_Taxatiekosten + lc_Bd_AfsluitkostenHypotheek + _Bd_VergoedingPartner + _Bd_OverigeKosten + _Bd_Transportakte + _Bd_InTeLossenKredietenBox1 + _Bd_Overdrachtsbelasting
                Case ENUM_TypeFinanciering.E_tfOversluiten
                    lc_Bd_WaardeVerbeterd = lc_Bd_Overwaarde

            End Select
        End If

        Return lc_Bd_WaardeVerbeterd

    End Function

    ''' <summary>
    ''' The setter does not reload _GhfToetsInfo. Set the lender before Cd_Arrangement, or the EBV
    ''' and EBB checks read the previous lender's info.
    ''' </summary>
    Public Property Cd_Geldgever As String Implements INhg.Cd_Geldgever

        Get
            Return _Cd_Geldgever
        End Get
        Set(value As String)
            _Cd_Geldgever = value
        End Set
    End Property

    Public Property Cd_Arrangement As Integer Implements INhg.Cd_Arrangement
        Get
            Return _Cd_Arrangement
        End Get
        Set(value As Integer)
            _Cd_Arrangement = value
            ' Reloads the test info for the current lender and arrangement, then recalculates the
            ' average business result with it.
            _GhfToetsInfo = _Tarieven.GetGhfToetsInfo(_Cd_Geldgever, _Cd_Arrangement)
            ReCalc_GemiddeldResultaatOnderneming()
        End Set
    End Property

    ''' <summary>
    ''' Types not listed, such as refinancing or investment, fall through and return 0.
    ''' </summary>
    Private ReadOnly Property Bd_WaardeBepaling As Double
        Get

            Select Case _Cd_Financiering
                Case ENUM_TypeFinanciering.E_tfAankoop
                    Return _Bd_Vov + _Bd_Verbouw

                Case ENUM_TypeFinanciering.E_tfVerbouw, _
                     ENUM_TypeFinanciering.E_tfHypotheekbedragAanwenden, _
                     ENUM_TypeFinanciering.E_tfOverwaardeNieuw, _
                     ENUM_TypeFinanciering.E_tfOverwaarde, _
                     ENUM_TypeFinanciering.E_tfOversluitenCondities, _
                     ENUM_TypeFinanciering.E_tfOntbrekendVermogen
                    Return _Bd_Vov + _Bd_Verbouw

                Case ENUM_TypeFinanciering.E_tfAankoopNieuwbouw
                    Return _Bd_Koopsom + _Bd_Meerwerk + _Bd_AfkoopErfpacht + _Bd_Renteverlies

            End Select
        End Get
    End Property


#End Region

    Private Sub ThrowOngeldigeAdviesXml(ByVal om_Melding As String)
        ' Wraps the message in a plain Exception, so callers can only catch it by message, not by
        ' type.
        Throw New Exception(om_Melding)
    End Sub

End Class
