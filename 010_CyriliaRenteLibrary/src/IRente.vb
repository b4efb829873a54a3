''' <summary>
''' Declares a contract with an Initialize sub that takes a connection string, two String-returning
''' lookups keyed on cd_Mij and cd_Hypvorm, and ExtractRente, which returns a Single and takes six
''' arguments ByRef so an implementation can write back to the caller's variables.
''' </summary>
Public Interface IRente
	Function GetRenteVarianten(ByVal cd_Mij As String, ByVal cd_Hypvorm As Short) As String
	Function GetRentevastperiodes(ByVal cd_Mij As String, ByVal cd_Hypvorm As Short, ByVal cd_RenteSoort As Short, Optional ByVal om_Sql_Condition As String = "") As String
	Function ExtractRente(ByVal cd_Mij As String, ByRef pc_Marktwaarde As Single, ByRef in_NHG As Boolean, ByRef cd_Hypvorm As Short, ByRef cd_RenteSoort As Short, ByRef an_Vast_Mnd As Short, ByRef an_Bedenk_Mnd As Short) As Single
	Sub Initialize(ByVal connectionString As String)
End Interface
