' Stores and reads ACSki reference data: companies, sections, customer types and validities. Each
' method builds SQL text from an object's fields and runs it through GGlobal.MDB. Every write
' method follows one pattern. When GCommit is True it opens a transaction with
' BeginTransactionGGSDC, runs its statement only if that succeeded, and hands the outcome to
' EndTransactionGGSDC. When GCommit is False it runs inside whatever transaction the caller holds.
' Find methods fill ByRef arguments from the result set, record misses on
' GGlobal.GSDControlI.Error, and close the result set before returning. Every method reports
' failure through a False return.
#Region "Imports"
Imports System.Data.SqlClient
Imports GSDControl.GDeclaration
#End Region

Partial Friend Class GMACSki

#Region "Dim"
  Dim CustomerTypeResult As GBasic.GMDBResultSet
  Dim ValidityResult As GBasic.GMDBResultSet
  Dim CustomerTypeLinkResult As GBasic.GMDBResultSet
  Dim ValidityLinkResult As GBasic.GMDBResultSet
  Dim BarCodeResult As GBasic.GMDBResultSet
  Dim TicketResult As GBasic.GMDBResultSet

#End Region

#Region "Gestion des sociétés ACSki"

  ''' <summary>
  ''' Inserts one ACSkiCompany row. SDCompanyCode is concatenated as a raw number, while each text
  ''' field passes through VBtoSQL so it is written as an SQL literal. If BeginTransactionGGSDC
  ''' fails, Result is already False, so the INSERT is skipped and the same EAddNewCompany
  ''' information-level error is initialised as for a failed statement.
  ''' </summary>
  Public Function AddNewCompany(ByVal ACSkiCompany As GACSkiCompany, ByVal GCommit As Boolean) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True

    ' Ajout de la fiche
    SqlCmd = " INSERT INTO ACSkiCompany (SDCompanyCode,GCompanyCode,MoreInfoPhotoControl_Code,MoreInfoPhotoControl_CompanyCode,WebServerName,DAZServer,DAZDatabase)"
    SqlCmd &= " VALUES (" & ACSkiCompany.SDCompanyCode
    SqlCmd &= "," & ACSkiCompany.GCompanyCode.VBtoSQL()
    SqlCmd &= "," & ACSkiCompany.MoreInfoPhotoControl_Code.VBtoSQL()
    SqlCmd &= "," & ACSkiCompany.MoreInfoPhotoControl_CompanyCode.VBtoSQL()
    SqlCmd &= "," & ACSkiCompany.WebServerName.VBtoSQL()
    SqlCmd &= "," & ACSkiCompany.DAZServer.VBtoSQL()
    SqlCmd &= "," & ACSkiCompany.DAZDatabase.VBtoSQL()
    SqlCmd &= ")"
    ' With GCommit False no transaction is opened here, so the statement joins the caller's
    ' transaction and the caller is responsible for ending it.
    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If

    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SqlCmd)
    End If

    ' This is reached even when the begin call or the statement failed. It receives Result, so one
    ' call closes the transaction for both outcomes.
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EAddNewCompany, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "AddNewCompany", "", "", 0, "")
    Return (Result)
  End Function

  ''' <summary>
  ''' Updates the company row matched on GCompanyCode. GCompanyCode is the key and is not in the SET
  ''' list, so it cannot be changed here, while SDCompanyCode is overwritten. A failure is reported
  ''' only through the return value; no error is initialised.
  ''' </summary>
  Public Function UpdateCompany(ByVal ACSkiCompany As GACSkiCompany, ByVal GCommit As Boolean) As Boolean
    Dim SQLcmd As String
    Dim Result As Boolean = True

    SQLcmd = " UPDATE ACSkiCompany SET "
    ' - Modification de la société ACSki
    SQLcmd &= " SDCompanyCode = " & ACSkiCompany.SDCompanyCode.ToString
    SQLcmd &= ", MoreInfoPhotoControl_Code=" & ACSkiCompany.MoreInfoPhotoControl_Code.VBtoSQL()
    SQLcmd &= ", MoreInfoPhotoControl_CompanyCode=" & ACSkiCompany.MoreInfoPhotoControl_CompanyCode.VBtoSQL()
    SQLcmd &= ", WebServerName=" & ACSkiCompany.WebServerName.VBtoSQL()
    SQLcmd &= ", DAZServer=" & ACSkiCompany.DAZServer.VBtoSQL()
    SQLcmd &= ", DAZDatabase=" & ACSkiCompany.DAZDatabase.VBtoSQL()
    ' VBtoSQLEgal supplies both the comparison and the value, which is why no "=" follows the
    ' column name.
    SQLcmd &= " WHERE GCompanyCode" & ACSkiCompany.GCompanyCode.VBtoSQLEgal

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If

    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If

    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function

  ''' <summary>
  ''' Deletes the company row only when both SDCompanyCode and GCompanyCode match the stored row.
  ''' Both arguments are ByRef but neither is assigned. A failure initialises EDeleteCompany.
  ''' </summary>
  Public Function DeleteCompany(ByRef ACSkiCompany As GACSkiCompany, ByRef GCommit As Boolean) As Boolean
    Dim SQLcmd As String
    Dim Result As Boolean = True

    SQLcmd = " DELETE FROM ACSkiCompany"
    SQLcmd &= " WHERE SDCompanyCode=" & ACSkiCompany.SDCompanyCode
    SQLcmd &= " AND GCompanyCode" & ACSkiCompany.GCompanyCode.VBtoSQLEgal

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If

    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EDeleteCompany, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "DeleteCompany", "", "", 0, "")

    Return (Result)
  End Function

  ''' <summary>
  ''' Loads the company whose GCompanyCode matches. The object is filled whenever NbEnreg is
  ''' non-zero, from the row the result set is positioned on, and zero rows forces False. On failure
  ''' only Class, Method and Info of the shared error object are set, with the searched code as
  ''' Info, instead of a full Init.
  ''' </summary>
  Public Function FindACSkiCompany(ByVal GCompanyCode As GBasic.GBString, ByRef ACSkiCompany As GACSkiCompany) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    SqlCmd = "SELECT * FROM ACSkiCompany WHERE GCompanyCode" & GCompanyCode.VBtoSQLEgal

    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

    If NbEnreg <> 0 Then
      InitACSkiCompany(ACSkiCompany, TmpResult)
    Else
      Result = False
    End If

    If Result = False Then
      GGlobal.GSDControlI.Error.Class = "GMACSki"
      GGlobal.GSDControlI.Error.Method = "FindCompanySD"
      GGlobal.GSDControlI.Error.Info = GCompanyCode.Value
    End If

    ' The result set is closed on every path, including misses, so no reader is left open after
    ' the method returns.
    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function

  ''' <summary>
  ''' Looks up ACSkiPool by SDDomainEmit equal to SDCompanyCode and returns that row's CompanyCode
  ''' through the ByRef GCompanyCode, converted by GBString.ConvertFromSQL. When no row matches,
  ''' GCompanyCode is left as it was and Info holds the searched number.
  ''' </summary>
  Public Function FindCompanyG7(ByRef SDCompanyCode As Integer, ByRef GCompanyCode As String) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    Result = True
    SqlCmd = "SELECT * FROM ACSkiPool WHERE SDDomainEmit=" & SDCompanyCode

    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

    If NbEnreg <> 0 Then
      GCompanyCode = GBasic.GBString.ConvertFromSQL(TmpResult.rdoColumns("CompanyCode").Value)
    Else
      Result = False
    End If

    If Result = False Then
      GGlobal.GSDControlI.Error.Class = "GMACSki"
      GGlobal.GSDControlI.Error.Method = "FindCompanyG7"
      GGlobal.GSDControlI.Error.Info = SDCompanyCode
    End If

    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function

  ''' <summary>
  ''' Copies the current result-set row into the company object. SDCompanyCode takes the raw column
  ''' value, while each GBString field calls SQLToVB with the column object, so the conversion from
  ''' the database value happens inside the field type. It must only be called on a positioned row,
  ''' as FindACSkiCompany does after checking NbEnreg.
  ''' </summary>
  Private Sub InitACSkiCompany(ByVal ACSkiCompany As GACSkiCompany, ByVal Result As GBasic.GMDBResultSet)
    ACSkiCompany.SDCompanyCode = Result.rdoColumns("SDCompanyCode").Value
    ACSkiCompany.GCompanyCode.SQLToVB(Result.rdoColumns("GCompanyCode"))

    ACSkiCompany.MoreInfoPhotoControl_Code.SQLToVB(Result.rdoColumns("MoreInfoPhotoControl_Code"))
    ACSkiCompany.MoreInfoPhotoControl_CompanyCode.SQLToVB(Result.rdoColumns("MoreInfoPhotoControl_CompanyCode"))
    ACSkiCompany.WebServerName.SQLToVB(Result.rdoColumns("WebServerName"))
    ACSkiCompany.DAZServer.SQLToVB(Result.rdoColumns("DAZServer"))
    ACSkiCompany.DAZDatabase.SQLToVB(Result.rdoColumns("DAZDatabase"))
  End Sub
#End Region

#Region "Gestion des liens domaine - sections pour ACSki"

  ''' <summary>
  ''' Removes every row of ACSkiDomainLinks with no filter. A failure is only returned and is not
  ''' recorded on the error object.
  ''' </summary>
  Public Function DeleteAllDomainLinks(ByRef GCommit As Boolean) As Boolean
    Dim SQLcmd As String
    Dim Result As Boolean = True

    SQLcmd = "DELETE FROM ACSkiDomainLinks"

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function
#End Region

#Region "Gestion des sections ACSKi"

  ''' <summary>
  ''' Removes every ACSkiSection row with no filter. A failure initialises EDeleteAllSection.
  ''' </summary>
  Public Function DeleteAllSection(ByRef GCommit As Boolean) As Boolean
    Dim SQLcmd As String
    Dim Result As Boolean = True

    SQLcmd = "DELETE FROM ACSkiSection"

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EDeleteAllSection, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "DeleteAllSection", "", "", 0, "")

    Return (Result)
  End Function

  ''' <summary>
  ''' Inserts one section, with SDCode concatenated as a number and SDLabel rendered through
  ''' VBtoSQL.
  ''' </summary>
  Public Function AddNewSection(ByRef ACSkiSection As GACSkiSection, ByRef GCommit As Boolean) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True

    SqlCmd = "INSERT INTO ACSkiSection (SDCode,SDLabel)"
    SqlCmd &= " VALUES (" & ACSkiSection.SDCode
    SqlCmd &= "," & ACSkiSection.SDLabel.VBtoSQL()
    SqlCmd &= ")"

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SqlCmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EAddNewSection, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "AddNewSection", "", "", 0, "")

    Return (Result)
  End Function

  ''' <summary>
  ''' Requires exactly one matching row, so both zero rows and duplicates return False and record
  ''' EFindSection. SDLabel is set through .Value directly, not through SQLToVB as in the other
  ''' readers.
  ''' </summary>
  Public Function FindSection(ByRef SDCode As Integer, ByRef ACSkiSection As GACSkiSection) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    SqlCmd = "SELECT SDCode, SDLabel FROM ACSkiSection WHERE SDCode=" & SDCode
    ' And does not short-circuit, so NbEnreg = 1 is evaluated even when the query call itself
    ' failed. The combined value is False in either case.
    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg) And NbEnreg = 1
    If Result = True Then
      ACSkiSection.SDCode = TmpResult.rdoColumns("SDCode").Value
      ACSkiSection.SDLabel.Value = TmpResult.rdoColumns("SDLabel").Value
    Else
      GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                     MyDomain, Error_Renamed.EFindSection, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                     "GMACSki", "FindSection", "", "", 0, "")
    End If

    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function
#End Region

#Region "Gestion des types de domaine des clients ACSki"

  ''' <summary>
  ''' Inserts a customer type under the caller-supplied SDInternalRef; no key is generated here.
  ''' SDDomainCode is cast to Integer so it is written as a number. A failure is only returned.
  ''' </summary>
  Public Function AddNewCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True

    SqlCmd = " INSERT INTO ACSkiCustomerType (SDInternalRef,SDDomainCode,SDCode,SDRightCode,SDLabel,UserType)"
    SqlCmd &= " VALUES (" & ACSkiCustomerType.SDInternalRef
    SqlCmd &= "," & CType(ACSkiCustomerType.SDDomainCode, Integer)
    SqlCmd &= "," & ACSkiCustomerType.SDCode.VBtoSQL()
    SqlCmd &= "," & ACSkiCustomerType.SDRightCode
    SqlCmd &= "," & ACSkiCustomerType.SDLabel.VBtoSQL()
    ' UserType goes through the shared GBIntNullable.VBtoSQL helper instead of plain
    ' concatenation, unlike the other numeric fields.
    SqlCmd &= "," & GBasic.GBIntNullable.VBtoSQL(ACSkiCustomerType.UserType)
    SqlCmd &= ")"

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SqlCmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function

  ''' <summary>
  ''' Rewrites every non-key column of the customer type row selected by SDInternalRef;
  ''' SDInternalRef itself cannot change here.
  ''' </summary>
  Public Function UpdateCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
    Dim SQLCmd As String
    Dim Result As Boolean = True

    SQLCmd = " UPDATE ACSkiCustomerType SET "
    SQLCmd &= " SDDomainCode = " & CType(ACSkiCustomerType.SDDomainCode, Integer)
    SQLCmd &= ", SDCode=" & ACSkiCustomerType.SDCode.VBtoSQL()
    SQLCmd &= ", SDRightCode= " & ACSkiCustomerType.SDRightCode
    SQLCmd &= ", SDLabel=" & ACSkiCustomerType.SDLabel.VBtoSQL()
    SQLCmd &= ", UserType=" & GBasic.GBIntNullable.VBtoSQL(ACSkiCustomerType.UserType)
    SQLCmd &= " WHERE SDInternalRef = " & ACSkiCustomerType.SDInternalRef

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLCmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function

  ''' <summary>
  ''' Deletes the customer type with the given SDInternalRef; no other field of the object is used.
  ''' </summary>
  Public Function DeleteCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
    Dim SQLcmd As String
    Dim Result As Boolean = True

    SQLcmd = " DELETE FROM ACSkiCustomerType"
    SQLcmd &= " WHERE SDInternalRef=" & ACSkiCustomerType.SDInternalRef
    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function

  ''' <summary>
  ''' Fills the object through InitCustomerType from the row with the given SDInternalRef. Any
  ''' non-zero count is treated as found, and zero rows forces False and records EFindCustomerType.
  ''' </summary>
  Public Function FindCustomerType(ByRef SDInternalRef As Integer, ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    SqlCmd = "SELECT * FROM ACSkiCustomerType WHERE SDInternalRef=" & SDInternalRef

    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

    If NbEnreg <> 0 Then
      InitCustomerType(TmpResult, ACSkiCustomerType)
    Else
      Result = False
    End If

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EFindCustomerType, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "FindCustomerType", "", "", 0, "")

    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function

  ''' <summary>
  ''' Looks up a customer type by domain and right code together and accepts exactly one row. For
  ''' example, SDDomainCode 3 and SDRightCode 15 build "WHERE SDDomainCode=3 AND SDRightCode=15". If
  ''' two rows match, Result becomes False, the object is not filled and Info is "3 - 15".
  ''' </summary>
  Public Function FindCustomerTypeByRightCode(ByRef SDDomainCode As Short, ByRef SDRightCode As Integer, ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    SqlCmd = "SELECT * FROM ACSkiCustomerType"
    SqlCmd &= " WHERE SDDomainCode=" & CType(SDDomainCode, Integer)
    SqlCmd &= " AND SDRightCode=" & SDRightCode

    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

    Result = Result And NbEnreg = 1
    If Result = True Then
      InitCustomerType(TmpResult, ACSkiCustomerType)
    Else
      Result = False
    End If

    If Result = False Then
      GGlobal.GSDControlI.Error.Class = "GMACSki"
      GGlobal.GSDControlI.Error.Method = "FindCustomerTypeByRightCode"
      GGlobal.GSDControlI.Error.Info = CType(SDDomainCode, Integer) & " - " & SDRightCode
    End If

    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function

    ''' <summary>
    ''' Runs the same search on SDRightCode alone, across all domains. A right code present in
    ''' several domains yields more than one row and returns False, with Info holding just the right
    ''' code.
    ''' </summary>
    Public Function FindCustomerTypeByRightCodeWithoutDomain(ByRef SDRightCode As Integer, ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
        Dim SqlCmd As String
        Dim Result As Boolean
        Dim NbEnreg As Integer
        Dim TmpResult As GBasic.GMDBResultSet = Nothing

        SqlCmd = "SELECT * FROM ACSkiCustomerType"
        SqlCmd &= " WHERE SDRightCode=" & SDRightCode

        Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

        Result = Result And NbEnreg = 1
        If Result = True Then
            InitCustomerType(TmpResult, ACSkiCustomerType)
        Else
            Result = False
        End If

        If Result = False Then
            GGlobal.GSDControlI.Error.Class = "GMACSki"
            GGlobal.GSDControlI.Error.Method = "FindCustomerTypeByRightCodeWithoutDomain"
            GGlobal.GSDControlI.Error.Info = SDRightCode
        End If

        If Not TmpResult Is Nothing Then
            TmpResult.Close()
            TmpResult = Nothing
        End If

        Return (Result)
    End Function
#End Region

#Region "Gestion des validité pour ACSki"

  ''' <summary>
  ''' Inserts a validity under the caller-supplied SDInternalRef. SDDomainCode and SDHourPeriod are
  ''' also cast to Integer, so apart from the VBtoSQL text fields the row is built from numbers. A
  ''' failure is only returned.
  ''' </summary>
  Public Function AddNewValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True

    SqlCmd = " INSERT INTO ACSkiValidity (SDInternalRef,SDDomainCode,SDCode,SDCodeBis,SDLeftCode,"
    SqlCmd &= "SDLabel,SDLawControl,SDDeposit,SDHourPeriod)"
    SqlCmd &= " VALUES (" & ACSkiValidity.SDInternalRef
    SqlCmd &= "," & CType(ACSkiValidity.SDDomainCode, Integer)
    SqlCmd &= "," & ACSkiValidity.SDCode.VBtoSQL()
    SqlCmd &= "," & ACSkiValidity.SDCodeBis.VBtoSQL()
    SqlCmd &= "," & ACSkiValidity.SDLeftCode
    SqlCmd &= "," & ACSkiValidity.SDLabel.VBtoSQL()
    ' SDLawControl and SDDeposit are stored as their integer values. FindValidity maps SDDeposit
    ' back, with 0 meaning ESDDNoPermit.
    SqlCmd &= "," & CType(ACSkiValidity.SDLawControl, Integer)
    SqlCmd &= "," & CType(ACSkiValidity.SDDeposit, Integer)
    SqlCmd &= "," & CType(ACSkiValidity.SDHourPeriod, Integer) ' Une validité est rattachée à 0 période de réservation ou bien à 1

    SqlCmd &= ")"
    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SqlCmd)    ' - Insertion dans la base de la validité
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function

  ''' <summary>
  ''' Rewrites all validity columns for the row selected by SDInternalRef, including SDLawControl,
  ''' without touching any credit table. DeleteValidity picks the credit table from the SDLawControl
  ''' of the object it receives, so that value decides which detail rows it later removes. A failure
  ''' initialises EUpdateValidity.
  ''' </summary>
  Public Function UpdateValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
    Dim SQLCmd As String
    Dim Result As Boolean = True

    SQLCmd = " UPDATE ACSkiValidity SET "
    SQLCmd &= " SDDomainCode=" & CType(ACSkiValidity.SDDomainCode, Integer)
    SQLCmd &= ",SDCode=" & ACSkiValidity.SDCode.VBtoSQL()
    SQLCmd &= ",SDCodeBis=" & ACSkiValidity.SDCodeBis.VBtoSQL()
    SQLCmd &= ",SDLeftCode=" & ACSkiValidity.SDLeftCode
    SQLCmd &= ",SDLabel=" & ACSkiValidity.SDLabel.VBtoSQL()
    SQLCmd &= ",SDLawControl=" & CType(ACSkiValidity.SDLawControl, Integer)
    SQLCmd &= ",SDDeposit=" & CType(ACSkiValidity.SDDeposit, Integer)
    SQLCmd &= ",SDHourPeriod=" & CType(ACSkiValidity.SDHourPeriod, Integer)
    SQLCmd &= " WHERE SDInternalRef= " & ACSkiValidity.SDInternalRef

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC() ' - Debut de transaction
    End If
    If Result = True Then
      Result = GGlobal.MDB.ExecuteQuery(SQLCmd) ' - Update validité
    End If
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result) ' - Fin de transaction

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EUpdateValidity, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "UpdateValidity", "", "", 0, "")

    Return (Result)
  End Function

  ''' <summary>
  ''' Removes a validity together with its credit detail rows. The transaction is opened before
  ''' either statement, so with GCommit True both deletes share it.
  ''' </summary>
  Public Function DeleteValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
    Dim SQLcmd As String = ""
    Dim Result As Boolean = True

    If GCommit = True Then
      Result = GGlobal.BeginTransactionGGSDC()
    End If

    ' SDLawControl picks the one credit table whose rows point at this validity through
    ' ACSkiValidity_SDInternalRef. For example, ELCPointCredit with SDInternalRef 42 builds
    ' "DELETE FROM ACSkiPointCredit WHERE ACSkiValidity_SDInternalRef=42". Any other law-control
    ' value leaves SQLcmd empty, and no detail table is touched.
    Select Case ACSkiValidity.SDLawControl
      Case ELawControl.ELCTimeCredit
        SQLcmd = " DELETE FROM ACSkiTimeCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
      Case ELawControl.ELCNoConsTimeCredit
        SQLcmd = " DELETE FROM ACSkiNoConsecutiveTimeCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
      Case ELawControl.ELCPointCredit
        SQLcmd = " DELETE FROM ACSkiPointCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
      Case ELawControl.ELCSectionCredit
        SQLcmd = " DELETE FROM ACSkiSectionCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
      Case ELawControl.ELCMultiCredit
        SQLcmd = " DELETE FROM ACSkiMultiCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
      Case ELawControl.ELCHourCredit
        SQLcmd = " DELETE FROM ACSkiHourCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
      Case ELawControl.ELCFreeTimeCredit
        SQLcmd = " DELETE FROM ACSkiFreeTimeCredit"
        SQLcmd &= " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
    End Select

    ' The detail delete runs first, and only if the transaction began. The validity row is deleted
    ' only if this step succeeded, so a failed detail delete leaves the validity in place and no
    ' credit rows are left pointing at a removed validity.
    If Result And SQLcmd <> "" Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If

    SQLcmd = " DELETE FROM ACSkiValidity"
    SQLcmd &= " WHERE SDInternalRef=" & ACSkiValidity.SDInternalRef
    If Result Then
      Result = GGlobal.MDB.ExecuteQuery(SQLcmd)
    End If

    ' Both deletes are closed by this single call, which receives their combined Result.
    If GCommit = True Then GGlobal.EndTransactionGGSDC(Result)

    Return (Result)
  End Function

  ''' <summary>
  ''' Fills every validity field from the row with the given SDInternalRef. SDInternalRef is copied
  ''' from the argument rather than read back. Zero rows forces False and records EFindValidity.
  ''' </summary>
  Public Function FindValidity(ByRef SDInternalRef As Integer, ByRef ACSkiValidity As GACSkiValidity) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean = True
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    SqlCmd = "SELECT SDInternalRef,SDDomainCode,SDCode,SDCodeBis,SDLeftCode,"
    SqlCmd &= "SDLabel,SDLawControl,SDDeposit,SDHourPeriod"
    SqlCmd &= " FROM ACSkiValidity"
    SqlCmd &= " WHERE SDInternalRef=" & SDInternalRef

    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

    If NbEnreg <> 0 Then
      ACSkiValidity.SDInternalRef = SDInternalRef
      ACSkiValidity.SDDomainCode = TmpResult.rdoColumns("SDDomainCode").Value
      ACSkiValidity.SDCode.SQLToVB(TmpResult.rdoColumns("SDCode"))
      ACSkiValidity.SDCodeBis.SQLToVB(TmpResult.rdoColumns("SDCodeBis"))
      ACSkiValidity.SDLeftCode = TmpResult.rdoColumns("SDLeftCode").Value
      ACSkiValidity.SDLabel.SQLToVB(TmpResult.rdoColumns("SDLabel"))
      ACSkiValidity.SDLawControl = TmpResult.rdoColumns("SDLawControl").Value
      ' Any stored value other than 0 reads back as ESDDPermit; for example, 2 becomes ESDDPermit.
      ' Only 0 gives ESDDNoPermit.
      ACSkiValidity.SDDeposit = IIf(TmpResult.rdoColumns("SDDeposit").Value = 0, ESDDeposit.ESDDNoPermit, ESDDeposit.ESDDPermit)
      ACSkiValidity.SDHourPeriod = TmpResult.rdoColumns("SDHourPeriod").Value
    Else
      Result = False
    End If

    If Result = False Then GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, _
                          MyDomain, Error_Renamed.EFindValidity, GBasic.GDeclaration.EErrorLevel.ElInformation, _
                          "GMACSki", "FindValidity", "", "", 0, "")

    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function

  ''' <summary>
  ''' Looks up a validity by domain and left code and accepts exactly one row. SDDeposit and
  ''' SDHourPeriod are not selected, so those fields of the passed object keep their previous
  ''' values; FindValidity with the returned SDInternalRef reads them. For example, domain 2 and
  ''' left code 7 with no match give Info "2 - 7".
  ''' </summary>
  Public Function FindValidityByLeftCode(ByRef SDDomainCode As Short, ByRef SDLeftCode As Integer, ByRef ACSkiValidity As GACSkiValidity) As Boolean
    Dim SqlCmd As String
    Dim Result As Boolean
    Dim NbEnreg As Integer
    Dim TmpResult As GBasic.GMDBResultSet = Nothing

    SqlCmd = "SELECT SDInternalRef, SDDomainCode, SDCode, SDCodeBis, SDLeftCode, SDLabel, SDLawControl"
    SqlCmd &= " FROM ACSkiValidity"
    SqlCmd &= " WHERE SDDomainCode=" & CType(SDDomainCode, Integer)
    SqlCmd &= " AND SDLeftCode=" & SDLeftCode

    Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

    Result = Result And NbEnreg = 1
    If Result = True Then
      ACSkiValidity.SDInternalRef = TmpResult.rdoColumns("SDInternalRef").Value
      ACSkiValidity.SDDomainCode = TmpResult.rdoColumns("SDDomainCode").Value
      ACSkiValidity.SDCode.SQLToVB(TmpResult.rdoColumns("SDCode"))
      ACSkiValidity.SDCodeBis.SQLToVB(TmpResult.rdoColumns("SDCodeBis"))
      ACSkiValidity.SDLeftCode = TmpResult.rdoColumns("SDLeftCode").Value
      ACSkiValidity.SDLabel.SQLToVB(TmpResult.rdoColumns("SDLabel"))
      ACSkiValidity.SDLawControl = TmpResult.rdoColumns("SDLawControl").Value
    Else
      Result = False
    End If

    If Result = False Then
      GGlobal.GSDControlI.Error.Class = "GMACSki"
      GGlobal.GSDControlI.Error.Method = "FindValidityByLeftCode"
      GGlobal.GSDControlI.Error.Info = CType(SDDomainCode, Integer) & " - " & SDLeftCode
    End If

    If Not TmpResult Is Nothing Then
      TmpResult.Close()
      TmpResult = Nothing
    End If

    Return (Result)
  End Function

    ''' <summary>
    ''' Searches a left code across domains, but joins ACSkiDomain and keeps only domains whose
    ''' SDCompanyID is 0. Exactly one row is required, so the same left code in two such domains
    ''' returns False with Info set to the left code.
    ''' </summary>
    Public Function FindValidityByLeftCodeWithoutDomain(ByRef SDLeftCode As Integer, ByRef ACSkiValidity As GACSkiValidity) As Boolean
        Dim SqlCmd As String
        Dim Result As Boolean
        Dim NbEnreg As Integer
        Dim TmpResult As GBasic.GMDBResultSet = Nothing

        ' SDDomainCode and SDLabel are qualified with ACSkiValidity because the query reads two
        ' tables. The result columns still come back under their bare names, which the rdoColumns
        ' lookups below rely on.
        SqlCmd = "SELECT SDInternalRef, ACSkiValidity.SDDomainCode, SDCode, SDCodeBis, SDLeftCode, ACSkiValidity.SDLabel, SDLawControl"
        SqlCmd &= " FROM ACSkiValidity, ACSkiDomain"
        SqlCmd &= " WHERE SDLeftCode=" & SDLeftCode
        SqlCmd &= " AND (ACSkiValidity.SDDomainCode = ACSkiDomain.SDDomainCode) AND (ACSkiDomain.SDCompanyID = 0)"

        Result = GGlobal.MDB.ExecuteQueryWithResult(SqlCmd, TmpResult, NbEnreg)

        Result = Result And NbEnreg = 1
        If Result = True Then
            ACSkiValidity.SDInternalRef = TmpResult.rdoColumns("SDInternalRef").Value
            ACSkiValidity.SDDomainCode = TmpResult.rdoColumns("SDDomainCode").Value
            ACSkiValidity.SDCode.SQLToVB(TmpResult.rdoColumns("SDCode"))
            ACSkiValidity.SDCodeBis.SQLToVB(TmpResult.rdoColumns("SDCodeBis"))
            ACSkiValidity.SDLeftCode = TmpResult.rdoColumns("SDLeftCode").Value
            ACSkiValidity.SDLabel.SQLToVB(TmpResult.rdoColumns("SDLabel"))
            ACSkiValidity.SDLawControl = TmpResult.rdoColumns("SDLawControl").Value
        Else
            Result = False
        End If

        If Result = False Then
            GGlobal.GSDControlI.Error.Class = "GMACSki"
            GGlobal.GSDControlI.Error.Method = "FindValidityByLeftCodeWithouDomain"
            GGlobal.GSDControlI.Error.Info = SDLeftCode
        End If

        If Not TmpResult Is Nothing Then
            TmpResult.Close()
            TmpResult = Nothing
        End If

        Return (Result)
    End Function
#End Region

End Class
