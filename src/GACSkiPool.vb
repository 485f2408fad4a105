' Maps rows of the ACSkiPool table, each linking a company code and an SDDomainOrg value to an
' issuing SDDomainEmit value, and answers lookups over them. Instance methods insert, delete or
' read a single row directly in the database. The shared lookups read a process-wide list in
' _allACSkiPool, which LoadAllSkiPool fills on first use and ResetAllSkiPool clears. SaveAll
' replaces a company's rows and reloads that list. Direct AddNew, Delete or DeleteAll calls leave
' the list unchanged until it is reset.
Imports System.Collections.Generic
Imports GBasic

Public Class GACSkiPool

    Private mvarCompanyCode As GBString = New GBString()
    Public Property CompanyCode() As GBString
        Get
            Return mvarCompanyCode
        End Get
        Set(value As GBString)
            mvarCompanyCode = value
        End Set
    End Property
    Private mvarSDDomainOrg As Short
    Public Property SDDomainOrg() As Short
        Get
            Return mvarSDDomainOrg
        End Get
        Set(value As Short)
            mvarSDDomainOrg = value
        End Set
    End Property
    Private mvarSDDomainEmit As Short
    Public Property SDDomainEmit() As Short
        Get
            Return mvarSDDomainEmit
        End Get
        Set(value As Short)
            mvarSDDomainEmit = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the INSERT from the current field values. When GCommit is set the statement runs
    ''' inside its own GGSDC transaction, whose end call receives the outcome. If the transaction
    ''' cannot begin, the query is skipped and False is returned.
    ''' </summary>
    Public Function AddNew(GCommit As Boolean) As Boolean
        Dim ret As Boolean = True
        Dim strsql As String = "INSERT INTO ACSkiPool (CompanyCode,SDDomainOrg,SDDomainEmit) VALUES (" &
                 mvarCompanyCode.VBtoSQL()
        strsql = strsql & "," & mvarSDDomainOrg.ToString()
        strsql = strsql & "," & mvarSDDomainEmit.ToString()
        strsql = strsql + ")"
        If GCommit Then
            ret = GGlobal.BeginTransactionGGSDC()
        End If
        If ret Then
            ret = GGlobal.MDB.ExecuteQuery(strsql)
        End If
        If GCommit Then
            GGlobal.EndTransactionGGSDC(ret)
        End If
        Return ret
    End Function

    Public Function Delete(GCommit As Boolean) As Boolean
        Dim ret As Boolean = True
        ' The company condition takes its comparison from VBtoSQLEgal, since no operator is
        ' written here. Rows are matched on company and SDDomainOrg only, so SDDomainEmit plays no
        ' part in which row is removed.
        Dim strsql As String = "DELETE FROM ACSkiPool WHERE CompanyCode " & mvarCompanyCode.VBtoSQLEgal()
        strsql = strsql & "AND SDDomainOrg = " & mvarSDDomainOrg.ToString()
        If GCommit Then
            ret = GGlobal.BeginTransactionGGSDC()
        End If
        If ret Then
            ret = GGlobal.MDB.ExecuteQuery(strsql)
        End If
        If GCommit Then
            GGlobal.EndTransactionGGSDC(ret)
        End If
        Return ret
    End Function


    ''' <summary>
    ''' Returns True whenever the query itself succeeds, even with no match. The fields are filled
    ''' only when exactly one row comes back; zero or several rows leave the object unchanged.
    ''' </summary>
    Public Function Find(CompanyCode As GBasic.GBString, OrgDomain As Short) As Boolean
        Dim strsql As String = "SELECT * FROM ACSkiPool WHERE CompanyCode " & CompanyCode.VBtoSQLEgal()
        strsql = strsql & "AND SDDomainOrg = " & OrgDomain.ToString()
        Dim rs As GBasic.GMDBResultSet = Nothing
        Dim Count As Integer
        If Not GGlobal.MDB.ExecuteQueryWithResult(strsql, rs, Count) Then Return False

        If Count = 1 Then
            Me.mvarCompanyCode.Value = CompanyCode.Value
            Me.mvarSDDomainOrg = OrgDomain
            Me.mvarSDDomainEmit = CType(rs.rdoColumns("SDDomainEmit").Value, Int16)
        End If
        rs.Close()

        Return True
    End Function

    ''' <summary>
    ''' Cached copy of the whole table. Nothing means not loaded yet, and every shared lookup loads
    ''' it on demand.
    ''' </summary>
    Private Shared _allACSkiPool As List(Of GACSkiPool) = Nothing

    Public Shared Sub ResetAllSkiPool()
        _allACSkiPool = Nothing
    End Sub

    ''' <summary>
    ''' Uses the MDB transaction rather than the GGSDC one. The company code is taken from the first
    ''' pool only, and all rows of that company are deleted before each pool is inserted with
    ''' GCommit False, so the inserts join the outer transaction. After the first failure no further
    ''' inserts run. An empty array changes nothing, and the cache is reloaded whatever the outcome.
    ''' </summary>
    Public Shared Function SaveAll(pools As GACSkiPool(), gcommit As Boolean) As Boolean
        Dim ret As Boolean = True
        If gcommit Then
            ret = GGlobal.MDB.BeginTransaction()
        End If
        ResetAllSkiPool()
        If ret AndAlso pools.Length > 0 Then
            ret = GACSkiPool.DeleteAll(New GBString(pools(0).CompanyCode.Value), False)
            For Each p As GACSkiPool In pools
                If ret Then ret = p.AddNew(False)
            Next
        End If
        If gcommit Then
            GGlobal.MDB.EndTransaction(ret)
        End If
        LoadAllSkiPool()
        Return ret
    End Function

    ''' <summary>
    ''' Collects every SDDomainOrg of the company whose issuing domain equals EmitDomain, in cache
    ''' order (company, then SDDomainOrg). Returns an empty array when none match.
    ''' </summary>
    Public Shared Function GetallOrgDomain(EmitDomain As Short, companyCode As String) As Short()
        Dim ret As List(Of Short) = New List(Of Short)
        If _allACSkiPool Is Nothing Then
            LoadAllSkiPool()
        End If

        For Each p As GACSkiPool In _allACSkiPool
            If p.CompanyCode.Value = companyCode AndAlso p.SDDomainEmit = EmitDomain Then
                ret.Add(p.SDDomainOrg)
            End If
        Next
        Return ret.ToArray()
    End Function

    ''' <summary>
    ''' Returns the company of the first cached row with this issuing domain, as a new GBString
    ''' rather than the cached instance. Returns Nothing when no row matches.
    ''' </summary>
    Public Shared Function GetFlexibleCompanyCode(EmitDomain As Short) As GBasic.GBString
        If _allACSkiPool Is Nothing Then
            LoadAllSkiPool()
        End If

        For Each p As GACSkiPool In _allACSkiPool
            If p.SDDomainEmit = EmitDomain Then
                Return New GBasic.GBString(p.CompanyCode.Value)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns -1 when the company has no row for this SDDomainOrg.
    ''' </summary>
    Public Shared Function GetEmitDomain(OrgDomain As Short, companyCode As String) As Short
        If _allACSkiPool Is Nothing Then
            LoadAllSkiPool()
        End If

        For Each p As GACSkiPool In _allACSkiPool
            If p.CompanyCode.Value = companyCode AndAlso p.SDDomainOrg = OrgDomain Then
                Return p.SDDomainEmit
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Distinct issuing domains of the company, in the order first met. Example: rows with 4, 2, 4
    ''' give {4, 2}.
    ''' </summary>
    Public Shared Function GetAllEmitDomain(CompanyCode As String) As Short()
        Dim ret As List(Of Short) = New List(Of Short)
        If _allACSkiPool Is Nothing Then
            LoadAllSkiPool()
        End If

        For Each p As GACSkiPool In _allACSkiPool
            If p.CompanyCode.Value = CompanyCode AndAlso Not ret.Contains(p.SDDomainEmit) Then
                ret.Add(p.SDDomainEmit)
            End If
        Next
        Return ret.ToArray()
    End Function

    ''' <summary>
    ''' If the query fails, the cache stays an empty list rather than Nothing. Lookups then return
    ''' empty results and do not retry until ResetAllSkiPool is called.
    ''' </summary>
    Private Shared Sub LoadAllSkiPool()
        Dim strsql As String
        strsql = "SELECT * FROM ACSkiPool ORDER BY CompanyCode, SDDomainOrg"

        _allACSkiPool = New List(Of GACSkiPool)
        Dim rs As GBasic.GMDBResultSet = Nothing
        If Not GGlobal.MDB.ExecuteQueryWithResultNoNbr(strsql, rs) Then Return

        While Not rs.EOF
            Dim p As GACSkiPool = New GACSkiPool
            p.SDDomainOrg = CType(rs.rdoColumns("SDDomainOrg").Value, Int16)
            p.SDDomainEmit = CType(rs.rdoColumns("SDDomainEmit").Value, Int16)
            p.CompanyCode.SQLToVB(rs.rdoColumns("CompanyCode").Value)

            _allACSkiPool.Add(p)
            rs.MoveNext()
        End While
        rs.Close()
    End Sub

    Public Shared Function DeleteAll(companyCode As GBasic.GBString, GCommit As Boolean) As Boolean
        Dim ret As Boolean = True
        Dim strsql As String = "DELETE FROM ACSkiPool WHERE CompanyCode " & companyCode.VBtoSQLEgal()
        If GCommit Then
            ret = GGlobal.BeginTransactionGGSDC()
        End If
        If ret Then
            ret = GGlobal.MDB.ExecuteQuery(strsql)
        End If
        If GCommit Then
            GGlobal.EndTransactionGGSDC(ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Example: a company with rows whose issuing domains are 2, 2 and 4 gives True; all rows with
    ''' 2 give False.
    ''' </summary>
    Public Shared Function MultiActivity(CompanyCode As String) As Boolean
        If _allACSkiPool Is Nothing Then
            LoadAllSkiPool()
        End If

        Dim firstEmitDomain As Short

        ' The reference domain comes from the first row of this company. The result is True if
        ' this company has any row whose issuing domain differs from it.
        Dim emitDomains As Short() = GetAllEmitDomain(CompanyCode)
        ' A company with no rows is never multi-activity.
        If emitDomains.Length = 0 Then Return False
        firstEmitDomain = emitDomains(0)

        For Each p As GACSkiPool In _allACSkiPool
            If p.CompanyCode.Value = CompanyCode AndAlso Not firstEmitDomain = p.SDDomainEmit Then
                Return True
            End If

        Next
        Return False
    End Function

End Class
