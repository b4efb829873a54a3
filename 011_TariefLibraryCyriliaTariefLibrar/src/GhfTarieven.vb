Imports System.Runtime.InteropServices

''' <summary>
''' The GHF norms of one norm period (Tbl_GhfTarieven), filled by Tarieven.ReadFromDatabase and
''' reached through Tarieven.Ghf.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None)> _
Public Class GhfTarieven
    Implements IGhfTarieven

    Public Property Pc_MaxOnderpand As Single Implements IGhfTarieven.Pc_MaxOnderpand
    Public Property Pc_MaxOnderpandEBV As Single Implements IGhfTarieven.Pc_MaxOnderpandEBV
    Public Property Bd_VrijstellingEBV As Double Implements IGhfTarieven.Bd_VrijstellingEBV
    Public Property Bd_VrijstellingEnergieNeutraal As Double Implements IGhfTarieven.Bd_VrijstellingEnergieNeutraal
    Public Property Bd_EbvInkomenMin As Double Implements IGhfTarieven.Bd_EbvInkomenMin
    Public Property Pc_OpslagWoonquoteTweeverdieners As Single Implements IGhfTarieven.Pc_OpslagWoonquoteTweeverdieners

End Class
