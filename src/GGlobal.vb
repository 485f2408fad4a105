' Holds module-wide instances shared by the program, including the database, messaging and ACSki
' handlers. Thin wrappers start and end transactions on MDB.
Option Strict Off
Option Explicit On
Imports GBasic
Friend Module GGlobal
    Public GSDControlI As GGSDControl
    Public GSD370I As GGSD370
    Public GSDHS2I As GGSDHS2
    Public InitOk As Boolean
    Public MDB As GMDB
    Public MMessage As GMMessage
    Public MACSki As GMACSki
    Public MSD370 As GMSD370
    ''' <summary>
    ''' Native Windows Sleep, which blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Public Function BeginTransactionGGSDC() As Boolean
        BeginTransactionGGSDC = GGlobal.MDB.BeginTransaction()
    End Function
    ''' <summary>
    ''' Result is passed straight to MDB.EndTransaction, and its return value is handed back.
    ''' </summary>
    Public Function EndTransactionGGSDC(ByRef Result As Boolean) As Boolean
        EndTransactionGGSDC = GGlobal.MDB.EndTransaction(Result)
    End Function
End Module
