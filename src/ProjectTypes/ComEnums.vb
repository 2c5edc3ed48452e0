Option Strict Off
Option Explicit On

' Enumerations of the shared COM modules (modShareCOM, modShareMSG) that those modules reach
' without a lib_3enum10 qualifier (root namespace RalmeVia).

''' <summary>Owner of the key buffering; NONE means buffering is off.</summary>
Public Enum egKEYBUF_ID
    lgKEYBUF_NONE = 0
    lgKEYBUF_TCP = 1
    lgKEYBUF_BUSY = 2
    lgKEYBUF_MANUAL = 3
End Enum

''' <summary>Result of iMSGbx, the same numbers as MsgBoxResult (OK 1, Cancel 2, Ignore 5, No 7).</summary>
Public Enum egMSG_RESULT
    lgMR_OK = 1
    lgMR_CANCEL = 2
    lgMR_IGNORE = 5
    lgMR_NO = 7
End Enum

''' <summary>
''' Back-office server kind read from [Mode] Server. 500 (PACE) and 900 (Prism) are tested as
''' literals, so the named kinds use other numbers.
''' </summary>
Public Enum egSERVER
    eSERVER_Eagle = 100
    eSERVER_Falcon = 200
    eSERVER_Gemini = 300
    eSERVER_IMS = 400
End Enum

''' <summary>Store presentation letters A (default) to H of StorePresentation_Mode.</summary>
Public Enum egCOM_STORE_PRESENTATION
    ePres_Std_Rgt = 0
    ePres_OrderCustId_Left = 1
    ePres_OrderCustId_Rgt = 2
    ePres_Search_Prefix_Left = 3
    ePres_Search_Prefix_BuyBtn = 4
    ePres_Search_Prefix_CnclBtn = 5
    ePres_Search_Numeric_Left = 6
    ePres_Search_Numeric_OrdBtn = 7
End Enum

''' <summary>SKU line part mode; valid modes are 1 to 3 and the default is 1.</summary>
Public Enum egCOM_MODE_SKU_LINE_PART
    eMODE_SKU_Default = 1
End Enum

''' <summary>State of a VB6 IDE window found on a thread; CLEARED means none.</summary>
Public Enum egCOM_VB6_IDE_STATE
    eCOM_VB6_IDE_CLEARED = 0
    eCOM_VB6_IDE_DESIGN = 1
    eCOM_VB6_IDE_BREAK = 2
    eCOM_VB6_IDE_BOGUS = 3
End Enum
