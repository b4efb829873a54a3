''' <summary>
''' Describes, under a fixed COM interface identifier, a GHF calculation whose inputs and results
''' are all properties: amounts, percentages, month and year counts, and flags, several indexed by
''' applicant id (Anv_Id), by year (Jaar) or by both. A caller supplies the tariff set through the
''' write-only Tarieven property, fills the inputs and invokes Init and Calc, while Bd_Ghf_Factor,
''' Pc_Ghf_Factor and Bd_ConsumptiefInkomen can only be read back.
''' </summary>
<System.Runtime.InteropServices.Guid("BB872806-5518-3367-9E03-4CCEBB65FA5C")>
Public Interface IGhf
	WriteOnly Property Tarieven As TariefLibrary.Cyrilia.TariefLibrary.Tarieven
	Property An_ExtraAflossing As Short
	Property An_Mnd_Looptijd As Short
	Property An_Rentevast As Short
	ReadOnly Property Bd_Ghf_Factor As Double
	Property Bd_Consumptief As Double
	ReadOnly Property Bd_ConsumptiefInkomen As Double
	Property Bd_Erfpacht As Double
	Property Bd_ExtraAflossing As Double
	Property Bd_GewensteHypotheek As Double
	''' <summary>
	''' Indexed first by applicant id, then by year, the same pair of indexes INhg.Bd_Inkomen takes.
	''' </summary>
	Property Bd_Inkomen(ByVal Anv_Id As Short, ByVal Jaar As Short) As Double
	Property Bd_MaxHypotheek As Double
	Property Bd_OverigeLasten(ByVal Jaar As Short) As Double
	Property Bd_Toegestane_Jaarlast(ByVal Jaar As Short) As Double
	Property Bd_Vermogen(ByVal Anv_Id As Short) As Double
	Property In_BuitenlandsInkomen(ByVal Anv_Id As Short) As Boolean
	Property Leeftijd(ByVal Anv_Id As Short) As Short
	ReadOnly Property Pc_Ghf_Factor As Double
	Property Pc_Ghf_Toetsrente As Single
	Property Pc_Consumptief As Single
	Property Pc_Staatsrente As Single
	Property Pc_Toetsrente As Single
	Property Pc_Woonquote As Single
	Property Jr_Zwaarst As Byte
	Property In_VermogenAchteraf As Boolean
	Property Cd_Energieklasse As Integer
	Property In_LaagsteInkomenMeenemen As Boolean
	Sub Init()
	Sub Calc()
	Property In_ErfpachtAchteraf As Boolean
	Property Lt_Pensioen(ByVal Anv_Id As Short) As Short
	Property In_AlimentatieAchteraf As Boolean
	WriteOnly Property Bd_OndergrensWoonquoteTweeverdieners As Double
	Property Pc_VermogenMeetellen As Single
	Property In_Box3Bruteren As Boolean
	Property Bd_MaandlastRestschuld As Double
	Property An_RestschuldMnd As Short
	Property Bd_Restschuld As Double
	Property Lt_AOW(ByVal Anv_Id As Short) As Short
	Property Cd_Financiering As Integer
	Property In_OpslagWoonquote As Boolean
End Interface
