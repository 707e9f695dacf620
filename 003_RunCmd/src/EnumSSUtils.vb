' Result codes for the SSUtils routines. SUCCESS is 0 and each later member counts up by one, so
' EX_GENERAL is 1 and EX_INVALID_PATH is 18.
Imports Microsoft.VisualBasic

Public Enum enumSSUtils
    SUCCESS = 0
    EX_GENERAL
    EX_NULL_REFERENCE
    EX_DIR_DELETE_FAILED
    EX_FILE_DELETE_FAILED
    EX_DIR_NOT_FOUND
    EX_FILE_EXISTS
    EX_FILE_WRITE
    EX_FILE_READ
    EX_FILE_NOT_FOUND
    EX_IDENTITY_EMPTY
    EX_AUTHENTICATION_FAILED
    EX_AUTHENTICATION_CANCELLED
    EX_NO_CONTACTS
    EX_INCORRECT_LENGTH
    EX_INCORRECT_ARRAY_TYPE
    EX_ACCESS_DENIED
    EX_DIRECTORY_EXISTS
    EX_INVALID_PATH
End Enum
