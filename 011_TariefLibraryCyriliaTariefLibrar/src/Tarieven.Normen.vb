' Part of Tarieven that answers norm questions per lender code and arrangement number from the
' _Arrangementen and _Kredietnormen arrays, plus plain getters over rate fields. The arrangement
' lookups scan from index 1 and treat arrangement 0 as the lender-wide row that an exact
' arrangement match overrides. Only GetGhfToetsInfo and GetKredietNorm retry with lender "XX", and
' every In_ property here is a thin read of one field from GetGhfToetsInfo, so all share its
' precedence. The nested structures are the row shapes stored in those arrays; the public ones are
' also returned to callers. The enums that close the file type their code fields.
Option Explicit On

Partial Public Class Tarieven
    Implements ITarieven

    ''' <summary>
    ''' Returns the income-component limit for a lender. An exact arrangement row wins, otherwise
    ''' the last matching arrangement-0 row, otherwise Nothing; unlike GetGhfToetsInfo there is no
    ''' retry with "XX".
    ''' </summary>
    Public Function GetBeperkingInkomen(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16, ByVal cd_InkomenOnderdeel As ENUM_InkomenOnderdeelType) As BeperkingInkomenStructure? Implements ITarieven.GetBeperkingInkomen
        Dim beperking As BeperkingInkomenStructure? = Nothing

        ' Starts at 1, so element 0 of _Arrangementen is never examined by this or the other
        ' arrangement lookups.
        For i As Int16 = 1 To _Arrangementen.Length - 1
            ' The parentheses make an arrangement-0 row match any requested arrangement. Example:
            ' rows ("AB", 0, Overwerk 50%) and ("AB", 3, Overwerk 80%); asking ("AB", 3, Overwerk)
            ' first keeps 50% from row 0, then returns 80% from row 3, while asking ("AB", 5,
            ' Overwerk) ends with 50%.
            If _Arrangementen(i).Cd_Mij = cd_Mij And (_Arrangementen(i).Cd_Arrangement = cd_Arrangement Or _Arrangementen(i).Cd_Arrangement = 0) Then
                ' Arrangements without a BeperkingInkomen array are skipped, so the inner loop
                ' never touches Nothing.
                If Not _Arrangementen(i).BeperkingInkomen Is Nothing Then
                    ' The inner array is also read from index 1; element 0 is ignored.
                    For j As Int16 = 1 To _Arrangementen(i).BeperkingInkomen.Length - 1
                        If _Arrangementen(i).BeperkingInkomen(j).Cd_InkomenOnderdeel = cd_InkomenOnderdeel Then
                            beperking = _Arrangementen(i).BeperkingInkomen(j)
                            ' Only an exact arrangement hit ends the search. An arrangement-0 hit
                            ' keeps scanning so a later exact row can still override it, and among
                            ' several arrangement-0 hits the last one is kept.
                            If _Arrangementen(i).Cd_Arrangement = cd_Arrangement Then
                                Return beperking
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' Here no exact row matched, so this is the last arrangement-0 hit, or Nothing when the
        ' lender has no row for this component.
        Return beperking
    End Function

    ''' <summary>
    ''' Returns the In_ToetsinkomenUwv field of GetGhfToetsInfo, so it follows that function's
    ''' order: exact arrangement, then arrangement 0, then lender "XX", then False.
    ''' </summary>
    Public ReadOnly Property In_ToetsinkomenUwv(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_ToetsinkomenUwv
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_ToetsinkomenUwv
        End Get
    End Property

    Public ReadOnly Property In_Perspectiefverklaring(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_Perspectiefverklaring
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_Perspectiefverklaring
        End Get
    End Property

    Public ReadOnly Property In_Werkgeversverklaring(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_Werkgeversverklaring
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_Werkgeversverklaring
        End Get
    End Property

    Public ReadOnly Property In_AccountantverklaringNHG(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_AccountantverklaringNHG
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_AccountantverklaringNHG
        End Get
    End Property

    Public ReadOnly Property In_AccountantverklaringGHF(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_AccountantverklaringGHF
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_AccountantverklaringGHF
        End Get
    End Property

    Public ReadOnly Property In_ArbeidsmarktscanNHG(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_ArbeidsmarktscanNHG
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_ArbeidsmarktscanNHG
        End Get
    End Property

    Public ReadOnly Property In_ArbeidsmarktscanGHF(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_ArbeidsmarktscanGHF
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_ArbeidsmarktscanGHF
        End Get
    End Property

    ''' <summary>
    ''' Returns the test info of a lender's arrangement. The exact arrangement wins, then the
    ''' lender's arrangement 0, then the default lender "XX". With none, every field keeps its
    ''' default (False, 0).
    ''' </summary>
    Public Function GetGhfToetsInfo(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As GhfToetsInfoStructure
        ' Kept nullable so that "no arrangement-0 row seen" stays distinct from a real row whose
        ' fields are all False or 0.
        Dim toetsInfo As GhfToetsInfoStructure? = Nothing

        For i As Int16 = 1 To _Arrangementen.Length - 1
            ' Rows whose GhfToetsInfo has no value take no part, so an exact arrangement row
            ' without test info does not block the arrangement-0 or "XX" answer.
            If _Arrangementen(i).Cd_Mij = cd_Mij And _Arrangementen(i).GhfToetsInfo.HasValue Then
                If _Arrangementen(i).Cd_Arrangement = cd_Arrangement Then Return _Arrangementen(i).GhfToetsInfo.Value
                ' If several arrangement-0 rows carry test info, the last one in the array is
                ' kept.
                If _Arrangementen(i).Cd_Arrangement = 0 Then toetsInfo = _Arrangementen(i).GhfToetsInfo
            End If
        Next

        If toetsInfo.HasValue Then Return toetsInfo.Value
        ' Recurses at most once, because the inner call has cd_Mij = "XX" and stops here. Example:
        ' ("AB", 3) with no usable AB rows becomes ("XX", 3), which takes XX's arrangement 3, else
        ' XX's arrangement 0, else the empty structure.
        If cd_Mij <> "XX" Then Return GetGhfToetsInfo("XX", cd_Arrangement)
        ' A new structure has every Boolean False, every number 0 and Cd_GemiddeldResultaat
        ' E_grOnbekend.
        Return New GhfToetsInfoStructure
    End Function

    ''' <summary>
    ''' Returns the collateral norm of a lender's arrangement (Tbl_Mij_GhfNormOnderpand): the exact
    ''' arrangement wins, then the lender's arrangement 0. Nothing when the lender has none.
    ''' </summary>
    Public Function GetOnderpandNorm(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As OnderpandNormStructure?
        Dim norm As OnderpandNormStructure? = Nothing
        For i As Int16 = 1 To _Arrangementen.Length - 1
            If _Arrangementen(i).Cd_Mij = cd_Mij And _Arrangementen(i).OnderpandNorm.HasValue Then
                ' Returns the Nullable as stored. Unlike GetGhfToetsInfo there is no retry with
                ' "XX", so a lender without its own norm yields Nothing.
                If _Arrangementen(i).Cd_Arrangement = cd_Arrangement Then Return _Arrangementen(i).OnderpandNorm
                If _Arrangementen(i).Cd_Arrangement = 0 Then norm = _Arrangementen(i).OnderpandNorm
            End If
        Next
        Return norm
    End Function

    ''' <summary>
    ''' Returns the first entry for the lender, otherwise the first "XX" entry. Nothing comes back
    ''' only when neither exists.
    ''' </summary>
    Public Function GetKredietNorm(ByVal cd_Mij As String) As Kredietnorm Implements ITarieven.GetKredietNorm
        Dim norm As Kredietnorm = Nothing

        ' Unlike the arrangement scans, this loop starts at index 0.
        For i As Int16 = 0 To _Kredietnormen.Length - 1
            If _Kredietnormen(i).Cd_Mij = cd_Mij Then
                norm = _Kredietnormen(i)
                Exit For
            End If
        Next

        ' In VB, Not binds looser than =, so this reads Not (cd_Mij = "XX"). The "XX" check stops
        ' the recursion from repeating, so an unknown lender costs one extra scan.
        If norm Is Nothing And Not cd_Mij = "XX" Then norm = GetKredietNorm("XX")

        Return norm
    End Function

    Public ReadOnly Property Pc_Btw_Hoog() As Single Implements ITarieven.Pc_Btw_Hoog
        Get
            Return _Pc_BtwHoog
        End Get
    End Property

    Public ReadOnly Property Pc_Btw_Laag() As Single Implements ITarieven.Pc_Btw_Laag
        Get
            Return _Pc_BtwLaag
        End Get
    End Property

    Public ReadOnly Property Pc_MaandlastStudielening15jr() As Single Implements ITarieven.Pc_MaandlastStudielening15jr
        Get
            Return _Pc_MaandlastStudielening15jr
        End Get
    End Property

    Public ReadOnly Property Pc_MaandlastStudielening35jr() As Single Implements ITarieven.Pc_MaandlastStudielening35jr
        Get
            Return _Pc_MaandlastStudielening35jr
        End Get
    End Property

    ''' <summary>
    ''' Only a term of exactly 420 months picks the 35-year percentage; any other value, such as 240
    ''' or 0, gets the 15-year one. IIf evaluates both branches and returns Object, converted here
    ''' to Single. Both values come from _NhgTarieven, not from the fields behind
    ''' Pc_MaandlastStudielening15jr and Pc_MaandlastStudielening35jr above.
    ''' </summary>
    Public Function Get_Pc_MaandlastStudielening(ByVal An_Mnd_Looptijd As Integer) As Single Implements ITarieven.Get_Pc_MaandlastStudielening
        Return IIf(An_Mnd_Looptijd = 35 * 12, _NhgTarieven.Pc_Studielening35jr, _NhgTarieven.Pc_Studielening15jr)
    End Function

    ''' <summary>
    ''' Also part of ITarieven, so COM clients reach it as well. For norm years before
    ''' 2023, pc_Rente is ignored and the fixed term-based percentages apply. From 2023 on, both
    ''' rate and term go to Nhg.GetPc_Studielening.
    ''' </summary>
    Public Function Get_Pc_MaandlastStudieleningV2(ByVal pc_Rente As Single, ByVal an_Mnd_Looptijd As Integer) As Single Implements ITarieven.Get_Pc_MaandlastStudieleningV2
        ' Year 2022 and earlier use the term-only rule; year 2023 itself already takes the
        ' rate-aware branch.
        If _Jr_Norm < 2023 Then
            Return Get_Pc_MaandlastStudielening(an_Mnd_Looptijd)
        Else
            Return Nhg.GetPc_Studielening(pc_Rente, an_Mnd_Looptijd)
        End If
    End Function

    Public ReadOnly Property Pc_EindloonOpbouwMax() As Single Implements ITarieven.Pc_EindloonOpbouwMax
        Get
            Return _Pc_EindloonOpbouwMax
        End Get
    End Property

    Public ReadOnly Property Pc_MiddelloonOpbouwMax() As Single Implements ITarieven.Pc_MiddelloonOpbouwMax
        Get
            Return _Pc_MiddelloonOpbouwMax
        End Get
    End Property

    ''' <summary>
    ''' Read from GetGhfToetsInfo, so it has that function's precedence and ends at False when no
    ''' row is found.
    ''' </summary>
    Public ReadOnly Property In_ToetsingAflossingsvrijBox3(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16) As Boolean Implements ITarieven.In_ToetsingAflossingsvrijBox3
        Get
            Return GetGhfToetsInfo(cd_Mij, cd_Arrangement).In_ToetsingAflossingsvrijBox3
        End Get
    End Property

    Private Structure ArbeidskortingStructure
        Public In_Aow As Boolean
        Public Bd_InkomenVan As Double
        Public Bd_InkomenTot As Double
        Public Bd_Basis As Double
        Public Pc_Korting As Single
        Public Bd_Afslag As Double
    End Structure

    ''' <summary>
    ''' One row per lender code and arrangement number; arrangement 0 serves as the lender-wide
    ''' default in every lookup above.
    ''' </summary>
    Private Structure ArrangementStructure
        Public Cd_Mij As String
        Public Cd_Arrangement As Int16
        ''' <summary>
        ''' These arrays may be Nothing; GetBeperkingInkomen checks for that before indexing, and
        ''' the code above reads its arrays from index 1.
        ''' </summary>
        Public ToetsinkomenMeetellen() As ToetsinkomenStructure
        Public BeperkingInkomen() As BeperkingInkomenStructure
        ''' <summary>
        ''' Nullable so a row can omit test info and leave GetGhfToetsInfo to fall back;
        ''' OnderpandNorm below works the same way for GetOnderpandNorm.
        ''' </summary>
        Public GhfToetsInfo As GhfToetsInfoStructure?
        Public OnderpandNorm As OnderpandNormStructure?
        Public Krediettoetsing() As KrediettoetsingStructure
    End Structure

    Private Structure BelastingschijfStructure
        Public Bd_Van As Double
        Public Bd_Tot As Double
        Public Pc_Aktief As Single
        Public Pc_InAktief As Single
    End Structure

    Private Structure ChfFactorStructure
        Public Lft As Byte
        Public Pc_Rente As Single
        Public Bd_Inkomen() As Double
        Public Pc_Factor() As Single
    End Structure

    Private Structure CourtageStructure
        Public Bd_VanAf As Double
        Public Bd_Franchise As Double
        Public Bd_Vast As Double
        Public Pc As Single
        Public Bd_Min As Double
    End Structure

    Private Structure FondsStructure
        Public Om_Code As String
        Public Om_Id As String
        Public Maatschappij As String
        Public Omschrijving As String
        Public Hypotheekvorm As Integer
        Public Pc_Voorbeeld As Single
        Public Pc_Historisch As Single
        Public Pc_HistAfslag As Single
        Public Pc_Aankoopkosten As Single 'Courtage
        Public Pc_Verkoopkosten As Single 'Courtage
        Public Pc_Beheerskosten As Single
        Public Pc_BeheerskostenMij As Single
        Public Pc_BeheerskostenBeheerder As Single
        Public Pc_BeheerskostenGarantie As Single
        Public Pc_BeleggingDeposito As Single
        Public Pc_ValutaRisicoDeposito As Single
        Public Pc_BeleggingObligatie As Single
        Public Pc_ValutaRisicoObligatie As Single
        Public Pc_BeleggingVastgoed As Single
        Public Pc_ValutaRisicoVastgoed As Single
        Public Pc_BeleggingMix As Single
        Public Pc_ValutaRisicoMix As Single
        Public Pc_BeleggingAandelen As Single
        Public Pc_ValutaRisicoAandelen As Single
        Public Pc_BeleggingEmerging As Single
        Public Pc_ValutaRisicoEmerging As Single
        Public In_Bonusfonds As Boolean
        Public Cd_Categorie As Integer
        Public Cd_HDN_CodeFondsMij As String
        Public Jr_EigenHistorie As Integer
        Public Cd_HDN_LX_CodeFondsMij As String
        Public Pc_InlegDefault As Single
    End Structure

    ''' <summary>
    ''' Public because GetGhfToetsInfo returns it. As a structure it is returned by value, so a
    ''' caller changing fields does not alter the stored arrangement.
    ''' </summary>
    Public Structure GhfToetsInfoStructure
        Public In_ErfpachtAchteraf As Boolean
        Public In_AlimentatieAchteraf As Boolean
        Public In_VermogenAchteraf As Boolean
        Public Pc_VermogenMeetellen As Single
        Public Bd_MinKredietsom As Double
        Public In_WoonquoteTweeverdieners As Boolean
        Public Bd_OndergrensWoonquoteTweeverdieners As Double
        Public Bd_Administratiekosten As Double
        Public In_Aanvangsstorting As Boolean
        Public In_VrijstellingEBV As Boolean
        Public In_WerkelijkeLooptijd As Boolean
        Public In_GemiddeldeLooptijd As Boolean
        Public In_OpslagWoonquote As Boolean
        Public In_OpgebouwdeWaarde As Boolean
        Public In_Box3Oversluiten As Boolean
        ''' <summary>
        ''' An unset field is E_grOnbekend, the 0 member.
        ''' </summary>
        Public Cd_GemiddeldResultaat As ENUM_GemiddeldResultaat
        Public In_ToetsinkomenUwv As Boolean
        Public In_Perspectiefverklaring As Boolean
        Public In_Werkgeversverklaring As Boolean
        Public In_AccountantverklaringNHG As Boolean
        Public In_AccountantverklaringGHF As Boolean
        Public In_ArbeidsmarktscanNHG As Boolean
        Public In_ArbeidsmarktscanGHF As Boolean
        Public In_ToetsingAflossingsvrijBox3 As Boolean
        Public In_EBV As Boolean
        Public In_EBB As Boolean

    End Structure

    Private Structure HorizonStructure
        Public Nr_Horizon_Id As Integer
        Public Om_PortOmschrijving As String
        Public Pc_GemiddeldRendement As Double
        Public Pc_StandaardDev As Double
    End Structure

    Private Structure HuurwaardeStructure
        Public Bd_VanAf As Double
        Public Pc As Single
        Public Bd_Max As Double
    End Structure

    Private Structure KinderBijslagStructure
        Public An_Kinderen As Long
        Public Bd_Tm5 As Single
        Public Bd_Tm11 As Single
        Public Bd_Tm17 As Single
    End Structure

    ''' <summary>
    ''' Pairs a credit form with a test method; both fields default to their 0 member, Onbekend.
    ''' </summary>
    Public Structure KrediettoetsingStructure
        Public Cd_Kredietvorm As ENUM_KredietvormType
        Public Cd_Toetsmethode As ENUM_ToetsmethodeType
    End Structure

    Private Structure MeewerkAftrekStructure
        Public An_Uren As Integer
        Public Pc_Aftrek As Single
    End Structure

    Private Structure NotarisakteStructure
        Public Bd_VanAf As Double
        Public Bd_Min As Double
        Public Bd_Max As Double
        Public Bd_Inschrijving As Double
    End Structure

    ''' <summary>
    ''' Public because GetOnderpandNorm returns it wrapped in Nullable, with Nothing when the lender
    ''' has no norm.
    ''' </summary>
    Public Structure OnderpandNormStructure
        Public Cd_Norm As ENUM_OnderpandNormType
        Public Pc_Norm As Single
        Public Pc_NormAlternatief As Single
        Public Cd_MwNieuwbouw As Int16
        Public Pc_NormRestschuld As Single
        Public In_NhgVolgend As Boolean
        Public Pc_NormRestschuldAlternatief As Single
        Public Pc_MaxRenteverlies As Single
    End Structure

    Private Structure OuderenToeslagStructure
        Public An_Inkomens As Integer
        Public Bd_Inkomen1Box1Vanaf As Double
        Public Bd_Inkomen1Box1Tot As Double
        Public Bd_Inkomen2Box1Vanaf As Double
        Public Bd_Inkomen2Box1Tot As Double
        Public Pc_Toeslag As Single
        Public Bd_MaxToeslag As Double
    End Structure

    Private Structure OverdrachtErfpachtStructure
        Public An_Jr_Van As Integer
        Public An_Jr_Tot As Integer
        Public Pc_Factor As Single
    End Structure

    Private Structure PortfolioStructure
        Public Nr_Portfolio_ID As Integer
        Public Nr_Vraag As Integer
        Public Nr_Antwoord As Integer
        Public Nr_Punten As Integer
        Public Om_Company As String
    End Structure

    Private Structure ReiskostenStructure
        Public In_Ov As Boolean
        Public An_KmVan As Byte
        Public Bd As Double
    End Structure

    Private Structure TariefgroepStructure
        Public Bd_Min As Double
        Public Bd_Max As Double
        Public Pc_Inkomen As Single
        Public Om As String
    End Structure

    Private Structure TaxatieStructure
        Public Bd_VanAf As Double
        Public Bd_Franchise As Double
        Public Bd_Vast As Double
        Public Pc As Single
        Public Bd_Min As Double
    End Structure

    Private Structure ToetsinkomenStructure
        Public Cd_Inkomensvorm As ENUM_InkomensvormType
        Public Om_Inkomensvorm As String
        Public Cd_InkomenSpec As Int16
        Public Pc_Meetellen As Single
    End Structure

    Private Structure ZelfstandigenAftrekStructure
        Public Jr_Aftrek As Integer
        Public Bd_Winst_Van As Double
        Public Bd_Aftrek As Double
        Public Bd_AfbouwPerJaar As Double
        Public Jr_AfbouwVanaf As Integer
        Public Jr_AfbouwTot As Integer
        Public Bd_AfbouwTot As Double
    End Structure

    ''' <summary>
    ''' GetBeperkingInkomen matches rows on Cd_InkomenOnderdeel and returns the whole row.
    ''' </summary>
    Public Structure BeperkingInkomenStructure
        Public Cd_InkomenOnderdeel As ENUM_InkomenOnderdeelType
        Public Om_InkomenOnderdeel As String
        Public Cd_Beperking As ENUM_BeperkingType
        Public Pc_MaxMeetellen As Single
        Public Pc_Meetellen As Single
    End Structure

End Class

''' <summary>
''' Each enum in this file has 0 as its Onbekend member, so a zero-initialised structure field reads
''' as unknown.
''' </summary>
Public Enum ENUM_AfrondingLeefnormType
    E_alOnbekend = 0
    E_al2Decimalen = 1
    E_alNaarBoven = 2
End Enum

Public Enum ENUM_BeperkingType
    E_btOnbekend = 0
    E_btVastInkomen = 1
    E_btTotaalInkomen = 2
    E_btKaalInkomen = 3
End Enum

''' <summary>
''' Employment codes of an income from labour; only the one the NHG library tests is named.
''' </summary>
Public Enum ENUM_Cd_Dienstverband
    E_cdfOnbekend = 0
    E_cdfPensioen = 8
End Enum

Public Enum ENUM_GemiddeldResultaat
    E_grOnbekend = 0
    E_gr1xJaar1_1xJaar2_1xJaar3_div3 = 1
    E_gr3xJaar1_2xJaar2_1xJaar3_div6 = 2
    E_gr3xJaar1_2xJaar2_1xJaar3_div6_90pc = 3
End Enum

''' <summary>
''' Values of this enum are the key that GetBeperkingInkomen looks up inside each arrangement's
''' BeperkingInkomen array.
''' </summary>
Public Enum ENUM_InkomenOnderdeelType
    E_ioOnbekend = 0
    E_ioOverwerk = 1
    E_ioBuitenlandsInkomen = 2
    E_io13eMaand = 3
    E_ioGratificatie = 4
    E_ioOnregelmatigheidstoeslag = 5
    E_ioInkomstentoeslag = 6
    E_ioVEB = 7
    E_ioProvisie = 8
    E_ioSomProvisieOnregelmatigheidstoeslagOverwerk = 9
End Enum

Public Enum ENUM_InkomensvormType
    E_ivOnbekend = 0
    E_ivInkomenUitArbeid = 1
    E_ivWinstUitOnderneming = 2
    E_ivOverigeWerkzaamheden = 3
    E_ivOntvangenAlimentatie = 4
    E_ivAnwUitkering = 5
    E_ivWiaUitkering = 6
    E_ivWwUitkering = 7
    E_ivOverigeUitkering = 8
    E_ivVerhuur = 9
    E_ivBeleggingen = 10
    E_ivVrijeKolommen = 11
    E_ivLijfrenteUitkering = 12
    E_ivNabestaandenpensioenVoorAow = 13
    E_ivNabestaandenpensioenNaAow = 14
    E_ivWajong = 15
    E_ivAow = 16
    E_ivWachtgeld = 17
    E_ivRww = 18
    E_ivWaz = 19
    E_ivWga = 20
    E_ivIva = 21
    E_ivWaoTijdelijk = 22
    E_ivWaoBlijvend = 23
    E_ivPensioenUitkering = 24
End Enum

Public Enum ENUM_KredietvormType
    E_kvOnbekend = 0
    E_kvAflopendKrediet = 1
    E_kvDoorlopendKrediet = 2
    E_kvStudielening = 3
    E_kvRestschuldMetNhg = 4
    E_kvRestschuldZonderNhg = 5
    E_kvPrivateLease = 6
    E_kvAutoLening = 7
End Enum

Public Enum ENUM_OnderpandNormType
    E_onOnbekend = 0
    E_onExecutiewaarde = 1
    E_onMarktwaarde = 2
    E_onExecutiewaardeObvOndernemer = 3
    E_onExecutiewaardeObvPostcode = 4
    E_onExecutiewaardeObvAov = 5
    E_onMarktwaardeobvOnderpand = 6
    E_onExecutiewaardeObvAankoop = 7
    ''' <summary>
    ''' Numbering jumps from 7 to 99, so a range test such as &lt;= 7 does not cover every member.
    ''' </summary>
    E_onOverig = 99
End Enum

Public Enum ENUM_TijdelijkDienstverbandType
    E_tdOnbekend = 0
    E_td70Procent = 1
    E_td70ProcentJonger30OfGeenEigenWoning = 2
End Enum

Public Enum ENUM_ToetsmethodeType
    E_tmOnbekend = 0
    E_tm2PcOKredietsom = 1
    E_tmHoogste2PcOKredietsomEnWL = 2
    E_tmLaagste2PcOKredietsomEnWL = 3
    E_tmWLof2PcOKredietsom = 4
    E_tmOKredietsomLooptijd = 5
    E_tmHoogste2PcOKredietsomEnLooptijd = 6
    E_tm2PcKredietlimiet = 7
    E_tmHoogste2PcKredietlimietEnWL = 8
    E_tm075Of045PcWetStudievoorschot = 9
    E_tmBrutoWL = 10
    E_tmNettoWL = 11
    E_tm075PcOKredietsom = 12
    E_tmHoogste1PcOKredietlimietEnWL = 13
    E_tm65Pc2PcMaandlastLooptijd = 14
    E_tmHoogsteWetStudievoorschotEnWL = 15
    E_tmOntoetsenReguliereLening = 16
End Enum

Public Enum ENUM_WiaUitkeringType
    E_wiOnbekend = 0
    E_wi70 = 1
    E_wi100IndienVoor19540701 = 2
End Enum
