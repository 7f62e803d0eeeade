' Shared license-manager constants, such as required runtime and container version strings, plus
' enums for file-lock ownership and license borrow type.
Namespace LicenseManager
    Friend Module Definitions
        Public Const Localhost As String = "localhost"

        Public Const RequiredRuntimeVersion As String = "6.10.2000.202"
        Public Const RequiredCmContainerVersion As String = "3.0"
    End Module
End Namespace

''' <summary>
''' Both lock enums share identical values, so casting through Integer maps each member to its
''' same-named member in the other enum.
''' </summary>
Public Enum enumFileLock
    [Fault] = -1
    [Nobody] = 0
    [CurrentUser] = 1
    [OtherUser] = 2
End Enum

Public Enum enumFileLockProcessId
    [Fault] = -1
    [Nobody] = 0
    [CurrentUser] = 1
    [OtherUser] = 2
End Enum

Namespace LicenseManager
    Public Enum CmLicenseBorrowType
        StandardLicense = 0
        BorrowServer = 1
        BorrowClient = 2
    End Enum
End Namespace
