' Serves rates, percentages and thresholds through the ITarieven interface, reading arrays and
' fields held by this partial class. Many members simply return a stored field. Fund figures come
' from an element of _FondsRendement, picked either by a 1-based fund number or by its Om_Code
' string, and portfolio figures come from _Horizon by description; all of these return 0 when
' nothing matches. Computed members work on the same data: the highest bracket rate found by
' asking Bd_BelastingSchijf about each bracket, the work bonus from two thresholds and a cap, the
' CHF factor found by a downward search of _Chf_Factor, and the arrangement lookups, where rows
' with Cd_Mij "XX" supply defaults that a matching company row overrides. No member here assigns a
' shared field; ReadFromDatareader only assigns its ByRef argument, using 0 or an empty string
' when the column is absent.
#Region " Imports "

Imports TariefLibrary.Cyrilia.Tools
Imports System.Data.OleDb

#End Region

Partial Public Class Tarieven
    Implements ITarieven



    ''' <summary>
    ''' Scans _FondsRendement from the lower to the upper bound and returns the bond share of the
    ''' first element whose Om_Code equals the given code exactly. A duplicate code later in the
    ''' array is never reached.
    ''' </summary>
    Public ReadOnly Property Pc_BeleggingObligatieByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_BeleggingObligatieByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_BeleggingObligatie
                End If
            Next
            ' An unknown code gives 0, the same result as a fund whose stored share is 0, so
            ' callers cannot tell the two apart.
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Looks up a fund by its number instead of its code: the number is treated as 1-based and
    ''' shifted to an array index before the bounds check.
    ''' </summary>
    Public ReadOnly Property Pc_BeleggingVastgoed(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeleggingVastgoed
        Get
            ' The shift works on the ByVal copy, so the caller's value is unchanged. With a lower
            ' bound of 0, fund 1 reads element 0, and fund 0 or a negative number drops below the
            ' bound and returns 0.
            cd_Fonds -= 1
            ' Both bounds come from the array itself, so a number past the last fund returns 0
            ' instead of raising an IndexOutOfRangeException.
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeleggingVastgoed
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same first-match scan by Om_Code as the bond lookup, returning the real-estate share; 0 when
    ''' no code matches.
    ''' </summary>
    Public ReadOnly Property Pc_BeleggingVastgoedByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_BeleggingVastgoedByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_BeleggingVastgoed
                End If
            Next
            Return 0.0#
        End Get
    End Property

    Public ReadOnly Property Pc_Fisc65Boven() As Single Implements ITarieven.Pc_Fisc65Boven
        Get
            Return _Pc_Fisc65Boven
        End Get
    End Property

    Public ReadOnly Property Pc_Fisc65Onder() As Single Implements ITarieven.Pc_Fisc65Onder
        Get
            Return _Pc_Fisc65Onder
        End Get
    End Property

    Public ReadOnly Property Pc_FiscBoven() As Single Implements ITarieven.Pc_FiscBoven
        Get
            Return _Pc_FiscBoven
        End Get
    End Property

    Public ReadOnly Property Pc_FiscOnder() As Single Implements ITarieven.Pc_FiscOnder
        Get
            Return _Pc_FiscOnder
        End Get
    End Property

    Public ReadOnly Property Pc_ForfaitairRendement() As Single Implements ITarieven.Pc_ForfaitairRendement
        Get
            Return 0.0#
        End Get
    End Property

    Public ReadOnly Property Pc_ForfaitairRendementSchijf(ByVal Schijf As Byte) As Single Implements ITarieven.Pc_ForfaitairRendementSchijf
        Get
            Return 0.0#
        End Get
    End Property

    Public ReadOnly Property Get_ForfaitairRendement(ByVal bd_Vermogen As Double, ByVal in_FiscaalPartner As Boolean) As Double Implements ITarieven.Get_ForfaitairRendement
        Get
            Return 0.0#
        End Get
    End Property

    Public ReadOnly Property Bd_ForfaitairRendement(ByVal bd_Vermogen As Double) As Double Implements ITarieven.Bd_ForfaitairRendement
        Get
            Return 0.0#
        End Get
    End Property

    Public ReadOnly Property Pc_ForfaitairRendementSpaar() As Single Implements ITarieven.Pc_ForfaitairRendementSpaar
        Get
            Return _Pc_ForfaitairRendementSpaar
        End Get
    End Property

    Public ReadOnly Property Pc_ForfaitairRendementBelegging() As Single Implements ITarieven.Pc_ForfaitairRendementBelegging
        Get
            Return _Pc_ForfaitairRendementBelegging
        End Get
    End Property

    Public ReadOnly Property Pc_ForfaitairRendementSchulden() As Single Implements ITarieven.Pc_ForfaitairRendementSchulden
        Get
            Return _Pc_ForfaitairRendementSchulden
        End Get
    End Property

    ''' <summary>
    ''' Finds the first _Horizon element whose Om_PortOmschrijving equals the given name exactly and
    ''' returns its average return as a Double; 0 when the name is not present.
    ''' </summary>
    Public ReadOnly Property Pc_GemRendement(ByVal Om_Naam_Portefeuille As String) As Double Implements ITarieven.Pc_GemRendement
        Get
            For lg_loop As Int16 = LBound(_Horizon) To UBound(_Horizon)
                If Om_Naam_Portefeuille = _Horizon(lg_loop).Om_PortOmschrijving Then
                    Return _Horizon(lg_loop).Pc_GemiddeldRendement
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based fund-number lookup as Pc_BeleggingVastgoed, returning Pc_HistAfslag, or 0
    ''' outside the array.
    ''' </summary>
    Public ReadOnly Property Pc_HistAfslagRendement(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_HistAfslagRendement
        Get
            cd_Fonds -= 1  'In actuele versie is fonds 0 bij de laagste fondscode behorende
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_HistAfslag
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based fund-number lookup, returning the stored historical return, or 0 outside the
    ''' array.
    ''' </summary>
    Public ReadOnly Property Pc_HistorischRendement(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_HistorischRendement
        Get
            cd_Fonds -= 1  'In actuele versie is fonds 0 bij de laagste fondscode behorende
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_Historisch
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the rate of the highest bracket that receives part of the taxable amount. Bracket
    ''' numbers passed to Bd_BelastingSchijf and Pc_BelastingSchijf are the loop index plus 1. The
    ''' result is 0 when no bracket has a positive amount.
    ''' </summary>
    Public ReadOnly Property Pc_HoogsteBelastingSchijf(ByVal bd_BelastbareSom As Double, ByVal in_InkomenUitArbeid As Boolean) As Single Implements ITarieven.Pc_HoogsteBelastingSchijf
        Get
            Dim lg_Pc_HoogsteSchijf As Single = 0.0#

            ' Every bracket is visited and the result is overwritten each time, so the last
            ' bracket with a positive amount wins. Example: if brackets 1 and 2 return positive
            ' amounts and bracket 3 returns 0, the result is Pc_BelastingSchijf(2,
            ' in_InkomenUitArbeid).
            For lg_loop As Byte = LBound(_Belastingschijf) To UBound(_Belastingschijf)
                If Me.Bd_BelastingSchijf((lg_loop + 1), bd_BelastbareSom) > 0.0# Then lg_Pc_HoogsteSchijf = Me.Pc_BelastingSchijf((lg_loop + 1), in_InkomenUitArbeid)
            Next
            Return lg_Pc_HoogsteSchijf
        End Get
    End Property

    ''' <summary>
    ''' Same last-positive-bracket search as the box 1 version, over _BelastingschijfBox2 and its
    ''' own amount and rate members, without the labour-income flag.
    ''' </summary>
    Public ReadOnly Property Pc_HoogsteBelastingSchijfBox2(ByVal bd_BelastbareSom As Double) As Single Implements ITarieven.Pc_HoogsteBelastingSchijfBox2
        Get
            Dim lg_Pc_HoogsteSchijf As Single = 0.0#

            For lg_loop As Byte = LBound(_BelastingschijfBox2) To UBound(_BelastingschijfBox2)
                If Me.Bd_BelastingSchijfBox2((lg_loop + 1), bd_BelastbareSom) > 0.0# Then lg_Pc_HoogsteSchijf = Me.Pc_BelastingSchijfBox2((lg_loop + 1))
            Next
            Return lg_Pc_HoogsteSchijf
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based fund-number lookup, returning the default deposit share Pc_InlegDefault, or 0
    ''' outside the array.
    ''' </summary>
    Public ReadOnly Property Pc_InlegDefault(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_InlegDefault
        Get
            cd_Fonds -= 1  'In actuele versie is fonds 0 bij de laagste fondscode behorende
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_InlegDefault
            Else
                Return 0.0#
            End If
        End Get
    End Property

    Public ReadOnly Property Pc_KindBudgetGrens() As Single Implements ITarieven.Pc_KindBudgetGrens
        Get
            Return _Pc_KindBudgetGrens
        End Get
    End Property

    Public ReadOnly Property Pc_KinderToeslag_Box1() As Single Implements ITarieven.Pc_KinderToeslag_Box1
        Get
            Return _Pc_KinderToeslag_Box1
        End Get
    End Property

    Public ReadOnly Property Pc_MaxKinderKorting() As Single Implements ITarieven.Pc_MaxKinderKorting
        Get
            Return _Pc_MaxKinderKorting
        End Get
    End Property

    Public ReadOnly Property Pc_MaxKinderKortingNa65() As Single Implements ITarieven.Pc_MaxKinderKortingNa65
        Get
            Return _Pc_MaxKinderKortingNa65
        End Get
    End Property

    Public ReadOnly Property Pc_MaxLevensloop() As Single Implements ITarieven.Pc_MaxLevensloop
        Get
            Return _Pc_MaxLevensloop
        End Get
    End Property

    Public ReadOnly Property Pc_MkbWinstvrijstelling() As Single Implements ITarieven.Pc_MkbWinstvrijstelling
        Get
            Return _Pc_MkbWinstvrijstelling
        End Get
    End Property

    Public ReadOnly Property Pc_Overdrachtsbelasting() As Single Implements ITarieven.Pc_Overdrachtsbelasting
        Get
            Return _Pc_Overdrachtsbelasting
        End Get
    End Property

    Public ReadOnly Property Pc_OverdrachtsbelastingStarters() As Single Implements ITarieven.Pc_OverdrachtsbelastingStarters
        Get
            Return _Pc_OverdrachtsbelastingStarters
        End Get
    End Property

    Public ReadOnly Property Pc_OverdrachtsbelastingBeleggers() As Single Implements ITarieven.Pc_OverdrachtsbelastingBeleggers
        Get
            Return _Pc_OverdrachtsbelastingBeleggers
        End Get
    End Property

    Public ReadOnly Property Bd_OverdrachtsbelastingStartersVrijstelling() As Double Implements ITarieven.Bd_OverdrachtsbelastingStartersVrijstelling
        Get
            Return _Bd_OverdrachtsbelastingStartersVrijstelling
        End Get
    End Property

    Public ReadOnly Property Pc_ProvisieStarterslening() As Single Implements ITarieven.Pc_ProvisieStarterslening
        Get
            Return _Pc_ProvisieStarterslening
        End Get
    End Property

    Public ReadOnly Property Pc_StaatsRente() As Single Implements ITarieven.Pc_StaatsRente
        Get
            Return _Pc_StaatsRente
        End Get
    End Property

    ''' <summary>
    ''' Same exact-name scan of _Horizon as Pc_GemRendement, returning the stored standard
    ''' deviation; 0 when the name is not found.
    ''' </summary>
    Public ReadOnly Property Pc_StandaardDeviatie(ByVal Om_Naam_Portefeuille As String) As Double Implements ITarieven.Pc_StandaardDeviatie
        Get
            For lg_loop As Int16 = LBound(_Horizon) To UBound(_Horizon)
                If Om_Naam_Portefeuille = _Horizon(lg_loop).Om_PortOmschrijving Then
                    Return _Horizon(lg_loop).Pc_StandaardDev
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' The currency-risk figures come in pairs: a fund-number variant with the same 1-based shift
    ''' and bounds check as above, and a ByCode variant with the first-match scan on Om_Code. Both
    ''' give 0 when nothing matches.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoAandelen(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_ValutaRisicoAandelen
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_ValutaRisicoAandelen
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' First-match scan on Om_Code for the equity currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoAandelenByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_ValutaRisicoAandelenByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_ValutaRisicoAandelen
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Fund-number variant for the deposit currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoDeposito(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_ValutaRisicoDeposito
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_ValutaRisicoDeposito
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Code variant for the deposit currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoDepositoByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_ValutaRisicoDepositoByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_ValutaRisicoDeposito
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Fund-number variant for the emerging-markets currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoEmerging(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_ValutaRisicoEmerging
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_ValutaRisicoEmerging
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Code variant for the emerging-markets currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoEmergingByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_ValutaRisicoEmergingByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_ValutaRisicoEmerging
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Fund-number variant for the mixed currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoMix(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_ValutaRisicoMix
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_ValutaRisicoMix
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fund-number variant for the bond currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoObligatie(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_ValutaRisicoObligatie
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_ValutaRisicoObligatie
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Code variant for the bond currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoObligatieByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_ValutaRisicoObligatieByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_ValutaRisicoObligatie
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Fund-number variant for the real-estate currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoVastgoed(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_ValutaRisicoVastgoed
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_ValutaRisicoVastgoed
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Code variant for the real-estate currency-risk figure.
    ''' </summary>
    Public ReadOnly Property Pc_ValutaRisicoVastgoedByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_ValutaRisicoVastgoedByCode
        Get
            For lg_loop As Int16 = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(lg_loop).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(lg_loop).Pc_ValutaRisicoVastgoed
                End If
            Next
            Return 0.0#
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based fund-number lookup for the selling costs percentage.
    ''' </summary>
    Public ReadOnly Property Pc_Verkoopkosten(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_Verkoopkosten
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_Verkoopkosten
            Else
                Return 0.0#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based fund-number lookup, returning the stored example return Pc_Voorbeeld.
    ''' </summary>
    Public ReadOnly Property Pc_VoorbeeldRendement(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_VoorbeeldRendement
        Get
            cd_Fonds -= 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_Voorbeeld
            Else
                Return 0.0#
            End If
        End Get
    End Property

    Public ReadOnly Property Pc_WGA_2Mnd() As Single Implements ITarieven.Pc_WGA_2Mnd
        Get
            Return _Pc_WGA_2Mnd
        End Get
    End Property

    Public ReadOnly Property Pc_WGA_Na2Mnd() As Single Implements ITarieven.Pc_WGA_Na2Mnd
        Get
            Return _Pc_WGA_Na2Mnd
        End Get
    End Property

    Public ReadOnly Property Pc_Wia() As Single Implements ITarieven.Pc_Wia
        Get
            Return _Pc_Wia
        End Get
    End Property

    Public ReadOnly Property Bd_OuderenKortingMaxInkomen() As Double Implements ITarieven.Bd_OuderenKortingMaxInkomen
        Get
            Return _Bd_OuderenKortingMaxInkomen
        End Get
    End Property

    ''' <summary>
    ''' Builds up from the first threshold, caps at _Bd_Werkbonus, then subtracts a phase-out above
    ''' the second threshold and floors the result at 0. Index 0 of both threshold arrays holds the
    ''' build-up pair and index 1 the phase-out pair. Percentages are stored as whole numbers, hence
    ''' the division by 100.
    ''' </summary>
    Public ReadOnly Property Bd_Werkbonus(ByVal Inkomen As Double) As Double Implements ITarieven.Bd_Werkbonus
        Get
            ' Worked example with illustrative values of 10000 and 10 for pair 0, a cap of 500,
            ' and 20000 and 5 for pair 1, at an income of 25000: build-up is min(15000 × 10 / 100
            ' = 1500, 500) = 500, phase-out is 5000 × 5 / 100 = 250, result 250. At an income of
            ' 8000 both terms are 0, so the result is 0.
            Return Math.Max(Math.Min(Math.Max(Inkomen - _Bd_WerkbonusGrens(0), 0.0#) * _Pc_WerkbonusGrens(0) / 100.0#, _Bd_Werkbonus) - Math.Max(Inkomen - _Bd_WerkbonusGrens(1), 0.0#) * _Pc_WerkbonusGrens(1) / 100.0#, 0.0#)
        End Get
    End Property

    Public ReadOnly Property Jr_AfbouwHypRenteAftrek() As Integer Implements ITarieven.Jr_AfbouwHypRenteAftrek
        Get
            Return _Jr_AfbouwHypRenteAftrek
        End Get
    End Property
    Public ReadOnly Property Jr_AfbouwVersneldHypRenteAftrek() As Integer Implements ITarieven.Jr_AfbouwVersneldHypRenteAftrek
        Get
            Return _Jr_AfbouwVersneldHypRenteAftrek
        End Get
    End Property


    Public ReadOnly Property Pc_AfbouwHypRenteAftrek() As Single Implements ITarieven.Pc_AfbouwHypRenteAftrek
        Get
            Return _Pc_AfbouwHypRenteAftrek
        End Get
    End Property
    Public ReadOnly Property Pc_AfbouwVersneldHypRenteAftrek() As Single Implements ITarieven.Pc_AfbouwVersneldHypRenteAftrek
        Get
            Return _Pc_AfbouwVersneldHypRenteAftrek
        End Get
    End Property


    Public ReadOnly Property Pc_AfbouwHypRenteAftrekTot() As Single Implements ITarieven.Pc_AfbouwHypRenteAftrekTot
        Get
            Return _Pc_AfbouwHypRenteAftrekTot
        End Get
    End Property

    Public ReadOnly Property Pc_AfbouwHypRenteAftrekVanaf() As Single Implements ITarieven.Pc_AfbouwHypRenteAftrekVanaf
        Get
            Return _Pc_AfbouwHypRenteAftrekVanaf
        End Get
    End Property

    Public ReadOnly Property Jr_AfbouwNihilSchuldAftrek() As Integer Implements ITarieven.Jr_AfbouwNihilSchuldAftrek
        Get
            Return _Jr_AfbouwNihilSchuldAftrek
        End Get
    End Property

    Public ReadOnly Property Pc_AfbouwNihilSchuldAftrek() As Single Implements ITarieven.Pc_AfbouwNihilSchuldAftrek
        Get
            Return _Pc_AfbouwNihilSchuldAftrek
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidskortingLaagNa65() As Single Implements ITarieven.Pc_ArbeidskortingLaagNa65
        Get
            Return _Pc_ArbeidskortingLaagNa65
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidskortingHoogNa65() As Single Implements ITarieven.Pc_ArbeidskortingHoogNa65
        Get
            Return _Pc_ArbeidsKortingHoogNa65
        End Get
    End Property

#Region " Private procedures "

    ''' <summary>
    ''' Counts the whole years from datum1 to datum2, comparing month and day so the year only
    ''' counts once its anniversary has been reached. Only calendar fields are used; the time of day
    ''' is ignored.
    ''' </summary>
    Private Function GetLeeftijdInJaren(ByVal datum1 As Date, ByVal datum2 As Date) As Integer
        Dim leeftijdInJaren As Integer = 0

        ' Month × 100 + day turns each date into a comparable MMDD number. Example: datum1 15
        ' March 1960 gives 315 and datum2 10 March 2020 gives 310. Since 315 > 310, the result is
        ' 2020 − 1960 − 1 = 59. On the anniversary itself the values are equal, the year counts,
        ' and the result is 60.
        If datum1.Month * 100 + datum1.Day <= datum2.Month * 100 + datum2.Day Then
            leeftijdInJaren = datum2.Year - datum1.Year
        Else
            leeftijdInJaren = datum2.Year - datum1.Year - 1
        End If

        Return leeftijdInJaren
    End Function

    ''' <summary>
    ''' Copies one column of the current reader row into the ByRef target. The target's existing
    ''' value decides what default is written when the column is not in the result set.
    ''' </summary>
    Private Sub ReadFromDatareader(ByRef dataReader As OleDb.OleDbDataReader, ByVal columnName As String, ByRef localVariable As Object)
        Try
            ' The reader's Item lookup by name raises IndexOutOfRangeException for a column that
            ' does not exist, which is the only exception handled here. Any other exception
            ' propagates to the caller.
            localVariable = dataReader.Item(columnName)
        Catch ex As IndexOutOfRangeException
            ' Select Case True runs the first branch whose test holds. A target of the same
            ' runtime type as _Cd_Versie gets an empty string, and every other type, listed or
            ' not, gets 0.
            Select Case True
                Case localVariable.GetType Is _Bd_AanvCombinatieKorting.GetType
                    localVariable = 0
                Case localVariable.GetType Is _Dt_AOW_Toeslag.GetType
                    localVariable = 0
                Case localVariable.GetType Is _An_BasiskortingAfbouw.GetType
                    localVariable = 0
                Case localVariable.GetType Is _Pc_AanvCombinatieKorting.GetType
                    localVariable = 0
                Case localVariable.GetType Is _Cd_Versie.GetType
                    localVariable = ""
                Case Else
                    localVariable = 0
            End Select
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Finds the factor for an income, an age group and an interest rate in _Chf_Factor. Rows are
    ''' searched from the highest index down, and within the first qualifying row the income
    ''' thresholds are searched from the highest down. The factor of the first threshold not above
    ''' the income is returned; if no factor is found the result is 0.
    ''' </summary>
    Public Function GetPc_CHF_Factor(ByVal bd_Inkomen As Double, ByVal in_65 As Boolean, ByVal pc_Rente As Single) As Single Implements ITarieven.GetPc_CHF_Factor
        Dim lg_leeftijdloop As Int16
        Dim lg_Leeftijd As Byte
        Dim lg_inkomensrange As Int16
        Dim bd_FactorAangetroffen As Double = 0
        ' Negative incomes become 0 and the rest are rounded to a whole amount before they are
        ' compared with the thresholds.
        bd_Inkomen = Math.Round(Math.Max(bd_Inkomen, 0.0R))

        ' Only two age keys exist here: 65 when in_65 is set, otherwise 0, matched exactly against
        ' each row's Lft.
        lg_Leeftijd = CType(IIf(in_65, 65, 0), Byte)

        lg_leeftijdloop = UBound(_Chf_Factor)
        ' The loop ends as soon as the factor is non-zero, including the −1 marker set below, or
        ' when the index reaches the lower bound. The row at the lower bound itself is never
        ' examined.
        Do Until bd_FactorAangetroffen <> 0 Or lg_leeftijdloop <= LBound(_Chf_Factor)
            ' A row qualifies when its Lft equals the age key and the requested rate is strictly
            ' above the row's Pc_Rente; row 1 qualifies on age alone. Example with illustrative
            ' rows 1 to 3 for age 0 at rates 3, 4 and 5: a requested rate of 4.5 skips row 3 and
            ' uses row 2, and a rate of 2 falls through to row 1.
            If lg_Leeftijd = _Chf_Factor(lg_leeftijdloop).Lft And (pc_Rente > _Chf_Factor(lg_leeftijdloop).Pc_Rente Or lg_leeftijdloop = 1) Then
                lg_inkomensrange = UBound(_Chf_Factor(lg_leeftijdloop).Bd_Inkomen)
                ' Walks the row's income thresholds from the top down and stops at the first
                ' threshold the income reaches. As with the rows, the threshold at the lower bound
                ' is never compared.
                Do Until bd_FactorAangetroffen <> 0 Or lg_inkomensrange <= LBound(_Chf_Factor(lg_leeftijdloop).Bd_Inkomen)
                    If bd_Inkomen >= _Chf_Factor(lg_leeftijdloop).Bd_Inkomen(lg_inkomensrange) Then
                        bd_FactorAangetroffen = _Chf_Factor(lg_leeftijdloop).Pc_Factor(lg_inkomensrange)
                    Else
                        lg_inkomensrange -= 1
                    End If
                Loop
                ' A qualifying row that yields no factor, or a stored factor of 0, is marked −1.
                ' This stops the outer loop, so lower rows are not tried, and the final clamp
                ' turns the marker into 0.
                If bd_FactorAangetroffen = 0 Then bd_FactorAangetroffen = -1.0R
            Else
                'Op de exacte rente is geen factor aangetroffen: streep over de hele regel
                lg_leeftijdloop -= 1
            End If
        Loop

        ' Clamping at 0 also turns any negative stored factor into 0 before narrowing to Single.
        Return CType(Math.Max(bd_FactorAangetroffen, 0.0R), Single)
    End Function

    Public ReadOnly Property An_SVW_DagenUitkering() As Integer Implements ITarieven.An_SVW_DagenUitkering
        Get
            Return _An_SVW_DagenUitkering
        End Get
    End Property

    Public ReadOnly Property An_Loontijdvak_Dagen() As Integer Implements ITarieven.An_Loontijdvak_Dagen
        Get
            Return _An_Loondienstvak_Dagen
        End Get
    End Property

    ''' <summary>
    ''' Returns the percentage of a given income type and specification that counts for the test
    ''' income, for a company and arrangement. The result is 100 when no rule matches.
    ''' </summary>
    Public Function GetPc_InkomenMeetellen(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16, ByVal cd_Inkomensvorm As ENUM_InkomensvormType, ByVal cd_InkomenSpec As Int16) As Single Implements ITarieven.GetPc_InkomenMeetellen
        Dim lg_LoopRegel As Int16
        Dim lg_LoopInkomen As Int16
        Dim pc_Meetellen As Single = 100.0#
        Dim in_StoppenMetZoeken As Boolean = False

        ' Arrangement rows and their ToetsinkomenMeetellen entries are both scanned from index 1,
        ' so element 0 of each array is never read.
        For lg_LoopRegel = 1 To _Arrangementen.Length - 1
            ' A row applies when it is a generic "XX" row, or when it belongs to the requested
            ' company and either names the requested arrangement or has arrangement 0, which
            ' applies to all of that company's arrangements.
            If _Arrangementen(lg_LoopRegel).Cd_Mij = "XX" Or
               (_Arrangementen(lg_LoopRegel).Cd_Mij = cd_Mij And (_Arrangementen(lg_LoopRegel).Cd_Arrangement = cd_Arrangement Or _Arrangementen(lg_LoopRegel).Cd_Arrangement = 0)) Then
                If Not _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen Is Nothing Then
                    For lg_LoopInkomen = 1 To _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen.Length - 1
                        If _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen(lg_LoopInkomen).Cd_Inkomensvorm = cd_Inkomensvorm And _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen(lg_LoopInkomen).Cd_InkomenSpec = cd_InkomenSpec Then
                            pc_Meetellen = _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen(lg_LoopInkomen).Pc_Meetellen
                            ' A match in an "XX" row keeps the search going, so a later company
                            ' row can override it, while a match in a company row ends the search.
                            ' If several "XX" rows match, the last one wins unless a company match
                            ' follows.
                            If _Arrangementen(lg_LoopRegel).Cd_Mij <> "XX" Then in_StoppenMetZoeken = True
                            Exit For
                        End If
                    Next
                    If in_StoppenMetZoeken = True Then Exit For
                End If
            End If
        Next

        ' The 100 default means an income type without any rule counts in full.
        Return pc_Meetellen
    End Function

    ''' <summary>
    ''' Uses the same row selection, "XX" override and stop rule as GetPc_InkomenMeetellen, but
    ''' returns the matching entry's Om_Inkomensvorm description. The result is an empty string when
    ''' nothing matches.
    ''' </summary>
    Public Function GetOm_InkomenMeetellen(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16, ByVal cd_Inkomensvorm As ENUM_InkomensvormType, ByVal cd_InkomenSpec As Int16) As String Implements ITarieven.GetOm_InkomenMeetellen
        Dim lg_LoopRegel As Int16
        Dim lg_LoopInkomen As Int16
        Dim om_InkomenMeetellen As String = ""
        Dim in_StoppenMetZoeken As Boolean = False

        For lg_LoopRegel = 1 To _Arrangementen.Length - 1
            If _Arrangementen(lg_LoopRegel).Cd_Mij = "XX" Or (_Arrangementen(lg_LoopRegel).Cd_Mij = cd_Mij And (_Arrangementen(lg_LoopRegel).Cd_Arrangement = cd_Arrangement Or _Arrangementen(lg_LoopRegel).Cd_Arrangement = 0)) Then
                If Not _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen Is Nothing Then
                    For lg_LoopInkomen = 1 To _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen.Length - 1
                        If _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen(lg_LoopInkomen).Cd_Inkomensvorm = cd_Inkomensvorm And _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen(lg_LoopInkomen).Cd_InkomenSpec = cd_InkomenSpec Then
                            om_InkomenMeetellen = _Arrangementen(lg_LoopRegel).ToetsinkomenMeetellen(lg_LoopInkomen).Om_Inkomensvorm
                            If _Arrangementen(lg_LoopRegel).Cd_Mij <> "XX" Then in_StoppenMetZoeken = True
                            Exit For
                        End If
                    Next
                    If in_StoppenMetZoeken = True Then Exit For
                End If
            End If
        Next

        Return om_InkomenMeetellen
    End Function

    ''' <summary>
    ''' Picks the test method for a credit form with the same row selection as the income lookups:
    ''' "XX" rows give a default and the first matching company row decides. Only Cd_Kredietvorm is
    ''' compared within a row's Krediettoetsing entries, scanned from index 1.
    ''' </summary>
    Public Function Get_Toetsmethode(ByVal cd_Mij As String, ByVal cd_Arrangement As Int16, ByVal cd_Kredietvorm As ENUM_KredietvormType) As ENUM_ToetsmethodeType Implements ITarieven.Get_Toetsmethode
        Dim lg_LoopRegel As Int16
        Dim lg_LoopToets As Int16
        Dim lg_Toetsmethode As ENUM_ToetsmethodeType = ENUM_ToetsmethodeType.E_tmOnbekend
        Dim in_StoppenMetZoeken As Boolean = False

        For lg_LoopRegel = 1 To _Arrangementen.Length - 1
            If _Arrangementen(lg_LoopRegel).Cd_Mij = "XX" Or (_Arrangementen(lg_LoopRegel).Cd_Mij = cd_Mij And (_Arrangementen(lg_LoopRegel).Cd_Arrangement = cd_Arrangement Or _Arrangementen(lg_LoopRegel).Cd_Arrangement = 0)) Then
                If Not _Arrangementen(lg_LoopRegel).Krediettoetsing Is Nothing Then
                    For lg_LoopToets = 1 To _Arrangementen(lg_LoopRegel).Krediettoetsing.Length - 1
                        If _Arrangementen(lg_LoopRegel).Krediettoetsing(lg_LoopToets).Cd_Kredietvorm = cd_Kredietvorm Then
                            lg_Toetsmethode = _Arrangementen(lg_LoopRegel).Krediettoetsing(lg_LoopToets).Cd_Toetsmethode
                            If _Arrangementen(lg_LoopRegel).Cd_Mij <> "XX" Then in_StoppenMetZoeken = True
                            Exit For
                        End If
                    Next
                    If in_StoppenMetZoeken = True Then Exit For
                End If
            End If
        Next

        ' E_tmOnbekend is returned when no applicable row has an entry for the requested credit
        ' form.
        Return lg_Toetsmethode
    End Function
End Class
