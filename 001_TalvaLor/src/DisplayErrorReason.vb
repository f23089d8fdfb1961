''' <summary>
''' Lists failure reasons as codes, NOERROR at 0 and each later member one higher, through
''' CANNOTCOMMUNICATE at 6.
''' </summary>
Public Enum DisplayErrorReason
  NOERROR = 0
  DISCONNECTEDFROMSERVER
  SERVERISLOCKEDBYANOTHERCLIENT
  UNAUTHORIZEDFEATURE
  UNKNOWNADDRESS
  PASSWORDPROTECTEDCALIBRATION
  CANNOTCOMMUNICATE
End Enum
