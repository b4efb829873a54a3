Imports System.Runtime.InteropServices

''' <summary>
''' The credit norm of one lender (Tbl_Mij_Kredietnorm) with its credit limits per product
''' (Tbl_Mij_Kredietgrens), as Tarieven.GetKredietNorm returns it.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None)> _
Public Class Kredietnorm
    Implements IKredietnorm

    ''' <summary>
    ''' Starts empty and only grows through Add_Kredietgrens. Nothing removes entries, so several
    ''' limits for the same product can pile up. Callers read it only through GetKredietgrens.
    ''' </summary>
    Private _Kredietgrenzen As New List(Of Kredietgrens)

    Public Property Cd_Mij As String Implements IKredietnorm.Cd_Mij
    Public Property Pc_OverwerkMeetellen As Single Implements IKredietnorm.Pc_OverwerkMeetellen
    Public Property Cd_TijdelijkDienstverband As ENUM_TijdelijkDienstverbandType Implements IKredietnorm.Cd_TijdelijkDienstverband
    Public Property In_OndernemingMeetellen As Boolean Implements IKredietnorm.In_OndernemingMeetellen
    Public Property Cd_WiaUitkering As ENUM_WiaUitkeringType Implements IKredietnorm.Cd_WiaUitkering
    Public Property Pc_WiaUitkering As Single Implements IKredietnorm.Pc_WiaUitkering
    Public Property In_KoopwoningMinimaalBasishuur As Boolean Implements IKredietnorm.In_KoopwoningMinimaalBasishuur
    Public Property Bd_HuurlastMinimaal As Double Implements IKredietnorm.Bd_HuurlastMinimaal
    Public Property Cd_AfrondingLeefnorm As ENUM_AfrondingLeefnormType Implements IKredietnorm.Cd_AfrondingLeefnorm
    Public Property Pc_WgaUitkering As Single Implements IKredietnorm.Pc_WgaUitkering
    Public Property Pc_IvaUitkering As Single Implements IKredietnorm.Pc_IvaUitkering
    Public Property Pc_WazUitkering As Single Implements IKredietnorm.Pc_WazUitkering

    ''' <summary>
    ''' Appends without checking for a duplicate product or that the minimum is at most the maximum,
    ''' so the order of calls decides which limit lookups return.
    ''' </summary>
    Public Sub Add_Kredietgrens(ByVal cd_Product As Integer, ByVal bd_Minimum As Double, ByVal bd_Maximum As Double)
        _Kredietgrenzen.Add(New Kredietgrens With {.Cd_Product = cd_Product, .Bd_Minimum = bd_Minimum, .Bd_Maximum = bd_Maximum})
    End Sub

    ''' <summary>
    ''' The first limit for the product, or Nothing when the lender has none.
    ''' </summary>
    Public Function GetKredietgrens(ByVal cd_Product As Integer) As Kredietgrens Implements IKredietnorm.GetKredietgrens
        ' List.Find scans in insertion order. When a product was added twice, the later entry is
        ' never returned.
        Return _Kredietgrenzen.Find(Function(k) k.Cd_Product = cd_Product)
    End Function

End Class

''' <summary>
''' One product's minimum and maximum amount, created by Add_Kredietgrens. With
''' ClassInterfaceType.None, COM clients reach it only through IKredietgrens.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None)> _
Public Class Kredietgrens
    Implements IKredietgrens

    ''' <summary>
    ''' The key GetKredietgrens compares with the exact cd_Product passed in; there is no range or
    ''' fallback matching.
    ''' </summary>
    Public Property Cd_Product As Integer Implements IKredietgrens.Cd_Product
    Public Property Bd_Minimum As Double Implements IKredietgrens.Bd_Minimum
    Public Property Bd_Maximum As Double Implements IKredietgrens.Bd_Maximum

End Class
