''' <summary>
''' Contract for posting RequestXML to URL in a chosen CharSet through an optional proxy, then
''' reading a message out of ResponseXML.
''' </summary>
Public Interface IWebCommunicator
    Property URL() As String
    Sub SetProxyAuthentication(ByVal URL As String, ByVal userName As String, ByVal passWord As String)
    Property CharSet() As String
    Property RequestXML() As String
    Property ResponseXML() As String
    Function Send(ByRef errorObject As ErrorClass) As Boolean
    Function ReadMailResponse(ByRef errorObject As ErrorClass) As String
End Interface
