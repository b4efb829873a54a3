''' <summary>
''' Declares the contract for an object that hands out fixed parameters and derived amounts: plain
''' read-only values, read-only properties that take arguments and compute or look up a result, and
''' a few functions and sub-objects (Ghf, Nhg, Jaarruimte) that group further values. The Guid
''' attribute fixes the interface identifier that COM clients see, so changing it would break
''' clients registered against the old identifier. State enters only through the write-only
''' connection string, ReadFromDatabase, and the Jr_Norm and Mnd_Norm setters. HasNormjaar,
''' HasNormmaand and GetNormjaar let callers inspect that selection.
''' </summary>
<System.Runtime.InteropServices.Guid("E5A472F5-0CBF-3632-8C57-F479176267F6")> _
Public Interface ITarieven

  ''' <summary>
  ''' Write-only, so through this interface the value can be assigned but never read back.
  ''' ReadFromDatabase takes no parameters, which makes this setter the only means this contract
  ''' offers for giving it a connection string.
  ''' </summary>
  WriteOnly Property Om_ConnectionString As String

  ''' <summary>
  ''' Percentages here are typed Single while most amounts are Double. Callers that combine them get
  ''' Double results, but the percentage itself only has single precision.
  ''' </summary>
  ReadOnly Property Pc_Wia As Single

  ReadOnly Property Bd_Anw As Double
  ReadOnly Property Bd_Anw_Wezen As Double
  ReadOnly Property Dt_LevensloopPeildatum As Date

  ReadOnly Property Pc_StaatsRente As Single
  ReadOnly Property Bd_ModaalInkomen As Double
  ReadOnly Property Bd_JRU_Franchise As Double
  ReadOnly Property Bd_JRU_MaxPremiegrondslag As Double
  ReadOnly Property Pc_MaxLevensloop As Single

  ReadOnly Property Lft_LevensloopUitzonderingVan As Integer
  ReadOnly Property Lft_LevensloopUitzonderingTot As Integer

  ''' <summary>
  ''' A read-only property with parameters is called like a function in VB, for example
  ''' t.Bd_MeewerkAftrek(uren, winst). Each call passes its own inputs, so no state is kept between
  ''' lookups.
  ''' </summary>
  ReadOnly Property Bd_ZelfstandigenAftrekInJaar(jr As Integer) As Double
  ReadOnly Property Bd_MeewerkAftrek(an_Uren As Integer, bd_Winst As Double) As Double
  ReadOnly Property Bd_ForDotatie(bd_Winst As Double) As Double
  ''' <summary>
  ''' Keyed by a portfolio name String rather than a numeric code. The result depends on the exact
  ''' text the caller passes in, including any differences in spelling or case.
  ''' </summary>
  ReadOnly Property Pc_GemRendement(om_Naam_Portefeuille As String) As Double
  ReadOnly Property Pc_StandaardDeviatie(om_Naam_Portefeuille As String) As Double

  ReadOnly Property Bd_AOW_Franchise_Gehuwd As Double
  ReadOnly Property Bd_AOW_Franchise_Ongehuwd As Double

  ReadOnly Property Om_Versie As String
  ReadOnly Property Jr_Fiscaal As Integer
  ReadOnly Property Bd_MaxDagInkomen As Double
  ReadOnly Property An_SvwDagen As Integer
  ReadOnly Property Bd_AOW_Gehuwd As Double
  ReadOnly Property Bd_AOW_Ongehuwd As Double
  ReadOnly Property Bd_AOW_OngehuwdKind As Double
  ReadOnly Property Bd_AOW_GehuwdVakantieToeslag As Double
  ReadOnly Property Bd_AOW_OngehuwdVakantieToeslag As Double
  ReadOnly Property Bd_AOW_OngehuwdKindVakantieToeslag As Double
  ReadOnly Property Pc_AOW_Toeslag As Single
  ReadOnly Property Dt_AOWToeslag As Date
  ReadOnly Property Bd_AOW_KortingGrens As Double
  ReadOnly Property Bd_MinimumLoon As Double
  ''' <summary>
  ''' Unlike the Double amounts around it, both WW members return Single. Assigning the result to a
  ''' Double widens it without error but keeps only single precision.
  ''' </summary>
  ReadOnly Property Bd_WW_PremieWerkgever(bd_Inkomen As Double) As Single
  ReadOnly Property Bd_WW_PremieWerknemer(bd_Inkomen As Double) As Single
  ''' <summary>
  ''' The Boolean flag splits each of these calculations into two cases for the same income. Callers
  ''' must supply both arguments; neither is optional.
  ''' </summary>
  ReadOnly Property Bd_ZFW_Werkgever(bd_Inkomen As Double, in_65Jaar As Boolean) As Double
  ReadOnly Property Bd_ZFW_Werknemer(bd_Inkomen As Double, in_65Jaar As Boolean) As Double
  ReadOnly Property Bd_Overhevelingstoeslag(bd_Inkomen As Double) As Double
  ReadOnly Property Bd_Arbeidskosten(bd_Inkomen As Double, in_InkomenUitArbeid As Boolean) As Double
  ReadOnly Property Bd_OuderenAftrek(bd_Inkomen As Double, in_65Jaar As Boolean) As Double
  ''' <summary>
  ''' The signature continues on the next line with a third argument, so this member needs income
  ''' plus two separate flags.
  ''' </summary>
  ReadOnly Property Bd_AanvOuderenAftrek(bd_Inkomen As Double, in_65Jaar As Boolean, _
                                         in_Alleenstaand As Boolean) As Double

  ReadOnly Property Bd_MaxAftrek_Consumtief As Double
  ReadOnly Property Bd_MaxAftrek_Lijfrente As Double
  ReadOnly Property Bd_MaxPremieSpaar As Double
  ReadOnly Property Bd_MaxSpaarloon As Double
  ReadOnly Property Bd_VermogensBelasting(bd_Vermogen As Double, in_Gehuwd As Boolean) As Double
  ReadOnly Property An_Tariefgroep As Integer
  ''' <summary>
  ''' Takes the group code as an Integer, like Om_Tariefgroep below. The two can therefore be called
  ''' with the same code to get an amount and its matching text.
  ''' </summary>
  ReadOnly Property Bd_Tariefgroep(cd_Tariefgroep As Integer, bd_Inkomen As Double) As Double
  ReadOnly Property Om_Tariefgroep(cd_Tariefgroep As Integer) As String
  ''' <summary>
  ''' The bracket index is a Byte, so only 0 to 255 can be passed. Converting a larger Integer to
  ''' Byte raises OverflowException before the call is made.
  ''' </summary>
  ReadOnly Property Bd_BelastingSchijf(schijf As Byte, bd_BelastbareSom As Double) As Double
  ReadOnly Property Pc_BelastingSchijf(schijf As Byte, in_InkomenUitArbeid As Boolean) As Single
  ''' <summary>
  ''' Bd_Belasting and Pc_HoogsteBelastingSchijf take the same two inputs as the per-bracket
  ''' members, so a caller can get a total and a marginal percentage from one pair of values.
  ''' </summary>
  ReadOnly Property Bd_Belasting(bd_BelastbareSom As Double, in_InkomenUitArbeid As Boolean) As Double
  ReadOnly Property Pc_HoogsteBelastingSchijf(bd_BelastbareSom As Double, in_InkomenUitArbeid As Boolean) As Single
  ReadOnly Property Bd_Huurwaarde(bd_Woz As Double) As Double
  ''' <summary>
  ''' The distance is a Byte. A value above 255 cannot be passed, and converting it from a wider
  ''' integer throws OverflowException.
  ''' </summary>
  ReadOnly Property Bd_Reiskosten(in_OvVerkl As Boolean, an_Km As Byte) As Double
  ''' <summary>
  ''' The count returns Integer, but the two table accessors below take a Byte index. A loop up to
  ''' this value must therefore convert each index to Byte, and that conversion overflows above 255.
  ''' </summary>
  ReadOnly Property An_ReiskostenTabel As Integer
  ReadOnly Property Bd_ReiskostenTabel(index As Byte) As Double
  ReadOnly Property Om_ReiskostenTabel(index As Byte) As String
  ReadOnly Property Bd_OuderenToeslag(in_FiscPartners As Boolean, bd_InkomenAanvrager As Double, bd_InkomenPartner As Double, bd_RendementsGrondslag As Double) As Double
  ''' <summary>
  ''' From here on, members are keyed by an Integer cd_Fonds. Each returns one attribute of that
  ''' entry, so reading several attributes means one call per attribute with the same key.
  ''' </summary>
  ReadOnly Property In_Bonusfonds(cd_Fonds As Integer) As Boolean
  ReadOnly Property Om_Id(cd_Fonds As Integer) As String
  ReadOnly Property Cd_Categorie(cd_Fonds As Integer) As Integer
  ReadOnly Property Om_FondsCode(cd_Fonds As Integer) As String
  ReadOnly Property Cd_Maatschappij(cd_Fonds As Integer) As String
  ReadOnly Property Cd_Hypotheekvorm(cd_Fonds As Integer) As Integer
  ReadOnly Property Om_Fonds(cd_Fonds As Integer) As String
  ReadOnly Property Cd_HDN_CodeFondsMij(cd_Fonds As Integer) As String
  ReadOnly Property Cd_HDN_LX_CodeFondsMij(cd_Fonds As Integer) As String
  ReadOnly Property Pc_VoorbeeldRendement(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_HistAfslagRendement(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_HistorischRendement(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_Aankoopkosten(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_Verkoopkosten(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_Beheerskosten(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeheerskostenMij(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeheerskostenBeheerder(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeheerskostenGarantie(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeleggingDeposito(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_ValutaRisicoDeposito(cd_Fonds As Integer) As Single
  ReadOnly Property Jr_EigenHistorie(cd_Fonds As Integer) As Integer
  ''' <summary>
  ''' The ByCode members take a String code instead of the Integer key. Callers holding only a code
  ''' can query these without first converting it to the Integer key with GetFondsNrByCode.
  ''' </summary>
  ReadOnly Property Jr_EigenHistorieByCode(om_FondsCode As String) As Integer
  ''' <summary>
  ''' Returns Single, while Cd_Categorie for the Integer key returns Integer. Callers comparing the
  ''' two results should convert one of them to the other's type.
  ''' </summary>
  ReadOnly Property Cd_CategorieByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_BeleggingDepositoByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_ValutaRisicoDepositoByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_BeleggingObligatie(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_ValutaRisicoObligatie(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeleggingObligatieByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_ValutaRisicoObligatieByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_BeleggingVastgoed(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_ValutaRisicoVastgoed(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeleggingVastgoedByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_ValutaRisicoVastgoedByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_BeleggingMix(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_ValutaRisicoMix(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeleggingAandelen(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_ValutaRisicoAandelen(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeleggingAandelenByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_ValutaRisicoAandelenByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_BeleggingEmerging(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_ValutaRisicoEmerging(cd_Fonds As Integer) As Single
  ReadOnly Property Pc_BeleggingEmergingByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_ValutaRisicoEmergingByCode(om_FondsCode As String) As Single
  ReadOnly Property Pc_InlegDefault(cd_Fonds As Integer) As Single

  ''' <summary>
  ''' The cost members below each take a single amount, plus a Boolean where two cases apply, and
  ''' return a Double.
  ''' </summary>
  ReadOnly Property Bd_Courtage(bd_Koopsom As Double) As Double
  ReadOnly Property Bd_Taxatie(bd_Vov As Double) As Double
  ReadOnly Property Bd_Transportakte(bd_Koopsom As Double, in_GeheelPerceel As Boolean) As Double
  ReadOnly Property Bd_Hypotheekakte(bd_Hypotheek As Double, in_MetTransportakte As Boolean) As Double
  ''' <summary>
  ''' Takes two dates and a count. The result depends on both dates, not only on the count of
  ''' children.
  ''' </summary>
  ReadOnly Property Bd_Kinderbijslag(dt_Geboorte As Date, dt_Bereken As Date, an_Kinderen As Integer) As Double

  ReadOnly Property Bd_Basiskorting As Double
  ReadOnly Property Bd_BasisKortingNa65 As Double
  ReadOnly Property Bd_Arbeidskorting As Double
  ReadOnly Property Bd_Arbeidskorting57_59 As Double
  ReadOnly Property Bd_Arbeidskorting60_61 As Double
  ReadOnly Property Bd_Arbeidskorting62_64 As Double
  ReadOnly Property Bd_ArbeidskortingNa65 As Double

  ReadOnly Property Pc_ArbeidsKortingLaag As Single
  ReadOnly Property Pc_ArbeidsKortingHoog As Single
  ReadOnly Property Pc_ArbeidsKortingHoog57_59 As Single
  ReadOnly Property Pc_ArbeidsKortingHoog60_61 As Single
  ReadOnly Property Pc_ArbeidsKortingHoog62_64 As Single
  ReadOnly Property Bd_MaxArbeidsKortingLaag As Double
  ReadOnly Property Bd_ArbeidskortingGrens As Double
  ReadOnly Property Pc_ArbeidskortingGrens As Single
  ReadOnly Property Bd_ArbeidskortingMaxMindering As Double

  ReadOnly Property Bd_MinInkomen As Double
  ReadOnly Property Bd_KindBudgetGrens As Double
  ReadOnly Property Pc_KindBudgetGrens As Single
  ReadOnly Property Bd_KindBudget1Kind As Double
  ReadOnly Property Bd_KindBudget2Kind As Double
  ReadOnly Property Bd_KindBudget3Kind As Double
  ReadOnly Property Bd_KindBudget4Kind As Double
  ReadOnly Property Bd_KindBudget5Kind As Double
  ReadOnly Property Bd_KindBudget6Kind As Double
  ReadOnly Property Bd_KindBudget1215 As Double
  ReadOnly Property Bd_KindBudget1617 As Double
  ReadOnly Property Bd_KinderKorting As Double
  ReadOnly Property Bd_KinderKortingNa65 As Double

  ReadOnly Property Bd_MaxInkomenKinderKorting As Double
  ReadOnly Property Bd_CombinatieKorting As Double
  ReadOnly Property Bd_CombinatieKortingNa65 As Double
  ReadOnly Property Bd_MinInkomenCombinatieKorting As Double
  ReadOnly Property Bd_AanvCombinatieKorting As Double
  ReadOnly Property Bd_AanvCombinatieKortingNa65 As Double
  ReadOnly Property Bd_OuderKorting As Double
  ReadOnly Property Bd_OuderKortingNa65 As Double
  ReadOnly Property Bd_AanvOuderKorting As Double
  ReadOnly Property Bd_AanvOuderKortingNa65 As Double
  ReadOnly Property Pc_AanvOuderKorting As Double
  ReadOnly Property Bd_OuderenKorting As Double
  ReadOnly Property Bd_MaxInkomenOuderenKorting As Double
  ReadOnly Property Pc_AfbouwOuderenKorting As Single

  ReadOnly Property Pc_MaxKinderKorting As Single
  ReadOnly Property Pc_MaxKinderKortingNa65 As Single
  ReadOnly Property Bd_LaagInkomenKinderKorting As Double

  ReadOnly Property Bd_AlleenstaandeOuderenKorting As Double
  ''' <summary>
  ''' Takes the age in whole years as an Integer, next to the income.
  ''' </summary>
  ReadOnly Property Bd_Doorwerkbonuskorting(bd_Inkomen As Double, an_LeeftijdInJaren As Integer) As Double

  ReadOnly Property Bd_VrijstellingKapitaalBox1 As Double
  ReadOnly Property Bd_VrijstellingKapitaal_15jaar As Double
  ReadOnly Property Bd_Drempel As Double
  ReadOnly Property Bd_AlgemeneVermogensvrijeVoet As Double
  ReadOnly Property Bd_KinderToeslag As Double
  ReadOnly Property Bd_MaxGrondslag As Double
  ReadOnly Property Bd_VrijstellingKapitaalBox3 As Double
  ReadOnly Property Pc_ForfaitairRendement As Single
  ReadOnly Property Pc_Belastingheffing As Single
  ReadOnly Property Bd_SchenkingsVrijstelling As Double

  ReadOnly Property Bd_Kosten_Fortuin As Double
  ReadOnly Property Bd_Kosten_Fortuin_Personeel As Double
  ReadOnly Property Bd_Min_HLV_Maand As Double
  ReadOnly Property Bd_Max_HLV_Maand As Double
  ReadOnly Property Bd_Kosten_Overbrugging As Double
  ReadOnly Property Bd_Max_Provisie As Double
  ReadOnly Property Bd_Min_Verzekerd_Bedrag As Double
  ReadOnly Property Bd_Kosten_ExtraRuimte_Laag As Double
  ReadOnly Property Bd_Kosten_ExtraRuimte_Hoog As Double
  ReadOnly Property Bd_Min_Limiet_ExtraRuimte As Double
  ReadOnly Property Bd_Omslagpunt_ExtraRuimte As Double
  ReadOnly Property Bd_Max_Premie_GemengdeVerzekering As Double
  ReadOnly Property Bd_Min_Doelvermogen_PVP As Double
  ReadOnly Property Bd_Min_Poliskosten As Double
  ReadOnly Property Bd_Max_Poliskosten As Double
  ReadOnly Property Bd_Poliskosten_Spaar1Leven As Double
  ReadOnly Property Bd_Poliskosten_Spaar2Leven As Double
  ReadOnly Property Bd_Max_VoorlopigeUitkering As Double

  ReadOnly Property Bd_Max_VoorlopigeDekking As Double
  ReadOnly Property Bd_Max_VoorlopigOverlijdensRisico As Double

  ReadOnly Property Bd_Min_Artsenkeuring As Double
  ReadOnly Property Bd_Max_Artsenkeuring As Double
  ReadOnly Property Bd_Min_Internistenkeuring As Double
  ReadOnly Property Bd_Max_Internistenkeuring As Double
  ReadOnly Property Bd_Min_InternistenUitgebreid As Double
  ReadOnly Property Bd_Aidskeuring As Double

  ReadOnly Property Bd_VerzekerdBedragOpstal As Double
  ReadOnly Property Bd_Min_EigenRisico As Double
  ReadOnly Property Bd_Max_EigenRisico As Double
  ''' <summary>
  ''' Despite the amount-style name, this member returns String, so callers must parse the text if
  ''' they need a number.
  ''' </summary>
  ReadOnly Property Bd_EenheidDekking As String
  ReadOnly Property Bd_LaagPremie_Hout As Double
  ReadOnly Property Bd_LaagPremie_Beton As Double
  ReadOnly Property Bd_LaagPremie_Nieuwbouw As Double
  ReadOnly Property Bd_HoogPremie_Hout As Double
  ReadOnly Property Bd_HoogPremie_Beton As Double
  ReadOnly Property Bd_HoogPremie_Nieuwbouw As Double
  ReadOnly Property Bd_Max_MeeFinancieren_HLV As Double
  ReadOnly Property Bd_Min_PremiePVP As Double
  ReadOnly Property Bd_PremieOpslagPVP As Double
  ''' <summary>
  ''' Returns Integer like the other codes, not an amount.
  ''' </summary>
  ReadOnly Property Cd_Valuta As Integer
  ReadOnly Property Pc_KinderToeslag_Box1 As Single
  ''' <summary>
  ''' Typed Single, while the neighbouring amounts are Double.
  ''' </summary>
  ReadOnly Property Bd_KinderToeslag_Box1 As Single
  ReadOnly Property Bd_KoopsubsidieMaxVermogen As Double
  ReadOnly Property Bd_KoopsubsidieMaxKoopsom As Double
  ReadOnly Property Bd_KoopsubsidieMaxHypotheek As Double
  ReadOnly Property Pc_Fisc65Boven As Single
  ReadOnly Property Pc_Fisc65Onder As Single
  ReadOnly Property Pc_FiscBoven As Single
  ReadOnly Property Pc_FiscOnder As Single
  ReadOnly Property Bd_FiscEffectGrens As Double
  ReadOnly Property Pc_WGA_2Mnd As Single
  ReadOnly Property Pc_WGA_Na2Mnd As Single
  ReadOnly Property Pc_ProvisieStarterslening As Single
  ReadOnly Property Pc_MkbWinstvrijstelling As Single
  ReadOnly Property Pc_Overdrachtsbelasting As Single
  ReadOnly Property Pc_OverdrachtsbelastingStarters As Single
  ReadOnly Property Pc_OverdrachtsbelastingBeleggers As Single

  ''' <summary>
  ''' GetFondsId and GetFondsHDNCode take String codes for both arguments, and GetFondsHDNCode adds
  ''' a third String. Lookups go through text here rather than through the Integer key.
  ''' </summary>
  Function GetFondsId(cd_Mij As String, cd As String) As Integer
  Function GetFondsHDNCode(cd_Mij As String, cd As String, om As String) As String

  ''' <summary>
  ''' Takes a company code, a percentage, an income and an age in whole years, with the signature
  ''' continued on the next line, and returns a Single.
  ''' </summary>
  Function GetWoonquote(cd_Mij As String, pc_Toetsrente As Single, bd_Inkomen As Double, _
                       an_LeeftijdInJaren As Integer) As Single
  Function GetKoopsubsidieOpslag(bd_Inkomen As Double, lft As Integer) As Single
  Function GetPcWGAAanvullend(pc_AO As Single) As Single
  ''' <summary>
  ''' Takes two amounts, an end date and a percentage, with the signature continued on the next
  ''' line. The percentage is supplied by the caller rather than read from Pc_Overdrachtsbelasting,
  ''' so any value may be passed.
  ''' </summary>
  Function GetBd_OverdrachtErfpacht(bd_Afkoopsom As Double, bd_Canon As Double, dt_Eind As Date, _
                                    pc_Overdrachtsbelasting As Single) As Double
  ''' <summary>
  ''' These two functions map the text-based identifiers (company, form, and a name or code) back to
  ''' the Integer key that the cd_Fonds members use. Callers can chain them: first get the number,
  ''' then query its attributes.
  ''' </summary>
  Function GetFondsNr(cd_Maatschappij As String, cd_Hypotheekvorm As Integer, om_Fonds As String) As Integer
  Function GetFondsNrByCode(cd_Maatschappij As String, cd_Hypotheekvorm As Integer, om_Code As String) As Integer

  ''' <summary>
  ''' Both question and answer are Integer codes, looked up per company code.
  ''' </summary>
  Function GetPunten(cd_Maatschappij As String, cd_VraagNr As Integer, cd_AntwoordNr As Integer) As Integer

  ''' <summary>
  ''' A Sub with no arguments and no result. Any loaded data can only show up afterwards in the
  ''' other members, and any failure can only reach the caller as an exception.
  ''' </summary>
  Sub ReadFromDatabase()

  ReadOnly Property Pc_ArbeidskortingGrensNa65 As Single
  ReadOnly Property Bd_ArbeidskortingMaxMinderingNa65 As Double
  ReadOnly Property Pc_AanvOuderKortingNa65 As Double
  ReadOnly Property Bd_AanvCombinatieKortingMax As Double
  ReadOnly Property Bd_AanvCombinatieKortingMaxNa65 As Double
  ReadOnly Property Pc_AanvCombinatieKorting As Single
  ReadOnly Property Pc_AanvCombinatieKortingNa65 As Single

  ReadOnly Property Dt_BasiskortingAfbouw As Date
  ReadOnly Property An_BasiskortingAfbouw As Integer
  ReadOnly Property Dt_BasiskortingAfbouwVanaf As Date
  ReadOnly Property Dt_BasiskortingAfbouwPeil As Date
  ReadOnly Property Dt_BasiskortingAfbouwKind As Date

  ReadOnly Property Bd_OuderenKortingMaxInkomen As Double
  ReadOnly Property Bd_Werkbonus(Inkomen As Double) As Double

  ReadOnly Property An_SVW_DagenUitkering As Integer
  ReadOnly Property An_Loontijdvak_Dagen As Integer

  ReadOnly Property Bd_AnwKind As Double

  ''' <summary>
  ''' The Box2 variants take no Boolean, so unlike the members from Bd_BelastingSchijf onward they
  ''' have one case per bracket index or amount.
  ''' </summary>
  ReadOnly Property Bd_BelastingSchijfBox2(schijf As Byte, bd_BelastbareSom As Double) As Double
  ReadOnly Property Pc_BelastingSchijfBox2(schijf As Byte) As Single
  ReadOnly Property Bd_BelastingBox2(bd_BelastbareSom As Double) As Double
  ReadOnly Property Pc_HoogsteBelastingSchijfBox2(bd_BelastbareSom As Double) As Single

  ReadOnly Property Bd_BasiskortingInkAfbouwVanaf As Double
  ReadOnly Property Bd_BasiskortingInkAfbouwMax As Double
  ReadOnly Property Pc_BasiskortingInkAfbouw As Single

  ReadOnly Property Bd_BasiskortingInkAfbouwVanafNa65 As Double
  ReadOnly Property Bd_BasiskortingInkAfbouwMaxNa65 As Double
  ReadOnly Property Pc_BasiskortingInkAfbouwNa65 As Single

  ReadOnly Property Jr_AfbouwHypRenteAftrek As Integer
  ReadOnly Property Pc_AfbouwHypRenteAftrek As Single
  ReadOnly Property Pc_AfbouwHypRenteAftrekTot As Single
  ReadOnly Property Pc_AfbouwHypRenteAftrekVanaf As Single

  ReadOnly Property Jr_AfbouwNihilSchuldAftrek As Integer
  ReadOnly Property Pc_AfbouwNihilSchuldAftrek As Single

  ReadOnly Property Pc_ArbeidskortingLaagNa65 As Single
  ReadOnly Property Pc_ArbeidskortingHoogNa65 As Single

  ReadOnly Property Jr_AfbouwVersneldHypRenteAftrek As Integer
  ReadOnly Property Pc_AfbouwVersneldHypRenteAftrek As Single

  ''' <summary>
  ''' Write-only: the selected year can be set but not read back through this property. GetNormjaar
  ''' is the read side, and HasNormjaar lets a caller test a year before setting it.
  ''' </summary>
  WriteOnly Property Jr_Norm As Integer
  Function HasNormjaar(jr_Norm As Integer) As Boolean

  ''' <summary>
  ''' Returns a GhfTarieven object, so these values are reached through a second object rather than
  ''' through members of this interface.
  ''' </summary>
  ReadOnly Property Ghf As GhfTarieven
  Function GetNormjaar() As Integer
  ReadOnly Property Bd_KindBudgetOuderkop As Double
  ReadOnly Property Bd_AOW_Franchise_Gehuwd_Eindloon As Double
  ReadOnly Property Bd_AOW_Franchise_Ongehuwd_Eindloon As Double

  ''' <summary>
  ''' Unlike Jr_Norm, this member can be both read and written. It is a Byte, so only 0 to 255 fits.
  ''' HasNormmaand tests a year and month pair together.
  ''' </summary>
  Property Mnd_Norm As Byte
  Function HasNormmaand(jr_Norm As Integer, mnd_Norm As Byte) As Boolean
  ReadOnly Property Pc_Btw_Hoog As Single
  ReadOnly Property Pc_Btw_Laag As Single

  ReadOnly Property Pc_MaandlastStudielening15jr As Single
  ReadOnly Property Pc_MaandlastStudielening35jr As Single
  ''' <summary>
  ''' Int32 is the same type as Integer, so callers can pass Integer month counts directly.
  ''' </summary>
  Function Get_Pc_MaandlastStudielening(An_Mnd_Looptijd As Int32) As Single

  ''' <summary>
  ''' ByVal is already the VB default, so both arguments are passed the same way as in the other
  ''' members. The V2 variant differs from Get_Pc_MaandlastStudielening in taking the rate as an
  ''' explicit argument.
  ''' </summary>
  Function Get_Pc_MaandlastStudieleningV2(ByVal pc_Rente As Single, _
                                                       ByVal An_Mnd_Looptijd As Int32) As Single

  ReadOnly Property Bd_ForfaitairRendement(bd_Vermogen As Double) As Double
  ''' <summary>
  ''' Declared as a parameterized read-only property despite the Get_ prefix, so it is read with
  ''' property syntax but takes arguments like the function-style members.
  ''' </summary>
  ReadOnly Property Get_ForfaitairRendement(bd_Vermogen As Double, in_FiscaalPartner As Boolean) As Double
  ''' <summary>
  ''' Returns a Kredietnorm object per company code. The caller reads values from that object, not
  ''' from this interface.
  ''' </summary>
  Function GetKredietNorm(cd_Mij As String) As Kredietnorm
  ReadOnly Property Pc_ForfaitairRendementSchijf(schijf As Byte) As Single
  ''' <summary>
  ''' Like Get_ForfaitairRendement, the per-bracket amount takes a partner flag, while
  ''' Pc_ForfaitairRendementSchijf takes only the bracket index.
  ''' </summary>
  ReadOnly Property Bd_ForfaitairRendementSchijf(schijf As Byte, bd_Vermogen As Double, in_FiscaalPartner As Boolean) As Double

  ''' <summary>
  ''' These Boolean members are keyed by a company code String plus an Int16 arrangement code, so
  ''' arrangement values must fit in -32768 to 32767.
  ''' </summary>
  ReadOnly Property In_ToetsinkomenUwv(cd_Mij As String, cd_Arrangement As Int16) As Boolean
  ReadOnly Property In_Perspectiefverklaring(cd_Mij As String, cd_Arrangement As Int16) As Boolean
  ReadOnly Property In_Werkgeversverklaring(cd_Mij As String, cd_Arrangement As Int16) As Boolean

  ReadOnly Property In_AccountantverklaringNHG(cd_Mij As String, cd_Arrangement As Int16) As Boolean
  ReadOnly Property In_AccountantverklaringGHF(cd_Mij As String, cd_Arrangement As Int16) As Boolean

  ''' <summary>
  ''' Exposes a Jaarruimte object whose members are not part of this interface.
  ''' </summary>
  ReadOnly Property Jaarruimte As Jaarruimte

  Function Get_Pc_MaxAftrek(Jaar As Int32) As Single

  ReadOnly Property Nhg As NhgTarieven

  ReadOnly Property Pc_EindloonOpbouwMax As Single
  ReadOnly Property Pc_MiddelloonOpbouwMax As Single
  ReadOnly Property In_ArbeidsmarktscanNHG(cd_Mij As String, cd_Arrangement As Int16) As Boolean
  ReadOnly Property In_ArbeidsmarktscanGHF(cd_Mij As String, cd_Arrangement As Int16) As Boolean


  ReadOnly Property In_ToetsingAflossingsvrijBox3(cd_Mij As String, cd_Arrangement As Int16) As Boolean
  ''' <summary>
  ''' Returns a Double for an income and one Boolean, so callers get a single amount instead of
  ''' combining the separate Arbeidskorting scalar and percentage members themselves.
  ''' </summary>
  Function GetArbeidskorting(Bd_Inkomen As Double, In_Aow As Boolean) As Double

  ReadOnly Property Bd_OverdrachtsbelastingStartersVrijstelling As Double
  ReadOnly Property Pc_ForfaitairRendementSpaar As Single
  ReadOnly Property Pc_ForfaitairRendementBelegging As Single
  ReadOnly Property Pc_ForfaitairRendementSchulden As Single
  ''' <summary>
  ''' Returns a Single factor computed from an income, a Boolean and a rate.
  ''' </summary>
  Function GetPc_CHF_Factor(bd_Inkomen As Double, in_65 As Boolean, pc_Rente As Single) As Single
  ''' <summary>
  ''' GetPc_InkomenMeetellen and GetOm_InkomenMeetellen take the same four arguments. Passing
  ''' identical values to both gives a percentage and its matching text for the same case.
  ''' </summary>
  Function GetPc_InkomenMeetellen(cd_Mij As String, cd_Arrangement As Int16, cd_Inkomensvorm As ENUM_InkomensvormType, cd_InkomenSpec As Int16) As Single
  Function GetOm_InkomenMeetellen(cd_Mij As String, cd_Arrangement As Int16, cd_Inkomensvorm As ENUM_InkomensvormType, cd_InkomenSpec As Int16) As String
  Function Get_Toetsmethode(cd_Mij As String, cd_Arrangement As Int16, cd_Kredietvorm As ENUM_KredietvormType) As ENUM_ToetsmethodeType
  ''' <summary>
  ''' The trailing ? makes the result Nullable(Of Tarieven.BeperkingInkomenStructure). Callers must
  ''' check HasValue before reading Value, because reading Value of an empty result throws
  ''' InvalidOperationException.
  ''' </summary>
  Function GetBeperkingInkomen(cd_Mij As String, cd_Arrangement As Int16, cd_InkomenOnderdeel As ENUM_InkomenOnderdeelType) As Tarieven.BeperkingInkomenStructure?

End Interface
