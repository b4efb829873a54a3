' Five status codes, numbered 0 to 4, passed to IWrapper.SetStatus.
Option Explicit On


Namespace Cyrilia.DraleRio

Public Enum ENUM_StatusUitnodiging
    E_stuOnbekend = 0
    E_stuNietGeopend = 1
    E_stuGeopend = 2
    E_stuIngevuld = 3
    E_stuGeimporteerd = 4
End Enum

End Namespace
