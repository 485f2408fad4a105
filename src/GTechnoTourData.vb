' Builds the data for up to two printed barcodes, NL300 and NL500, for a ticket request by
' chaining table lookups. The cash desk maps to Techno company and desk codes, the company gives
' its season start dates, the ticket gives TechnoC, TechnoHHH and TechnoN (company row, or the '*'
' row when none exists), and the ticket code gives a validity value. Each barcode gets a position
' (from TechnoPosition or fixed defaults) and a digit string built from these values, the
' request's control number and day offsets. That string is closed by a check digit from one of the
' two private routines. One result set variable is reused for every query, so each value is read
' before the next query runs.
Imports GDevice

Public Class GTechnoTourData
    ''' <summary>
    ''' Returns True only when the four chained lookups each match exactly one row. A True result
    ''' can still leave both fields untouched when TechnoN is negative and TechnoHHH is not
    ''' positive.
    ''' </summary>
    Public Function FindData(ByRef Request As GRequest, ByRef BCNL300 As GRField, ByRef BCNL500 As GRField) As Boolean
        Dim Found As Boolean
        Dim sSQL As String
        Dim RSTechnoTourData As GBasic.GMDBResultSet = Nothing
        Dim NbrAffected As Integer
        Dim i As Integer
        Dim Result As String
        Dim StartSeasonNL300 As Date
        Dim StartSeasonNL500 As Date
        Dim BarcodeData As String
        Dim Validity As Short
        Dim BCPrefix As Short

        Dim StrBuff As New GBasic.GBString

        sSQL = " SELECT * FROM TechnoCompanyCashDesk"
        sSQL = sSQL & " WHERE G7CompanyCode" & Request.CompanyCode.VBtoSQLEgal
        sSQL = sSQL & " AND G7CashDeskCode" & Request.CashDeskCode.VBtoSQLEgal
        ' Exactly one row is required, so several matching rows count as not found.
        Found = MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected)
        Found = Found And (NbrAffected = 1)
        If Found Then
            Dim TechnoCompanyCode As Integer
            Dim TechnoCashDeskCode As Integer
            ' Read now because the result set is replaced by the next query.
            TechnoCompanyCode = RSTechnoTourData.rdoColumns("TechnoCompanyCode").Value
            TechnoCashDeskCode = RSTechnoTourData.rdoColumns("TechnoCashDeskCode").Value
            sSQL = " SELECT * FROM TechnoSeason"
            sSQL = sSQL & " WHERE G7CompanyCode" & Request.CompanyCode.VBtoSQLEgal
            Found = MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected)
            Found = Found And (NbrAffected = 1)
            If Found Then
                StartSeasonNL300 = RSTechnoTourData.rdoColumns("StartSeasonNL300").Value
                StartSeasonNL500 = RSTechnoTourData.rdoColumns("StartSeasonNL500").Value
                ' Only the first entry of a comma-separated ticket code is used, e.g. "AB12,CD34"
                ' gives "AB12"; without a comma the whole code is kept.
                i = InStr(1, Request.TicketCode.Value, ",")
                If i <= 0 Then
                    StrBuff.Value = Request.TicketCode.Value
                Else
                    StrBuff.Value = Left(Request.TicketCode.Value, i - 1)
                End If
                sSQL = " SELECT * FROM TechnoTicket"
                sSQL = sSQL & " WHERE G7CompanyCode" & Request.CompanyCode.VBtoSQLEgal
                sSQL = sSQL & " AND G7TicketCode" & StrBuff.VBtoSQLEgal
                Found = MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected)
                Found = Found And (NbrAffected = 1)
                ' The '*' row is tried only when the company query matched no row. Two or more
                ' matches leave Found False with no fallback.
                If NbrAffected = 0 Then
                    sSQL = " SELECT * FROM TechnoTicket"
                    sSQL = sSQL & " WHERE G7CompanyCode='*'"
                    sSQL = sSQL & " AND G7TicketCode" & StrBuff.VBtoSQLEgal
                    Found = MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected)
                    Found = Found And (NbrAffected = 1)
                End If
                If Found Then
                    Dim TechnoC As Short
                    Dim TechnoHHH As Short
                    Dim TechnoN As Short
                    TechnoC = RSTechnoTourData.rdoColumns("TechnoC").Value
                    TechnoHHH = RSTechnoTourData.rdoColumns("TechnoHHH").Value
                    TechnoN = RSTechnoTourData.rdoColumns("TechnoN").Value
                    sSQL = " SELECT * FROM TechnoValidity"
                    ' Mid from position 3 drops the first two characters, e.g. "AB12" looks up
                    ' validity "12". Quotes are doubled by hand here instead of through
                    ' VBtoSQLEgal.
                    sSQL = sSQL & " WHERE G7Validity=" & "'" & Replace(Mid(StrBuff.Value, 3), "'", "''") & "'"
                    Found = MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected)
                    Found = Found And (NbrAffected = 1)
                    If Found Then
                        Validity = RSTechnoTourData.rdoColumns("TechnoValidity").Value
                        ' The two barcodes are independent: TechnoN >= 0 builds NL300 and
                        ' TechnoHHH > 0 builds NL500, so one, both or neither may be filled.
                        If (TechnoN >= 0) Then
                            sSQL = "SELECT * FROM TechnoPosition WHERE BCType='NL300'"
                            ' And evaluates the query before the count test, so NbrAffected comes
                            ' from this query. Anything other than one row falls back to the fixed
                            ' positions.
                            If MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected) And (NbrAffected = 1) Then
                                BCNL300.XPos = RSTechnoTourData.rdoColumns("XPos").Value
                                BCNL300.YPos = RSTechnoTourData.rdoColumns("YPos").Value
                                BCNL300.XDim = RSTechnoTourData.rdoColumns("XDim").Value
                                BCNL300.YDim = RSTechnoTourData.rdoColumns("YDim").Value
                                BCNL300.WritingDirection = RSTechnoTourData.rdoColumns("WritingDirection").Value
                            Else
                                BCNL300.XPos = CType(95, Short)
                                BCNL300.YPos = CType(203, Short)
                                BCNL300.XDim = 1
                                BCNL300.YDim = 1
                                BCNL300.WritingDirection = CType(4, Short)
                            End If
                            ' Method ticket excursion
                            BarcodeData = Right("00" & Trim(CStr(TechnoCompanyCode)), 2)
                            ' Right keeps only the trailing digits, so oversized values are cut,
                            ' not rejected: cash desk 12 becomes "2", and company 123 became "23"
                            ' on the line before.
                            BarcodeData = BarcodeData & Right("0" & Trim(CStr(TechnoCashDeskCode)), 1)
                            BarcodeData = BarcodeData & Right("0" & Trim(CStr(TechnoN)), 1)
                            BarcodeData = BarcodeData & Right("0" & Trim(CStr(TechnoC)), 1)
                            ' Control number 12345 contributes "345".
                            BarcodeData = BarcodeData & Right("000" & Trim(CStr(Request.GetControlNumber Mod 1000)), 3)
                            ' CalcCheckDigit counts this separator as the digit 0.
                            BarcodeData = BarcodeData & "@"

                            ' Validity
                            BarcodeData = BarcodeData & Right("00" & Trim(CStr(Validity)), 2)

                            ' Last Year of Validity

                            BarcodeData = BarcodeData & Right("0" & Trim(CStr(DatePart(DateInterval.Year, DateAdd(DateInterval.Year, 1, StartSeasonNL300), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))), 1)

                            ' day in the year of start of the season
                            BarcodeData = BarcodeData & Right("000" & Trim(CStr(DateDiff(DateInterval.Day, StartSeasonNL300, Request.StartValidityDate.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)), 3)

                            ' Now the checksum
                            BarcodeData = BarcodeData & Right("0" & CalcCheckDigit(BarcodeData, CType(1, Short)), 1)
                            ' The finished string has 16 characters: the 8 characters above, "@",
                            ' 2 validity digits, and the last digit of the season start year plus
                            ' one. Then come 3 digits for the validity start's day counted from
                            ' the season start (the season start itself gives "001"), and a check
                            ' digit from CalcCheckDigit with AddChk 1.
                            BCNL300.Info = BarcodeData
                            BCNL300.Format = 8
                        End If
                        If (TechnoHHH > 0) Then
                            sSQL = "SELECT * FROM TechnoPosition WHERE BCType='NL500'"
                            If MDB.ExecuteQueryWithResult(sSQL, RSTechnoTourData, NbrAffected) And (NbrAffected = 1) Then
                                BCNL500.XPos = RSTechnoTourData.rdoColumns("XPos").Value
                                BCNL500.YPos = RSTechnoTourData.rdoColumns("YPos").Value
                                BCNL500.XDim = RSTechnoTourData.rdoColumns("XDim").Value
                                BCNL500.YDim = RSTechnoTourData.rdoColumns("YDim").Value
                                BCNL500.WritingDirection = RSTechnoTourData.rdoColumns("WritingDirection").Value
                            Else
                                BCNL500.XPos = CType(77, Short)
                                BCNL500.YPos = CType(193, Short)
                                BCNL500.XDim = 1
                                BCNL500.YDim = 1
                                BCNL500.WritingDirection = CType(1, Short)
                            End If
                            ' Method buy in advance
                            ' first day of season
                            Result = DateDiff(DateInterval.Day, StartSeasonNL500, Request.StartValidityDate.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            ' A validity start 9 days after StartSeasonNL500 gives day 10.
                            BCPrefix = CType(Result, Short)
                            ' Hundreds of the company code are moved into other fields so it fits
                            ' two digits: 200 becomes +400 on BCPrefix, and 100 becomes +50 on the
                            ' cash desk. Company 250, desk 3, day 10 gives 50, 3, 410. Company 320
                            ' gives 20, desk 53, prefix 410. NL300 was built earlier, so it keeps
                            ' the unadjusted codes.
                            If (TechnoCompanyCode >= 200) Then
                                TechnoCompanyCode = TechnoCompanyCode - 200
                                BCPrefix = BCPrefix + 400
                            End If
                            If (TechnoCompanyCode >= 100) Then
                                TechnoCompanyCode = TechnoCompanyCode - 100
                                TechnoCashDeskCode = TechnoCashDeskCode + 50
                            End If
                            BarcodeData = Right("00" & Trim(CStr(TechnoCompanyCode)), 2)
                            BarcodeData = BarcodeData & Right("00" & Trim(CStr(TechnoCashDeskCode)), 2)
                            ' Only the last digit of the season start year plus one is kept, so a
                            ' year ending in 9 gives 0.
                            BarcodeData = BarcodeData & CStr((DatePart(DateInterval.Year, StartSeasonNL500, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1) Mod 10)
                            BarcodeData = BarcodeData & Right("00000" & Trim(CStr(Request.GetControlNumber Mod 100000)), 5)
                            BarcodeData = BarcodeData & Right("0" & Trim(CStr(TechnoC)), 1)
                            BarcodeData = BarcodeData & Right("000" & Trim(CStr(TechnoHHH)), 3)
                            ' A prefix above 999 keeps only its last three digits.
                            BarcodeData = BarcodeData & Right("000" & Trim(CStr(BCPrefix)), 3)
                            ' Now the checksum
                            BarcodeData = BarcodeData & CalcCheckDigit2of5Int(BarcodeData)
                            ' The string is 17 digits plus the check digit, 18 in all. All are
                            ' numeric, as CalcCheckDigit2of5Int needs.
                            BCNL500.Info = BarcodeData
                            BCNL500.Format = 10
                        End If
                    End If
                End If
            End If
        End If
        Return Found
    End Function

    ''' <summary>
    ''' Weights indexes 0, 2, 4… by 3 and the others by 1, then returns the digit that brings the
    ''' sum to a multiple of 10. "12" gives 3+2=5, so "5". "55" gives 15+5=20, so "0".
    ''' </summary>
    Private Function CalcCheckDigit2of5Int(ByRef BarCode As String) As String
        Dim i As Short
        Dim Temp As Short
        Dim Result As Short
        Result = 0
        For i = 0 To Len(BarCode) - 1
            ' Every character must be a digit, or the Short conversion fails.
            Temp = CType(Mid(BarCode, i + 1, 1), Short)
            ' Odd indexes give a non-zero remainder, which counts as True.
            If (i Mod 2) Then
                Result = Result + Temp
            Else
                Result = CType(Result + Temp * 3, Short)
            End If
        Next i
        Result = CType(10 - (Result Mod 10), Short)
        If (Result = 10) Then
            CalcCheckDigit2of5Int = "0"
        Else
            CalcCheckDigit2of5Int = CStr(Result)
        End If
    End Function

    ''' <summary>
    ''' Doubles characters at odd 1-based positions and keeps the running sum mod 10. It then takes
    ''' 10 minus the sum and adds AddChk mod 10. "12" with AddChk 1: 2+2=4, 10-4=6, 6+1 gives "7". A
    ''' sum ending in 0 gives (10+1) mod 10, so "1".
    ''' </summary>
    Private Function CalcCheckDigit(ByRef Data As String, ByRef AddChk As Short) As String
        Dim Ch As String
        Dim Digit As Short
        Dim Chk As Short
        Chk = 0
        For i As Short = 1 To CType(Len(Data), Short)
            Ch = Mid(Data, i, 1)
            If Ch = "@" Then
                Digit = 0
            Else
                Digit = CType(Asc(CType(Ch, Char)) - Asc("0"), Short)
            End If
            If (i Mod 2) > 0 Then
                ' Adding one above 4 makes the value agree mod 10 with the digit sum of the
                ' doubled digit: 7 gives 15, ending in 5 like 1+4.
                Digit = CType(Digit * 2 + IIf(Digit > 4, 1, 0), Short)
            End If
            Chk = CType((Chk + Digit) Mod 10, Short)
        Next i
        Chk = CType(10 - Chk, Short)
        Chk = CType((Chk + AddChk) Mod 10, Short)
        CalcCheckDigit = Trim(CStr(Chk))
    End Function

End Class
