' Keeps each company's supported chip types in the SupportedChipType table and falls back to the
' device's default chips when the table gives nothing usable. SaveAll replaces a company's rows,
' optionally inside its own transaction, and first clears the per-company cache in Proxy. GetAll
' reads one company's rows, and GetAllForAllCompanies reads the distinct types across companies,
' which it skips under DTA access control. Proxy keeps the last company's array and a byte copy of
' the all-companies list in shared fields.
Imports GDevice.GDeclaration

Public Class GSupportedChipType
    Public CompanyCode As String
    Public ChipType As GDevice.GDeclaration.EChipType

    ''' <summary>
    ''' With GCommit True the method opens and ends its own transaction. With False it runs inside
    ''' the caller's transaction and only reports success. An empty chipTypes array deletes the
    ''' company's rows and returns True, after which GetAll returns the device defaults.
    ''' </summary>
    Public Shared Function SaveAll(ByVal companyCode As String, ByVal chipTypes As EChipType(), ByVal GCommit As Boolean) As Boolean
        ' Cleared before writing so a cached array for this company is not served after its rows
        ' change.
        Proxy.ResetProxy()

        If GCommit Then
            If Not BeginTransactionGGSDC() Then
                Return False
            End If
        End If
        Dim sqlString As String
        ' The text stops at the column name, so VBtoSQLEgal supplies the comparison together with
        ' the quoted value.
        sqlString = "DELETE FROM SupportedChipType WHERE CompanyCode" & GBasic.GBString.VBtoSQLEgal(companyCode)
        If (MDB.ExecuteQuery(sqlString)) Then
            ' The loop variable is Integer, so each enum value is written as its number.
            For Each ct As Integer In chipTypes
                sqlString = "INSERT INTO SupportedChipType (CompanyCode, ChipType) VALUES(" & GBasic.GBString.VBtoSQL(companyCode) & "," & ct.ToString() & ")"
                ' A failed insert jumps to Exit_Function, which ends the transaction with False
                ' instead of True when this method opened it.
                If Not MDB.ExecuteQuery(sqlString) Then
                    GoTo Exit_Function
                End If
            Next
            If (GCommit) Then
                EndTransactionGGSDC(True)
            End If
            Return True
        End If

Exit_Function:
        If (GCommit) Then
            EndTransactionGGSDC(False)
        End If
        Return False
    End Function

    '--------------------------------------------------------------------------------------------------
    ' Load with a CompanyCode 
    '--------------------------------------------------------------------------------------------------
    Public Shared Function GetAll(ByVal companyCode As String) As EChipType()
        ' Nothing (query failed) and an empty array (no rows) both lead to the defaults.
        Dim saveChips As EChipType() = GetAll_(companyCode)
        If Not saveChips Is Nothing AndAlso saveChips.Length > 0 Then
            Return saveChips
        End If

        Return GDeviceGDevGlobal_definst.GDev.GetDefaultChips()
    End Function

    ' return nothing when no chip are defined
    Private Shared Function GetAll_(ByVal companyCode As String) As EChipType()
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim sqlString As String = "SELECT * FROM SupportedChipType WHERE CompanyCode" & GBasic.GBString.VBtoSQLEgal(companyCode)
        ' A failed query returns Nothing. No rows give an empty array, which callers treat the
        ' same way.
        If Not MDB.ExecuteQueryWithResultNoNbr(sqlString, RS) Then
            Return Nothing
        End If

        Dim chips As New List(Of EChipType)
        While Not RS.EOF()
            Dim chip As EChipType = CType(RS.rdoColumns("ChipType").Value, Integer)
            chips.Add(chip)
            RS.MoveNext()
        End While
        RS.Close()
        Return chips.ToArray
    End Function

    Public Shared Function GetAllForAllCompanies() As EChipType()
        If GAccessControl.CurrentAccessControlType = GAccessControl.AccessControlTypeEnum.DTA Then
            Return GDeviceGDevGlobal_definst.GDev.GetDefaultChips()
        End If

        Dim saveChips As EChipType() = GetAllForAllCompanies_()
        If Not saveChips Is Nothing AndAlso saveChips.Length > 0 Then
            Return saveChips
        End If

        Return GDeviceGDevGlobal_definst.GDev.GetDefaultChips()
    End Function

    ' return nothing when no chip are defined
    Private Shared Function GetAllForAllCompanies_() As EChipType()
        Dim RS As GBasic.GMDBResultSet = Nothing
        ' DISTINCT lists a type shared by several companies once.
        Dim sqlString As String = "SELECT DISTINCT ChipType FROM SupportedChipType"
        If Not MDB.ExecuteQueryWithResultNoNbr(sqlString, RS) Then
            Return Nothing
        End If

        Dim chips As New List(Of EChipType)
        While Not RS.EOF()
            Dim chip As EChipType = CType(RS.rdoColumns("ChipType").Value, Integer)
            chips.Add(chip)
            RS.MoveNext()
        End While
        RS.Close()
        Return chips.ToArray
    End Function

    Public Class Proxy
        Private Shared SavCompanyCode As String
        Private Shared SavCompanyChips As EChipType()

        Private Shared SavAllCompaniesChips As Byte()

        Public Shared Sub ResetProxy()
            SavCompanyCode = Nothing
            SavCompanyChips = Nothing
        End Sub

        ''' <summary>
        ''' Only the most recent company is cached. Asking for A, then B, then A again reads the
        ''' table three times.
        ''' </summary>
        Public Shared Function GetAll(ByVal companyCode As String) As EChipType()
            If companyCode <> SavCompanyCode Then
                SavCompanyCode = companyCode
                SavCompanyChips = GSupportedChipType.GetAll(companyCode)
            End If
            Return SavCompanyChips
        End Function

        Public Shared Function GetAllForAllCompanies() As Byte()
            ' Built on the first call and kept afterwards. ResetProxy does not clear this array.
            If SavAllCompaniesChips Is Nothing Then
                Dim eChips() As EChipType
                eChips = GSupportedChipType.GetAllForAllCompanies()
                ReDim SavAllCompaniesChips(eChips.Length - 1)
                For i As Integer = 0 To eChips.Length - 1
                    ' Each chip type value must lie in 0 to 255 for the Byte conversion to
                    ' succeed.
                    SavAllCompaniesChips(i) = CType(eChips(i), Byte)
                Next
            End If
            Return SavAllCompaniesChips
        End Function

    End Class

End Class
