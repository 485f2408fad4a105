' Stand-in for the maker's GBasic assembly: its enums.
Namespace GBasic

    Public Module GDeclaration

        ''' <summary>
        ''' Error levels. The library names them in several spellings; each spelling is one of four
        ''' levels: information, warning, error and fatal.
        ''' </summary>
        Public Enum EErrorLevel
            EEL0 = 0
            WARNING = 1
            ErrorL_Warning = 1
            ElError = 2
            [ERROR] = 2
            Error_Bad = 2
            ERR_ERROR = 2
            ESError = 2
            EEStop = 2
            ElFatal = 3
            ERRORLEVEL_FATAL = 3
        End Enum

        ''' <summary>
        ''' The engine behind a connection; it decides how a Boolean is written in SQL.
        ''' </summary>
        Public Enum EDBDriverType
            EDBUnknown = 0
            EDBAccess = 1
            EDBSQLServer = 2
        End Enum

        Public Enum EDBJob
            ModeInteractive = 0
            ModeBatch = 1
        End Enum

        Public Enum EInitMessages
            EIMDB = 1
        End Enum

    End Module

End Namespace
