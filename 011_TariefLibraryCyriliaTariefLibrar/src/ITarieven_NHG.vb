' Declares COM-visible rate and credit-testing contracts. Each interface carries a fixed Guid from
' System.Runtime.InteropServices, so COM clients bind to a stable interface identity. INhgTarieven
' and IGhfTarieven expose rates as Single, amounts as Double and switches as Boolean, plus two
' calculation functions. IKredietgrens describes a minimum–maximum band per product code.
' IKredietnorm bundles a lender's income-testing settings and hands out those bands through
' GetKredietgrens. No implementation is declared here, so what each member returns depends
' entirely on the implementing class.
Imports System.Runtime.InteropServices

' ===============================================
' INhgTarieven
' ===============================================

<Guid("BE354AD5-6201-4d2c-BC68-8E3EE3F533E2")> _
Public Interface INhgTarieven

    Property Pc_BijtelBestaand() As Single
    Property Pc_BijtelBestaandEBV() As Single
    Property Pc_BijtelNieuw() As Single
    Property Pc_BijtelNieuwEBV() As Single
    Property Pc_MaxAflosvrij() As Single
    Property Pc_Bijleenregeling() As Single
    ''' <summary>
    ''' Bd_VrijstellingEBV, Bd_VrijstellingEnergieNeutraal and Bd_EbvInkomenMin also appear on
    ''' IGhfTarieven, so a class implementing both interfaces must map each pair in its own
    ''' Implements clause.
    ''' </summary>
    Property Bd_VrijstellingEBV() As Double
    Property Bd_VrijstellingEnergieNeutraal() As Double
    Property Bd_VrijstellingNulOpDeMeter() As Double
    Property Bd_MaxKosten() As Double
    Property Bd_MaxKostenEBV() As Double
    Property Bd_MaxKostenOversluiten() As Double
    Property Pc_Provisie() As Single
    Property Bd_Provisie() As Double

    ''' <summary>
    ''' Income is a Double, the rate a Single, and three Boolean switches sit between them; a swap
    ''' of those three flags still compiles, so callers must keep this order.
    ''' </summary>
    Function GetPc_Toegestane_FinLast(ByVal bd_Inkomen As Double, ByVal in_Buitenlands As Boolean, ByVal in_Consumptief As Boolean, ByVal in_65 As Boolean, ByVal pc_Rente As Single) As Double

    Property Pc_OpslagWoonquote() As Single
    Property Bd_OpslagInkomenMin() As Double
    Property Bd_OpslagInkomenMax() As Double
    Property Bd_EbvInkomenMin() As Double
    Property Bd_MaxInkomenSRR() As Double

    Property In_AlimentatieAchteraf() As Boolean

    Property Pc_BijkomendeKosten() As Single
    Property Pc_Studielening15jr() As Single
    Property Pc_Studielening35jr() As Single
    ''' <summary>
    ''' The term is counted in months, as in Tarieven, which compares it against 35 * 12 = 420.
    ''' </summary>
    Function GetPc_Studielening(ByVal pc_Rente As Single, ByVal an_Mnd_Looptijd As Integer) As Single

End Interface


' ===============================================
' IGhfTarieven  
' ===============================================

<Guid("9864F0CE-4A3F-4754-82A4-9EF06C208B8C")> _
Public Interface IGhfTarieven

    Property Pc_MaxOnderpand() As Single
    Property Pc_MaxOnderpandEBV() As Single
    Property Bd_VrijstellingEBV() As Double
    Property Bd_VrijstellingEnergieNeutraal() As Double
    Property Bd_EbvInkomenMin() As Double
    Property Pc_OpslagWoonquoteTweeverdieners() As Single

End Interface


' ===============================================
' IKredietgrens 
' ===============================================

''' <summary>
''' Specificeert de toegelaten grens van kredieten per product per huishouden.
''' </summary>
<Guid("5DDC97E4-6F41-45f8-AAE3-8130DFB34C81")> _
Public Interface IKredietgrens
    ''' <summary>
    ''' Holds the same kind of product code that IKredietnorm.GetKredietgrens takes as its
    ''' cd_Product argument.
    ''' </summary>
    Property Cd_Product() As Integer

    Property Bd_Minimum() As Double

    Property Bd_Maximum() As Double
End Interface

' ===============================================
' IKredietnorm
' ===============================================

''' <summary>
''' Specificeert de wijze van toetsing in relatie tot een bepaald huishouden.
''' </summary>
<Guid("5DDC97E4-6F41-45f8-AAE3-8130DFB34C80")> _
Public Interface IKredietnorm

    Property Cd_Mij() As String

    Property Pc_OverwerkMeetellen() As Single


    Property Cd_TijdelijkDienstverband() As ENUM_TijdelijkDienstverbandType

    Property In_OndernemingMeetellen() As Boolean

    Property Cd_WiaUitkering() As ENUM_WiaUitkeringType


    ''' <summary>Percentage Wia-uitkering dat meetelt in het toetsinkomen.</summary>
    ''' <returns>Het % wia-uitkering dat meetelt.</returns>
    Property Pc_WiaUitkering() As Single

    Property In_KoopwoningMinimaalBasishuur() As Boolean
    Property Bd_HuurlastMinimaal() As Double

    Property Cd_AfrondingLeefnorm() As ENUM_AfrondingLeefnormType

    ''' <summary>
    ''' Returns the class Kredietgrens, not the IKredietgrens interface declared above.
    ''' </summary>
    Function GetKredietgrens(ByVal cd_Product As Integer) As Kredietgrens

    Property Pc_WgaUitkering() As Single
    Property Pc_IvaUitkering() As Single
    Property Pc_WazUitkering() As Single

End Interface
