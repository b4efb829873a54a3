' Adds the constructor's klantcode as a header to each request that DraleRio builds through
' GetWebRequest.
Option Explicit On

Imports BriraliaReferenceTest
Imports System.Net

Class WsClient
    Inherits DraleRio


    Dim m_Klantcode As String

    Public Sub New(ByVal klantcode As String)
        m_Klantcode = klantcode
    End Sub

    Protected Overrides Function GetWebRequest(ByVal url As Uri) As WebRequest
        Dim oRequest As WebRequest

        oRequest = MyBase.GetWebRequest(url)

        ' Fills in the current security context's default credentials only when the base request
        ' has none.
        If oRequest.Credentials Is Nothing Then oRequest.Credentials = CredentialCache.DefaultCredentials


        oRequest.Headers("klantcode") = m_Klantcode

        Return oRequest
    End Function

End Class
