Imports System.Runtime.InteropServices

''' <summary>
''' The jaarruimte percentages of the fiscal year (Tbl_Jaarruimte), reached through
''' Tarieven.Jaarruimte.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.None)> _
Public Class Jaarruimte
    Implements IJaarruimte

    Public Property Pc_Premiegrondslag As Single Implements IJaarruimte.Pc_Premiegrondslag
    Public Property Pc_Pensioenaangroei As Single Implements IJaarruimte.Pc_Pensioenaangroei

End Class
