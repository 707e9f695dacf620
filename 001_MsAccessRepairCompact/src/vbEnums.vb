Public Module vbEnums
    ''' <summary>
    ''' Values match SSUtils.Errors by position, so each code indexes its message; 0 means success.
    ''' </summary>
    Public Enum enumSSUtils
        SUCCESS = 0
        EX_GENERAL = 1
        EX_NULL_REFERENCE = 2
        EX_DIR_DELETE_FAILED = 3
        EX_FILE_DELETE_FAILED = 4
        EX_DIR_NOT_FOUND = 5
        EX_FILE_EXISTS = 6
        EX_FILE_WRITE = 7
        EX_FILE_READ = 8
        EX_FILE_NOT_FOUND = 9
        EX_IDENT_EMPTY = 10
        EX_AUTH_FAILED = 11
        EX_AUTH_CANCELLED = 12
        EX_NO_CONTACTS = 13
        EX_INCORRECT_LENGTH = 14
        EX_INCORRECT_ARRAY_TYPE = 15
        EX_ACCESS_DENIED = 16
        EX_DIRECTORY_EXISTS = 17
        EX_INVALID_PATH = 18
    End Enum

    ''' <summary>
    ''' Sources of a machine key, in the order GetUniqueMachineKey() tries them (0 to 4).
    ''' </summary>
    Public Enum enumUniqueMachineKey
        UMK_DIG_PROD_ID = 0
        UMK_PROD_ID = 1
        UMK_PROC_ID = 2
        UMK_MAC_ADDR = 3
        UMK_MACHINE_NAME = 4
    End Enum

    'Replacement utility string comparison types
    Public Enum enumCompareType
        ''' <summary>
        ''' The only type ReplaceStringInBinaryArray converts.
        ''' </summary>
        ctUTF8 = 0
    End Enum

End Module
