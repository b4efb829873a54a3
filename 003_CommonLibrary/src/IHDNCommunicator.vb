''' <summary>
''' Declares the contract for an error record that holds a number and a description, and the
''' contract for a component that works with files through the Wesly client and posts BX messages.
''' Every function takes an ErrorClass by reference to receive failure details and returns a Boolean
''' for success.
''' </summary>
Public Interface IErrorClass
    Property Number() As Integer
    Property Description() As String
End Interface

Public Interface IHDNCommunicator
    Property WeslyClientPath() As String
    Function IsWeslyAvailable(ByRef errorObject As ErrorClass) As Boolean
    Function WeslyHDNSend(ByRef errorObject As ErrorClass, ByVal bestandnaam As String) As Boolean
    ''' <summary>
    ''' The number of messages received comes back through aantalBerichten.
    ''' </summary>
    Function WeslyHDNReceiveFrom(ByRef errorObject As ErrorClass, ByVal bronNode As Long, ByVal bestandnaam As String, ByRef aantalBerichten As Long) As Boolean
    Function WeslyHDNValidate(ByRef errorObject As ErrorClass, ByVal bestandnaam As String) As Boolean
    ''' <summary>
    ''' The node number comes back through the ByRef string.
    ''' </summary>
    Function WeslyHDNGetNodeNumber(ByRef errorObject As ErrorClass, ByRef nodenummer As String) As Boolean
    Function WeslyHDNIsCertActive(ByRef errorObject As ErrorClass) As Boolean
    ''' <summary>
    ''' The state is read back as a string but set as a ServiceStatus value.
    ''' </summary>
    Function GetWeslyServiceState(ByRef errorObject As ErrorClass, ByRef serviceState As String) As Boolean
    Function SetWeslyServiceState(ByRef errorObject As ErrorClass, ByVal servicestate As ServiceStatus) As Boolean
    ''' <summary>
    ''' Writes HDNData into the named directory and file; inclusiefSBFFile decides whether an SBF
    ''' file is written as well.
    ''' </summary>
    Function MakeHDNFile(ByRef errorObject As ErrorClass, ByVal directorynaam As String, ByVal bestandstitel As String, ByVal HDNData As String, ByVal inclusiefSBFFile As Boolean) As Boolean
    Function SendBXBericht(ByRef errorObject As ErrorClass, ByVal BXbericht As String, ByVal URL As String, ByVal licentieCode As String, ByRef response As String) As Boolean

    Enum ServiceStatus
        ServiceStart = 0
        ServiceStop = 1
    End Enum
End Interface
