' Stand-in for the maker's GBasic assembly: its enums.
Namespace GBasic

    Public Module GDeclaration

        ''' <summary>
        ''' Error levels: information, warning, error and fatal.
        ''' </summary>
        Public Enum EErrorLevel
            ElInformation = 0
            ElWarning = 1
            ElError = 2
            ElFatal = 3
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
