' Stores tariff parameters that callers set through properties and derives three values from them:
' a rounded fee for a loan amount, a percentage from a study-loan table chosen by interest rate
' and term, and a permitted percentage from one of four rate-by-income tables. The tables are
' shared state read by the two lookup functions, so they must be assigned before those functions
' run, because UBound fails on an unassigned array. Both lookups walk their arrays from the
' highest index down and take the first row whose threshold the input reaches, so each table is
' expected in ascending order.
Imports System.Runtime.InteropServices


''' <summary>
''' With ClassInterfaceType.None, COM clients reach only the INhgTarieven members. The table
''' properties and Bd_BorgtochtProvisie carry no Implements clause, so they are usable only from
''' .NET.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None)> _
    Public Class NhgTarieven
    Implements INhgTarieven

#Region "Structures"

    ''' <summary>
    ''' One row of a rate table. Bd_Inkomen and Pc_FinLast are parallel arrays: the percentage at
    ''' index i applies from the income at index i upward.
    ''' </summary>
    Public Structure FinLastStructure
        Public Pc_Rente As Single
        Public Bd_Inkomen() As Double
        Public Pc_FinLast() As Single
    End Structure

    ''' <summary>
    ''' One study-loan bracket. GetPc_Studielening picks the row by Pc_RenteVanaf only and returns
    ''' one of its two percentage columns.
    ''' </summary>
    Public Structure StudieleningStructure
        Public Pc_RenteVanaf As Single
        Public Pc_RenteTot As Single
        Public Pc_Studielening15jr As Single
        Public Pc_Studielening35jr As Single
    End Structure

#End Region

    Public Property Bd_MaxInkomenSRR() As Double Implements INhgTarieven.Bd_MaxInkomenSRR
        Get
            Return _Bd_MaxInkomenSRR
        End Get
        Set(ByVal value As Double)
            _Bd_MaxInkomenSRR = value
        End Set
    End Property

    ''' <summary>
    ''' The four FinLast tables are stored by reference, so later changes to the caller's array also
    ''' change the results of GetPc_Toegestane_FinLast.
    ''' </summary>
    Public Property FinLast() As FinLastStructure()
        Get
            Return _FinLast
        End Get
        Set(ByVal value As FinLastStructure())
            _FinLast = value
        End Set
    End Property

    Public Property FinLast65() As FinLastStructure()
        Get
            Return _FinLast65
        End Get
        Set(ByVal value As FinLastStructure())
            _FinLast65 = value
        End Set
    End Property

    Public Property FinLastBox3() As FinLastStructure()
        Get
            Return _FinLastBox3
        End Get
        Set(ByVal value As FinLastStructure())
            _FinLastBox3 = value
        End Set
    End Property

    Public Property FinLastBox365() As FinLastStructure()
        Get
            Return _FinLastBox365
        End Get
        Set(ByVal value As FinLastStructure())
            _FinLastBox365 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 for a zero or negative loan. Otherwise it adds the percentage part to the fixed
    ''' part and rounds to whole units, for example 100000 * 1 / 100 + 50 = 1050. Math.Round rounds
    ''' a .5 midpoint to the even number.
    ''' </summary>
    Public ReadOnly Property Bd_BorgtochtProvisie(ByVal Bd_Hypotheek As Double) As Double
        Get
            If Bd_Hypotheek > 0 Then
                Return Math.Round(((Bd_Hypotheek * _Pc_Provisie / 100) + _Bd_Provisie))
            Else
                Return 0
            End If
        End Get
    End Property

    Private _FinLast() As FinLastStructure
    ''' <summary>
    ''' _FinLastBox3 being set decides whether the Box3 tables are used at all. _FinLastBox365 is
    ''' never checked on its own.
    ''' </summary>
    Private _FinLast65(), _FinLastBox3(), _FinLastBox365() As FinLastStructure

    Private _Bd_MaxKosten As Double
    Private _Bd_MaxKostenEBV As Double
    Private _Bd_Provisie As Double
    Private _Pc_Provisie, _Pc_BijtelBestaand, _Pc_BijtelBestaandEBV, _Pc_BijtelNieuw, _Pc_BijtelNieuwEBV, _Pc_MaxAflosvrij, _Pc_Bijleenregeling As Single
    Private _Bd_VrijstellingEBV As Double
    Private _Bd_VrijstellingEnergieNeutraal As Double
    Private _Bd_VrijstellingNulOpDeMeter As Double
    Private _Bd_MaxKostenOversluiten As Double
    Private _Pc_OpslagWoonquote As Single
    Private _Bd_OpslagInkomenMin As Double
    Private _Bd_OpslagInkomenMax As Double
    Private _Bd_EbvInkomenMin As Double
    Private _Bd_MaxInkomenSRR As Double
    Private _In_AlimentatieAchteraf As Boolean
    Private _Pc_BijkomendeKosten As Single

    ''' <summary>
    ''' These scalar percentages are separate from the per-row columns in _Studielening, which is
    ''' what GetPc_Studielening reads.
    ''' </summary>
    Private _Pc_Studielening15jr As Single
    Private _Pc_Studielening35jr As Single
    Private _Studielening() As StudieleningStructure

    Public Property Pc_BijtelBestaand() As Single Implements INhgTarieven.Pc_BijtelBestaand
        Get
            Return _Pc_BijtelBestaand
        End Get
        Set(ByVal value As Single)
            _Pc_BijtelBestaand = value
        End Set
    End Property

    Public Property Pc_BijtelBestaandEBV() As Single Implements INhgTarieven.Pc_BijtelBestaandEBV
        Get
            Return _Pc_BijtelBestaandEBV
        End Get
        Set(ByVal value As Single)
            _Pc_BijtelBestaandEBV = value
        End Set
    End Property


    Public Property Pc_BijtelNieuw() As Single Implements INhgTarieven.Pc_BijtelNieuw
        Get
            Return _Pc_BijtelNieuw
        End Get
        Set(ByVal value As Single)
            _Pc_BijtelNieuw = value
        End Set
    End Property

    Public Property Pc_BijtelNieuwEBV() As Single Implements INhgTarieven.Pc_BijtelNieuwEBV
        Get
            Return _Pc_BijtelNieuwEBV
        End Get
        Set(ByVal value As Single)
            _Pc_BijtelNieuwEBV = value
        End Set
    End Property

    Public Property Pc_MaxAflosvrij() As Single Implements INhgTarieven.Pc_MaxAflosvrij
        Get
            Return _Pc_MaxAflosvrij
        End Get
        Set(ByVal value As Single)
            _Pc_MaxAflosvrij = value
        End Set
    End Property


    Public Property Pc_Bijleenregeling() As Single Implements INhgTarieven.Pc_Bijleenregeling
        Get
            Return _Pc_Bijleenregeling
        End Get
        Set(ByVal value As Single)
            _Pc_Bijleenregeling = value
        End Set
    End Property

    Public Property Bd_VrijstellingEBV() As Double Implements INhgTarieven.Bd_VrijstellingEBV
        Get
            Return _Bd_VrijstellingEBV
        End Get
        Set(ByVal value As Double)
            _Bd_VrijstellingEBV = value
        End Set
    End Property

    Public Property Bd_VrijstellingEnergieNeutraal() As Double Implements INhgTarieven.Bd_VrijstellingEnergieNeutraal
        Get
            Return _Bd_VrijstellingEnergieNeutraal
        End Get
        Set(ByVal value As Double)
            _Bd_VrijstellingEnergieNeutraal = value
        End Set
    End Property

    Public Property Bd_VrijstellingNulOpDeMeter() As Double Implements INhgTarieven.Bd_VrijstellingNulOpDeMeter
        Get
            Return _Bd_VrijstellingNulOpDeMeter
        End Get
        Set(ByVal value As Double)
            _Bd_VrijstellingNulOpDeMeter = value
        End Set
    End Property

    Public Property Bd_MaxKosten() As Double Implements INhgTarieven.Bd_MaxKosten
        Get
            Return _Bd_MaxKosten
        End Get
        Set(ByVal value As Double)
            _Bd_MaxKosten = value
        End Set
    End Property

    Public Property Bd_MaxKostenEBV() As Double Implements INhgTarieven.Bd_MaxKostenEBV
        Get
            Return _Bd_MaxKostenEBV
        End Get
        Set(ByVal value As Double)
            _Bd_MaxKostenEBV = value
        End Set
    End Property


    Public Property Bd_MaxKostenOversluiten() As Double Implements INhgTarieven.Bd_MaxKostenOversluiten
        Get
            Return _Bd_MaxKostenOversluiten
        End Get
        Set(ByVal value As Double)
            _Bd_MaxKostenOversluiten = value
        End Set
    End Property

    Public Property Pc_Provisie() As Single Implements INhgTarieven.Pc_Provisie
        Get
            Return _Pc_Provisie
        End Get
        Set(ByVal value As Single)
            _Pc_Provisie = value
        End Set
    End Property
    Public Property Bd_Provisie() As Double Implements INhgTarieven.Bd_Provisie
        Get
            Return _Bd_Provisie
        End Get
        Set(ByVal value As Double)
            _Bd_Provisie = value
        End Set
    End Property

    Public Property Pc_OpslagWoonquote() As Single Implements INhgTarieven.Pc_OpslagWoonquote
        Get
            Return _Pc_OpslagWoonquote
        End Get
        Set(ByVal value As Single)
            _Pc_OpslagWoonquote = value
        End Set
    End Property

    Public Property Bd_OpslagInkomenMin() As Double Implements INhgTarieven.Bd_OpslagInkomenMin
        Get
            Return _Bd_OpslagInkomenMin
        End Get
        Set(ByVal value As Double)
            _Bd_OpslagInkomenMin = value
        End Set
    End Property


    Public Property Bd_OpslagInkomenMax() As Double Implements INhgTarieven.Bd_OpslagInkomenMax
        Get
            Return _Bd_OpslagInkomenMax
        End Get
        Set(ByVal value As Double)
            _Bd_OpslagInkomenMax = value
        End Set
    End Property

    Public Property Bd_EbvInkomenMin() As Double Implements INhgTarieven.Bd_EbvInkomenMin
        Get
            Return _Bd_EbvInkomenMin
        End Get
        Set(ByVal value As Double)
            _Bd_EbvInkomenMin = value
        End Set
    End Property

    Public Property In_AlimentatieAchteraf() As Boolean Implements INhgTarieven.In_AlimentatieAchteraf
        Get
            Return _In_AlimentatieAchteraf
        End Get
        Set(ByVal value As Boolean)
            _In_AlimentatieAchteraf = value
        End Set
    End Property

    Public Property Pc_BijkomendeKosten() As Single Implements INhgTarieven.Pc_BijkomendeKosten
        Get
            Return _Pc_BijkomendeKosten
        End Get
        Set(ByVal value As Single)
            _Pc_BijkomendeKosten = value
        End Set
    End Property


    Public Property Pc_Studielening15jr() As Single Implements INhgTarieven.Pc_Studielening15jr
        Get
            Return _Pc_Studielening15jr
        End Get
        Set(ByVal value As Single)
            _Pc_Studielening15jr = value
        End Set
    End Property

    Public Property Pc_Studielening35jr() As Single Implements INhgTarieven.Pc_Studielening35jr
        Get
            Return _Pc_Studielening35jr
        End Get
        Set(ByVal value As Single)
            _Pc_Studielening35jr = value
        End Set
    End Property

    Public Property Studielening() As StudieleningStructure()
        Get
            Return _Studielening
        End Get
        Set(ByVal value As StudieleningStructure())
            _Studielening = value
        End Set
    End Property

    ''' <summary>
    ''' Scans the brackets from the highest index down and returns the first one whose Pc_RenteVanaf
    ''' is at or below pc_Rente. A term of 420 months (35 years) selects the 35-year column, and any
    ''' other term selects the 15-year column.
    ''' </summary>
    Public Function GetPc_Studielening(ByVal pc_Rente As Single, ByVal an_Mnd_Looptijd As Integer) As Single Implements INhgTarieven.GetPc_Studielening
        ' 0 is both the "not found" marker and the result returned when no bracket matches.
        Dim pc_Resultaat As Single = 0
        Dim s As Int16 = UBound(_Studielening)
        ' The loop stops before reaching the lowest index, so that row is never tested. A rate
        ' below every other bracket's start returns 0.
        Do While s > LBound(_Studielening) And pc_Resultaat = 0
            If pc_Rente >= _Studielening(s).Pc_RenteVanaf Then
                ' IIf evaluates both column reads. Its Object result is cast back to Single.
                pc_Resultaat = CType(IIf(an_Mnd_Looptijd = 420, _Studielening(s).Pc_Studielening35jr, _Studielening(s).Pc_Studielening15jr), Single)
                Exit Do
            Else
                s = s - 1
            End If
        Loop

        Return pc_Resultaat
    End Function

    ''' <summary>
    ''' Picks a table from the flags, finds the row for the rate, then the income step within that
    ''' row, and applies a correction and a floor of 1.
    ''' </summary>
    Public Function GetPc_Toegestane_FinLast(ByVal bd_Inkomen As Double, _
                                            ByVal in_Buitenlands As Boolean, _
                                            ByVal in_Consumptief As Boolean, _
                                            ByVal in_65 As Boolean, _
                                            ByVal pc_Rente As Single) As Double Implements INhgTarieven.GetPc_Toegestane_FinLast
        Dim bd_FinLast() As FinLastStructure
        Dim pc_Resultaat As Double = 0
        ' Negative incomes become 0 and fractions are rounded, so the income comparison uses whole
        ' amounts.
        bd_Inkomen = Math.Round(Math.Max(bd_Inkomen, 0))

        Dim in_BuitenlandsOfConsumptief As Boolean = in_Buitenlands Or in_Consumptief
        Dim in_Box3Geladen As Boolean = (Not _FinLastBox3 Is Nothing)

        ' Age takes priority. With in_65 set, the Box3-65 table is used only for foreign or
        ' consumptive cases when Box3 tables are loaded, and FinLast65 covers every other in_65
        ' case.
        If in_65 And in_BuitenlandsOfConsumptief And in_Box3Geladen Then
            bd_FinLast = _FinLastBox365
        ElseIf in_65 Then
            bd_FinLast = _FinLast65
        ElseIf in_BuitenlandsOfConsumptief And in_Box3Geladen Then
            bd_FinLast = _FinLastBox3
        Else
            bd_FinLast = _FinLast
        End If

        ' Example: rate rows starting at {0, 4, 5, 6} and pc_Rente 5.3. Row 3 is skipped because 6
        ' is above 5.3, and row 2 matches.
        Dim r As Int16 = UBound(bd_FinLast)
        Do While r > LBound(bd_FinLast) And pc_Resultaat = 0
            If pc_Rente >= bd_FinLast(r).Pc_Rente Then
                ' Example: incomes {0, 30000, 40000, 50000} and an income of 42000. Index 3 fails
                ' and index 2 matches, giving Pc_FinLast(2). As in the outer loop, the lowest
                ' index is never compared.
                Dim x As Int16 = UBound(bd_FinLast(r).Bd_Inkomen)
                Do While x > LBound(bd_FinLast(r).Bd_Inkomen) And pc_Resultaat = 0
                    If bd_Inkomen >= bd_FinLast(r).Bd_Inkomen(x) Then
                        pc_Resultaat = bd_FinLast(r).Pc_FinLast(x)
                    Else
                        x = x - 1
                    End If
                Loop
                ' If the income scan reached the bottom without a match, r is pushed below the
                ' lower bound to end the outer loop. Lower rate rows are not tried, and the result
                ' stays 0.
                If x = LBound(bd_FinLast(r).Bd_Inkomen) Then r = LBound(bd_FinLast) - 1
            Else
                r = r - 1
            End If
        Loop

        ' Without Box3 tables, foreign or consumptive cases are corrected by formula instead. For
        ' example, 30 with a rate of 5 becomes 30 - 8 - 0.1 = 21.9.
        If Not in_Box3Geladen Then
            If in_Buitenlands Or in_Consumptief Then pc_Resultaat = pc_Resultaat - (1.6 * pc_Rente) - 0.1
        End If

        ' Floors the result at 1. A lookup that found nothing, or a correction that went below 1,
        ' returns 1.
        Return Math.Max(pc_Resultaat, 1)
    End Function


End Class
