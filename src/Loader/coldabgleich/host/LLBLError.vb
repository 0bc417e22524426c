' Error codes; AllOk, with value zero, is the only member.
Namespace Loader.coldabgleich.host
Public Enum LLBLError
    AllOk = 0
End Enum
End Namespace
