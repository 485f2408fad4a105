''' <summary>
''' Holds the shared enumerations and one result structure used by the keycard and access-control
''' code, with three more enums declared outside the module. Most enums assign explicit numbers,
''' some with gaps or negative values, so a member's value cannot be inferred from its position. A
''' few of them (EOverflow, ESDHourPeriod, HandshakeFlagEnum) use single-bit values that can be
''' combined with Or. As a Module, its members are shared and can be used without qualifying them by
''' the module name.
''' </summary>
Public Module GDeclaration

#Region "Chip card keycard"

#Region "Norms 2.01 Enums"

   ''' <summary>
   ''' ECENone is 0, so an EControlError variable that was never assigned reads as no error.
   ''' </summary>
   Public Enum EControlError
      ECENone = 0
      ECESDControl = 1
      ECESD370 = 2
      ECEBadSDLeft = 3
      ECEBadSDRight = 4
   End Enum

   ''' <summary>
   ''' The values are single bits: both overflows together give &amp;H3, so testing for one needs
   ''' And rather than =.
   ''' </summary>
   Public Enum EOverflow
      EOFCustomerType = &H1
      EOFValidity = &H2
   End Enum

   Public Enum ESDCode
      ESDCRight = 0
      ESDCLeft = 1
      ESDCTicket = 2
   End Enum

   Public Enum ESDDeposit
      ESDDNoPermit = 0
      ESDDPermit = 1
   End Enum

   Public Enum ESDEndValidity
      ESDEVEndSeason = 0
      ESDEVOneYear = 1
      ESDEVTwoYears = 2
   End Enum

   ''' <summary>
   ''' The bits combine, so Evening Or Morning gives &amp;H5, and (value And ESDHPAfternoon)
   ''' &lt;&gt; 0 tests for one period.
   ''' </summary>
   Public Enum ESDHourPeriod
      ESDHPNone = &H0
      ESDHPEvening = &H1
      ESDHPAfternoon = &H2
      ESDHPMorning = &H4
   End Enum

   Public Enum ESDInsurance
      ESDIWithout = 0
      ESDIWith = 1
   End Enum

   ''' <summary>
   ''' ESDOCan is 10, not 1, so a raw value of 1 matches neither member.
   ''' </summary>
   Public Enum ESDOverhaul
      ESDONoCan = 0
      ESDOCan = 10
   End Enum

   ''' <summary>
   ''' Value 2 is skipped between ESDRUHour and ESDRUDay, so converting a raw 2 yields an unnamed
   ''' value.
   ''' </summary>
   Public Enum ESDRefUnit
      ESDRUNone = 0
      ESDRUHour = 1
      ESDRUDay = 3
      ESDRUSeason = 4
      ESDRUYear = 5
   End Enum

   ''' <summary>
   ''' ESDTNoTempo is -1, so an unassigned variable defaults to ESDTTempo.
   ''' </summary>
   Public Enum ESDTempo
      ESDTTempo = 0
      ESDTNoTempo = -1
   End Enum

   Public Enum ESDUntilValidity
      ESDUVEndSeason = 0
      ESDUVYearsSinceToday = 1
   End Enum

   Public Enum EGCodeType
      EGCTNone = 0
      EGCTStandard = 1
      EGCTRenewal10 = 2
      EGCTHourNonConsumed = 3
      EGCTExtension = 4
      EGCTFreeTime = 5
      EGCTFreetimeCreation = 6
      EGCTFreetimeComplement = 7
   End Enum

   ''' <summary>
   ''' The numbers run without a gap from &amp;H0 to &amp;H14; &amp;H15 is unused, and the last
   ''' three run from &amp;H16 to &amp;H18.
   ''' </summary>
   Public Enum EGSDDomain
      EGSDACSkiCompany = &H0
      EGSDACSkiDomain = &H1
      EGSDACSkiCustomerType = &H2
      EGSDACSkiValidity = &H3
      EGSDACSkiCustomerTypeLink = &H4
      EGSDACSkiValidityLink = &H5
      EGSDACSkiTimeCredit = &H6
      EGSDACSkiNoConsTimeCredit = &H7
      EGSDACSkiPointCredit = &H8
      EGSDACSkiTicket = &H9
      EGSDACSkiBarCode = &HA
      EGSDMACSki = &HB
      EGSDACSkiHourCredit = &HC
      EGSDACSkiSectionCredit = &HD
      EGSDACSkiMultiCredit = &HE
      EGSDACSkiSection = &HF
      EGSDACSkiBlockKeycard = &H10
      EGSDACSkiFreeTimeCredit = &H11
      EGSDACSkiTicketCodeFreetime = &H12
      EGSDACSkiTicketCodeTemposki = &H13
      EGSDACSkiTicketCodeStandard = &H14
      EGSDDSNConfig = &H16
      EGSDHS2 = &H17
      GHS2Request = &H18
   End Enum

   ''' <summary>
   ''' The values are sparse (0, 1, 3, 6, &amp;HE, &amp;H19, then &amp;H32 to &amp;H36), so stepping
   ''' an integer does not visit only members.
   ''' </summary>
   Public Enum ELawControl
      ELCEmpty = 0
      OccTime = 1
      OccPoint = 3
      OccNoConsTime = 6
      ELCHourCredit = &HE
      ELCFreeTimeCredit = &H19
      ELCTimeCredit = &H32
      ELCNoConsTimeCredit = &H33
      ELCPointCredit = &H34
      ELCSectionCredit = &H35
      ELCMultiCredit = &H36
   End Enum

#End Region
#End Region

   ''' <summary>
   ''' The five areas of a multi-credit validity (SDDays1 to SDDays5).
   ''' </summary>
   Public Enum EConstACSkiMultiCreditDaysArea
      ''' <summary>
      ''' The values start at 1, so the default 0 of an unassigned variable is none of the five
      ''' areas.
      ''' </summary>
      EConstACSkiMultiCreditDaysArea1 = 1
      EConstACSkiMultiCreditDaysArea2 = 2
      EConstACSkiMultiCreditDaysArea3 = 3
      EConstACSkiMultiCreditDaysArea4 = 4
      EConstACSkiMultiCreditDaysArea5 = 5
   End Enum

   ''' <summary>
   ''' The seven sections of a section credit (SDSection1 to SDSection7).
   ''' </summary>
   Public Enum EConstSectionNumber
      ''' <summary>
      ''' These values are also 1-based, running from 1 to 7, so 0 names no section.
      ''' </summary>
      EConstSectionNumber1 = 1
      EConstSectionNumber2 = 2
      EConstSectionNumber3 = 3
      EConstSectionNumber4 = 4
      EConstSectionNumber5 = 5
      EConstSectionNumber6 = 6
      EConstSectionNumber7 = 7
   End Enum

   ''' <summary>
   ''' The members take implicit values 0 to 3, which makes RequiredForAll the default.
   ''' </summary>
   Public Enum SecureModeEnum
      RequiredForAll
      RequiredForValuePermission
      ShowWarning
      ShowStatusMessage
   End Enum

   ''' <summary>
   ''' Flags lets ToString list combined members; GenericCdf at &amp;H4000 does not overlap the two
   ''' low bits.
   ''' </summary>
   <Flags()>
   Public Enum HandshakeFlagEnum
      ReverseUidISO14443A = &H1
      CompatibilityChipIdISO14443 = &H2
      GenericCdf = &H4000
   End Enum

   ''' <summary>
   ''' As a Structure, it is copied on assignment, and a new instance has Success False and all
   ''' references Nothing.
   ''' </summary>
   Public Structure FindG7LinkAnswer
      Public Success As Boolean
      Public Tickets As GBasic.GTicketCodeUsageCollection
      Public PriceGroupCode As String
      Public PriceGroupCompanyCode As String
      Public B2BCode As String
      Public B2BCompanyCode As String
   End Structure
End Module

Public Enum OccKeyType
   RsaPublic = 1
   RsaPrivate = 2
End Enum

''' <summary>
''' Unknown is -1 rather than 0, so an unassigned variable reads as KC370, not Unknown.
''' </summary>
Public Enum SD370CashDeskTypeEnum
   Unknown = -1
   KC370 = 0
   OposAlt = 1
   OposDTA = 2
   DTL_DTA = 3
   MagicCube = 4
   APS = 5
   Skibadge = 6
   PeopleAccessCashDesk = 7
   SubWebShop = 8
End Enum
