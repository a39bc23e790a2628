' Stand-in for the outside XLicense library, which can't be had here: only the member that
' Queries uses.
Namespace Enums

    Public Enum ServerType
        Primary
    End Enum

End Namespace
