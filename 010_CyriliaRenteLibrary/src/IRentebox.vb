' Declares a COM-visible contract for rate lookups in which Initialize receives a connection
' string and most other members take a cd_Mij code, either as a single String or as a String
' array. Lookups return their results as a String, Single, Short, Integer, Boolean or Date.
' GetRentePc is the one Sub and hands back its three results through ByRef parameters. Many
' members end in optional parameters, reusing the defaults -32767 for cd_Bouwtype and -1 for
' pc_Marktwaarde and cd_Nhg.
Imports System.Runtime.InteropServices
''' <summary>
''' The Guid attribute fixes the interface identifier that COM clients bind to, so changing it
''' breaks existing COM callers even when every signature stays the same.
''' </summary>
<Guid("613E1EB0-80F5-39F6-A651-C2294327D824")> _
Public Interface IRentebox
	''' <summary>
	''' Inputs are ByVal while pc_Bovenmarge, pc_Ondermarge and pc_Rente are ByRef, so callers pass
	''' variables that the implementation fills. VB compiles optional default values into each
	''' calling assembly, so changing a default here has no effect on callers until they are
	''' recompiled.
	''' </summary>
	Sub GetRentePc(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short, ByVal cd_Rentevorm1 As Short, ByVal cd_Rentevorm2 As Short, ByVal pc_Executie As Single, ByVal cd_Soort As Short, ByVal an_Vast_Mnd As Short, ByVal an_Bedenk_Mnd As Short, ByVal pc_Bandbreedte As Single, ByRef pc_Bovenmarge As Single, ByRef pc_Ondermarge As Single, ByRef pc_Rente As Single, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal pc_Marktwaarde As Single = -1, Optional ByVal cd_Nhg As Short = -1)
	''' <summary>
	''' Unlike its neighbours, this member takes Integer and Int32 codes rather than Short, though
	''' the same -32767 default for cd_Bouwtype fits either type.
	''' </summary>
	Function GetRentevarianten(ByVal cd_Mij As String, ByVal cd_Arrangement As Integer, ByVal cd_Hypvorm As Integer, ByVal cd_Rentevorm As Integer, Optional ByVal cd_Bouwtype As Int32 = -32767, Optional ByVal cd_Modules As String = "") As String
	Function GetRentevastperiodes(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short, ByVal cd_Soort As Short, ByVal cd_Rentevorm1 As Short, ByVal cd_Rentevorm2 As Short, ByVal pc_Executie As Single, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal cd_Modules As String = "", Optional ByVal pc_Marktwaarde As Single = -1, Optional ByVal cd_Nhg As Short = -1) As String
	''' <summary>
	''' The cd_Mij array is passed ByRef, so an implementation could replace the caller's array
	''' reference, not only read or modify its elements.
	''' </summary>
	Function GetRentevastperiodesMeerdere(ByRef cd_Mij() As String, Optional ByVal cd_Aflosvorm As Integer = 0, Optional ByVal cd_Rentesoort As Integer = 0, Optional ByVal cd_Bouwtype As Int32 = -32767) As String
	Function GetPc_MaxExecutie(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short, ByVal cd_Soort As Short, ByVal cd_Rentevorm1 As Short, ByVal cd_Rentevorm2 As Short, Optional ByVal cd_Bouwtype As Short = -32767) As Single
	Function GetCd_Renteafspraak(ByVal cd_Mij As String, ByVal cd_Rentevorm As Short, ByVal cd_Rentesoort As Short) As Short
	Function GetCd_Rente(ByVal cd_Mij As String, ByVal cd_Rentevorm As Short, ByVal cd_RenteAfspraak As Short, ByVal cd_Hypvorm As Short) As Short
	''' <summary>
	''' Returns a String, while the related GetCd_Rente returns a Short, and its cd_RenteboxSoort is
	''' an Integer where GetOm_Renteafspraak takes a Short.
	''' </summary>
	Function GetCd_RenteMij(ByVal cd_Mij As String, ByVal cd_RenteboxSoort As Integer, ByVal cd_RenteAfspraak As Short) As String
	''' <summary>
	''' Returns an Integer, although every member that accepts cd_Hypvorm declares it as Short or
	''' Integer, so callers narrowing the result to Short rely on it staying within the Short range.
	''' </summary>
	Function GetCd_Hypvorm(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Aflosvorm As Short) As Integer
	Function HasCd_Hypvorm(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short) As Boolean
	Function HasToetsrente(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal an_Vast_Mnd As Short, ByVal in_NHG As Boolean, Optional ByVal cd_Hypvorm As Short = 0, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal Cd_Rentevorm As Short = 0) As Boolean
	Function HasRentes(ByVal cd_Mij As String, Optional ByVal cd_Arrangement As Short = 0, Optional ByVal cd_Hypvorm As Short = 0, Optional ByVal cd_RenteAfspraak As Short = 0, Optional ByVal cd_Rentevorm1 As Short = 0, Optional ByVal cd_Rentevorm2 As Short = 0, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal an_Vast_Mnd As Short = 0, Optional ByVal an_Bedenk_Mnd As Short = 0, Optional ByVal pc_Executie As Single = 0, Optional ByVal pc_Marktwaarde As Single = -1, Optional ByVal cd_Nhg As Short = -1) As Boolean
	Function GetMaatschappijen() As String
	''' <summary>
	''' cd_Mij is a ByRef String here, so an implementation can reassign the caller's variable.
	''' </summary>
	Function GetArrangementen(ByRef cd_Mij As String) As String
	''' <summary>
	''' The cd_Bouwtype default here is 0, not the -32767 used by the other members, so omitting it
	''' sends a different value.
	''' </summary>
	Function GetAflosvormen(ByRef cd_Mij() As String, Optional ByVal cd_Bouwtype As Short = 0, Optional ByVal cd_Arrangement As Short = 0) As String
	Function GetRentesoorten(ByRef cd_Mij() As String, Optional ByVal cd_Aflosvorm As Short = 0, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal cd_Arrangement As Short = 0) As String
	Function GetRentes(ByRef cd_Maatschappij() As String, ByVal cd_Aflosvorm As Short, ByVal cd_Rentesoort As Short, ByVal an_Rentevast As Short, ByVal an_Rentebedenk As Short, ByVal pc_Bandbreedte As Single, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal cd_Arrangement As Short = 0, Optional ByVal pc_Marktwaarde As Single = -1, Optional ByVal cd_Nhg As Short = -1) As String
	''' <summary>
	''' Returns a Date, unlike the String and numeric results of the other lookups.
	''' </summary>
	Function GetDt_IngangArrangement(ByVal cd_Mij As String, ByVal cd_Arrangement As Short) As Date
	''' <summary>
	''' Same signature as IRente.Initialize, so one VB method can implement both through a single
	''' Implements clause that lists both interfaces.
	''' </summary>
	Sub Initialize(ByVal connectionString As String)
	Function GetMarktwaardeKolommen(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short, ByVal cd_Renteafspraak As Short, ByVal cd_Rentevorm1 As Short, ByVal cd_Rentevorm2 As Short, Optional ByVal cd_Bouwtype As Short = -32767) As String
	Function GetOm_Renteafspraak(ByVal cd_Mij As String, ByVal cd_Rentevorm As Short, ByVal cd_Renteboxsoort As Short, ByVal cd_Hypvorm As Short) As String
	Function GetPc_MaxMarktwaarde(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short, ByVal cd_Soort As Short, ByVal cd_Rentevorm1 As Short, ByVal cd_Rentevorm2 As Short, Optional ByVal cd_Bouwtype As Short = -32767, Optional ByVal cd_Nhg As Short = -1) As Single
	''' <summary>
	''' Every parameter is required here, so callers must pass cd_Bouwtype, pc_Marktwaarde and
	''' cd_Nhg explicitly, for example -32767, -1 and -1 to match the defaults GetRentePc uses.
	''' </summary>
	Function GetRenteRisicoKlasse(ByVal cd_Mij As String, ByVal cd_Arrangement As Short, ByVal cd_Hypvorm As Short, ByVal cd_Rentevorm As Short, ByVal cd_Soort As Short, ByVal an_Vast_Mnd As Short, ByVal an_Bedenk_Mnd As Short, ByVal pc_Bandbreedte As Single, ByVal cd_Bouwtype As Short, ByVal pc_Marktwaarde As Single, ByVal cd_Nhg As Short) As String
End Interface
