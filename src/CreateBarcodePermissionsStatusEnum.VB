'-----------------------------------------------------------------------
' read permission:
'   NotApplicable: for writing cards
'               success to create the permanent barcode
'                       failure to create the permanent barcode
'
Public Enum CreateBarcodePermissionsStatusEnum
    NotApplicable = 0
    Success = 1
    Failure = 2
End Enum
