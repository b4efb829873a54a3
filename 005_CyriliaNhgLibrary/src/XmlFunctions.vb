''' <summary>
''' Reads and writes the text of a named child element found with SelectSingleNode, converting it to
''' string, number, date, integer or boolean. Text written with the base64 option gets a "base64"
''' attribute of "J", and the string reader and writer decode and re-encode such text as UTF-8. A
''' missing child yields the type's default value, or an empty string.
''' </summary>
Friend Module XmlFunctions

	''' <summary>
	''' The element is appended before its text is set; any exception is swallowed and reported only
	''' as a False result.
	''' </summary>
	Public Function Add_ElementAndValue(ByRef Document As System.Xml.XmlDocument, ByRef xParent As System.Xml.XmlElement, ByVal Om_ElementName As String, ByVal Om_ElementValue As String, Optional ByVal In_Base64 As Boolean = False) As Boolean
		Try
			Dim xElement As System.Xml.XmlElement = Document.CreateElement(Om_ElementName)
			xParent.AppendChild(xElement)
			If In_Base64 Then
				xElement.InnerText = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Om_ElementValue))
				xElement.SetAttribute("base64", "J")
			Else
				xElement.InnerText = Om_ElementValue
			End If
			Add_ElementAndValue = True
		Catch ex As Exception
			Add_ElementAndValue = False
		End Try
	End Function

	''' <summary>
	''' Reverses Add_ElementAndValue: text flagged "J" is Base64-decoded back to the UTF-8 string.
	''' </summary>
	Public Function Read_NodeAsString(ByRef xParent As System.Xml.XmlElement, ByVal Om_NodeName As String) As String
		Dim result As String = ""
		Dim xElement As System.Xml.XmlElement = xParent.SelectSingleNode(Om_NodeName)
		If xElement IsNot Nothing Then
			If xElement.GetAttribute("base64") = "J" Then
				result = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(xElement.InnerText))
			Else
				result = xElement.InnerText
			End If
		End If
		Return result
	End Function

	''' <summary>
	''' Only updates an existing element, never creates one, and keeps its encoding.
	''' </summary>
	Public Sub Write_NodeAsString(ByRef xParent As System.Xml.XmlElement, ByVal om_NodeName As String, ByVal value As String)
		Dim xElement As System.Xml.XmlElement = xParent.SelectSingleNode(om_NodeName)
		If xElement IsNot Nothing Then
			If xElement.GetAttribute("base64") = "J" Then
				xElement.InnerText = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(value))
			Else
				xElement.InnerText = value
			End If
		End If
	End Sub

	Public Function Read_NodeAsDouble(ByRef xParent As System.Xml.XmlElement, ByVal Om_NodeName As String) As Double
		Dim result As Double = 0
		Dim xElement As System.Xml.XmlElement = xParent.SelectSingleNode(Om_NodeName)
		If xElement IsNot Nothing Then
			' Dots become commas before CDbl, so "12.5" reads as 12.5 where the current culture
			' uses a decimal comma.
			result = CDbl(xElement.InnerText.Replace(".", ","))
		End If
		Return result
	End Function

	Public Function Read_NodeAsDate(ByRef xParent As System.Xml.XmlElement, ByVal Om_NodeName As String) As Date
		Dim result As Date
		Dim xElement As System.Xml.XmlElement = xParent.SelectSingleNode(Om_NodeName)
		If xElement IsNot Nothing Then
			' Empty or missing text leaves the default Date value.
			If xElement.InnerText <> "" Then
				result = CDate(xElement.InnerText)
			End If
		End If
		Return result
	End Function

	Public Function Read_NodeAsInteger(ByRef xParent As System.Xml.XmlElement, ByVal Om_NodeName As String) As Integer
		Dim result As Integer
		Dim xElement As System.Xml.XmlElement = xParent.SelectSingleNode(Om_NodeName)
		If xElement IsNot Nothing Then
			result = CInt(xElement.InnerText)
		End If
		Return result
	End Function

	Public Function Read_NodeAsBoolean(ByRef xParent As System.Xml.XmlElement, ByVal Om_NodeName As String) As Boolean
		Dim result As Boolean
		Dim xElement As System.Xml.XmlElement = xParent.SelectSingleNode(Om_NodeName)
		If xElement IsNot Nothing Then
			' Missing elements give False, so Nhg treats an absent starter or restschuld flag as
			' not set.
			result = CBool(xElement.InnerText)
		End If
		Return result
	End Function

End Module
