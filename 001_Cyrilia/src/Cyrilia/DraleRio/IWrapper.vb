' Declares the operations a wrapper exposes, under a fixed COM interface Guid. Every method
' reports success as a Boolean and returns error text through the ByRef om_Errors string that ends
' its parameter list. Where a method yields data, it comes back as an XML string through a second
' ByRef parameter. Klantcode is a read-write string property that implementations hold.
Option Explicit On

Imports System.Runtime.InteropServices

Namespace Cyrilia.DraleRio

''' <summary>
''' The fixed Guid keeps the interface identity stable for COM clients, so changing it breaks
''' callers built against it.
''' </summary>
<Guid("21D4D140-BAC7-47d6-98A2-6687E3C990EE")> _
Public Interface IWrapper

    Property Klantcode() As String

    Function SendUitnodiging(ByVal om_UitnodigingXml As String, ByRef om_Errors As String) As Boolean

    Function GetStatussen(ByVal om_UitnodigingenXml As String, ByRef om_StatussenXml As String, ByRef om_Errors As String) As Boolean

    Function GetAdviesAdviseur(ByVal om_OpenAdviesXml As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean

    Function RemoveUitnodiging(ByVal uit_Guid As String, ByRef om_Errors As String) As Boolean

    Function SetStatus(ByVal uit_Guid As String, ByVal cd_Status As ENUM_StatusUitnodiging, ByRef om_Errors As String) As Boolean

    Function GetKantoorKeySet(ByVal om_Kantoorcode As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean

    Function GetSessionKey(ByVal om_Klantcode As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean

    ''' <summary>
    ''' Takes the session key and key set as plain strings, together with om_FileName and
    ''' om_Doelmap; details of the outcome come back in om_ResultaatXml.
    ''' </summary>
    Function DownloadDocument(ByVal om_SessionKey As String, ByVal om_KeySet As String, ByVal om_LicCode As String, ByVal om_UitnodigingId As String, ByVal om_DocumentId As String, ByVal om_FileName As String, ByVal om_Doelmap As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean

    ''' <summary>
    ''' Returns only success and error text, with no result XML.
    ''' </summary>
    Function DecryptFile(ByVal om_FileName As String, ByVal om_KeySet As String, ByVal om_Key As String, ByRef om_Errors As String) As Boolean

    Function DownloadOverzichtAdviseur(ByVal om_UitnodigingId As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean

    Function DownloadOverzichtKlant(ByVal om_UitnodigingId As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean

    Function GetDocumentenOverzicht(ByVal om_UitnodigingId As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean
End Interface

End Namespace
