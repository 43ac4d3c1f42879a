' Shared constants for product identifiers, a user-count range, file-opening mode codes and the
' maximum claim value for fee calculation. Because the module is Friend, only this assembly can
' reference them.
Imports System.Runtime.CompilerServices

''' <summary>
''' Marked Obsolete with neither a message nor the error flag, so any remaining reference still
''' compiles and only raises a warning.
''' </summary>
<Obsolete>
Friend Module Const_ra

    Public Const intervall = 10000

    Public Const RA_ID = "SELVOLIO Windows"
    Public Const JUNIOR_ID = "SELVOLIO Economy"
    Public Const RA_FIRM_ID = "SELVOLIO Software GmbH"

    Public Const MIN_USER = 1
    Public Const MAX_USER = 250

    ''' <summary>
    ''' Konstanten zur Dateiöffnung
    ''' </summary>
    Public Const APPEND_EXCLUSIVE = 7

    ''' <summary>
    ''' The opening codes, APPEND_EXCLUSIVE included, use each number from 1 to 19 exactly once, so
    ''' each code names one mode and a new mode needs a number outside that range.
    ''' </summary>
    Public Const INPUT_EXCLUSIVE = 1
    Public Const INPUT_SHARED = 2
    Public Const OUTPUT_EXCLUSIVE = 8

    Public Const BINARY_READ_EXCLUSIVE = 3
    Public Const BINARY_READ_SHARED = 4
    Public Const BINARY_WRITE_EXCLUSIVE = 9
    Public Const BINARY_WRITE_SHARED = 10
    Public Const BINARY_READ_WRITE_EXCLUSIVE = 11
    Public Const BINARY_READ_WRITE_SHARED = 12

    Public Const RANDOM_READ_EXCLUSIVE = 5
    Public Const RANDOM_READ_SHARED = 6
    Public Const RANDOM_WRITE_EXCLUSIVE = 13
    Public Const RANDOM_WRITE_SHARED = 14
    Public Const RANDOM_READ_WRITE_EXCLUSIVE = 15
    Public Const RANDOM_READ_WRITE_SHARED = 16

    Public Const RANDOM_READ_WRITE_LOCK_WRITE = 18
    Public Const RANDOM_WRITE_LOCK_WRITE = 19
    Public Const BINARY_READ_WRITE_LOCK_WRITE = 17

    ''' <summary>
    ''' Gebührenrechnung: maximaler Streitwert
    ''' </summary>
    Public Const GCDMAXRVGSTREITWERT As Double = 30000000
End Module
