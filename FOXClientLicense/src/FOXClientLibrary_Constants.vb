' Holds fixed layout measurements for the product's forms and controls, along with numeric codes
' for client errors, server errors and license actions. It also defines small selector enums for
' stats scope, active state and short date order. Nothing here computes anything or keeps state:
' other code reads these values directly. Changing a number therefore changes every control sized
' by it, and renumbering a code changes what any stored or exchanged value means.
Imports FOX.modFOXClientLicense_Constants
Imports FOX.modFOXServer_Constants

Imports FOX.modRegistryKey

''' <summary>
''' Friend scope keeps these layout values inside this assembly, while the enums below are Public.
''' Sizes are plain integers with no unit conversion here, so callers must apply them in whatever
''' unit their forms already use.
''' </summary>
Friend Module modProductFormConstants

    ''' <summary>
    ''' Private, so only code inside this module can read this component name.
    ''' </summary>
    Private Const mstrCOMPONENT As String = "modConstants_ProductMeasurements"

    Public Const gintSECONDARY_FORM_WIDTH As Integer = 6500

    Public Const gintSTANDARD_LINE_HEIGHT As Integer = 300
    ''' <summary>
    ''' Derived from the line height: 300 + 15 gives a grid row of 315, so changing the standard
    ''' line height moves every grid row with it.
    ''' </summary>
    Public Const gintGRID_ROW_HEIGHT As Integer = gintSTANDARD_LINE_HEIGHT + 15


    'formatting constants
    Public Const gintHEADER_HEIGHT = 300


    Public Const gintINTERFACE_SPACING As Integer = 60

    ''' <summary>
    ''' These are floors for the general interface; the admin center below has its own larger floor
    ''' of 822 by 675.
    ''' </summary>
    Public Const gintMIN_INTERFACE_WIDTH As Integer = 544
    Public Const gintMIN_INTERFACE_HEIGHT As Integer = 500

    Public Const gintMIN_ADMINCENTER_WIDTH As Integer = 822
    Public Const gintMIN_ADMINCENTER_HEIGHT As Integer = 675

    Public Const gintCONTROL_INDENT As Integer = 300
    Public Const gintCONTROL_OPTION_INDENT As Integer = 315

    Public Const gintHEADER_SIDE_MARGIN As Integer = 80
    Public Const gintHEADER_CONTENT_BUFFER As Integer = 200

    Public Const gintCONTENT_HEADER_BUFFER As Integer = 220
    Public Const gintCONTROL_SPACING As Integer = 90

    Public Const gintLISTVIEW_HEADER_HEIGHT As Integer = 290
    Public Const gintNO_ITEMS_TOP_BUFFER As Integer = 110

    Public Const gintPANEL_INNER_MARGIN As Integer = 45

    Public Const gintTAB_CONTENT_TOP_OFFSET As Integer = 350
    Public Const gintTAB_CONTENT_BUFFER As Integer = 50

    Public Const gintRECOMMENDATION_EDGE_BUFFER As Integer = 200

    ''' <summary>
    ''' Upper bounds for secondary forms; the width cap of 13500 is a little more than twice the
    ''' default secondary width of 6500.
    ''' </summary>
    Public Const gintMAX_SECONDARY_FORM_WIDTH As Integer = 13500
    Public Const gintMAX_SECONDARY_FORM_HEIGHT As Integer = 10000

    ''' <summary>
    ''' Held as a single Integer rather than a Color structure, so code using it must convert it to
    ''' whatever colour type its controls take.
    ''' </summary>
    Public Const goleINTERFACE_BACKCOLOR As Integer = 13684944

    Public Const gintCHECKBOX_WIDTH As Integer = 2100
    Public Const gintCHECKBOX_HEIGHT As Integer = 300

    Public Const gintCHECKBOX_LABEL_ALIGNMENT As Integer = 270

    Public Const gintLABEL_HEIGHT As Integer = 255

    Public Const gintOPTION_WIDTH As Integer = 2100
    Public Const gintOPTION_HEIGHT As Integer = 300

    Public Const gintSPIN_WIDTH As Integer = 255
    Public Const gintSPIN_HEIGHT As Integer = 295

    Public Const gintCOMBO_WIDTH As Integer = 2500

    Public Const gintTEXTBOX_HEIGHT As Integer = 300


    Public Const gintBUTTON_WIDTH As Integer = 1095
    Public Const gintBUTTON_HEIGHT As Integer = 375

    Public Const gintDEFAULT_SELECTOR_WIDTH As Integer = 2100

    Public Const gintVIEW_PANEL_WIDTH As Integer = 1570
    Public Const gintOPTION_PANEL_WIDTH As Integer = 1700
    Public Const gintVIEWCENTER_OPTION_PANEL_WIDTH As Integer = 2100

    Public Const gintDEFAULT_TEXTBOX_WIDTH As Integer = 1000

    ''' <summary>
    ''' Matches the standard button width of 1095 and the spin control height of 295, which is 5
    ''' less than the standard textbox height.
    ''' </summary>
    Public Const gintSPIN_TEXTBOX_WIDTH As Integer = 1095
    Public Const gintSPIN_TEXTBOX_HEIGHT As Integer = 295

    Public Const gintTAB_WIDTH As Integer = 140
    Public Const gintTAB_WIDTH_SMALL As Integer = 90
    Public Const gintTAB_HEIGHT As Integer = 24

    ''' <summary>
    ''' Showing options raises the run center height from 950 to 1600, a difference of 650.
    ''' </summary>
    Public Const gintRUN_CENTER_HEIGHT_NOOPTIONS = 950
    Public Const gintRUN_CENTER_HEIGHT_WITHOPTIONS = 1600

    Public Const gintMIN_VIEW_CENTER_HEIGHT = 2300
    Public Const gintMIN_PANEL_HEIGHT = 410

    Public Const gintDIVIDER_THICKNESS As Integer = 60
    Public Const gintSCROLLBAR_THICKNESS As Integer = 255
    Public Const gintCOLUMN_HEADER_DIV_WIDTH As Integer = 60
    Public Const gintMIN_COLUMN_WIDTH As Integer = 270

    Public Const gintSCALE_HEIGHT_OFFSET As Integer = 600

    ''wizard constants

    Public Const gintWIZARD_WIDTH As Integer = 9350
    Public Const gintWIZARD_HEIGHT As Integer = 6810
    Public Const gintWIZARD_HEADER_HEIGHT As Integer = 1000

    ''' <summary>
    ''' The sub wizard is 600 narrower, 310 shorter and has a header 110 shorter than the main
    ''' wizard (9350, 6810, 1000).
    ''' </summary>
    Public Const gintSUB_WIZARD_WIDTH As Integer = 8750
    Public Const gintSUB_WIZARD_HEIGHT As Integer = 6500
    Public Const gintSUB_WIZARD_HEADER_HEIGHT As Integer = 890

    Public Const gintIMAGE_CONTROL_WIDTH As Integer = 2250

End Module
''' <summary>
''' Client errors start at 1000, above every server error value below (the highest is 400), so the
''' two sets can be told apart by value alone.
''' </summary>
Public Enum genmERROR_CLIENT
    NO_CONNECTION = 1000
    NO_LOCAL_CONNECTION = 1001
End Enum

''' <summary>
''' Values under 100 report missing, existing, disabled or invalid records and requests; the
''' numbering skips 5, so codes must be matched by member and not assumed to be consecutive.
''' </summary>
Public Enum genmERROR_SERVER
    UNKNOWN_ERROR = 0
    PRODUCT_KEY_NOT_FOUND = 1
    INVALID_PARAMS = 2
    UNAUTHORIZED_REQUEST = 3
    INSUFFICENT_SEATS = 4
    USER_NOT_FOUND = 6
    INVALID_PASSWORD = 7
    CLIENT_NOT_FOUND = 8
    PRODUCT_NOT_FOUND = 9
    PRODUCT_DISABLED = 10
    PRODUCT_KEY_EXPIRED = 11
    PRODUCT_KEY_DISABLED = 12
    CLIENT_DISABLED = 13
    ISSUER_NOT_FOUND = 14
    DATABASE_NOT_FOUND = 15
    ISSUER_EXISTED = 16
    USER_EXISTED = 17
    MAX_CLIENT_NOT_FOUND = 18
    PRODUCT_KEY_EXISTED = 19
    LICENSEPOOL_NOT_FOUND = 20
    CORESETTINGS_NOT_FOUND = 21
    EDITION_ALREADY_EXISTS = 22
    VERSION_ALREADY_EXISTS = 23
    BLACKLISTEDWEBSITE_ALREADY_EXISTS = 24
    EDITION_NOT_FOUND = 25
    VERSION_NOT_FOUND = 26
    BLACKLISTEDWEBSITE_NOT_FOUND = 27
    UPDATEEXTENSION_NOT_FOUND = 28
    UPDATEEXTENSION_ALREADY_EXISTS = 29
    FEATURE_EXISTED = 30
    FEATURE_NOT_FOUND = 31
    EDITION_FEATURES_NOT_FOUND = 32
    PRODUCT_KEY_FEATURES_NOT_FOUND = 33
    BOTFLOW_NOT_FOUND = 34

    ''' <summary>
    ''' The 100 block reports exceeded limits on trial extensions, lifetime trial or full use, and
    ''' trial or full client counts; 200, 300 and 400 each stand alone.
    ''' </summary>
    MAX_TRIAL_EXTEND_EXCEED = 100
    MAX_LIFETIME_TRIAL_EXCEED = 101
    MAX_LIFETIME_FULL_EXCEED = 102
    MAX_CLIENT_TRIAL_EXCEED = 103
    MAX_CLIENT_FULL_EXCEED = 104

    PRODUCT_CUR_VERSION_NOT_UPDATED = 200

    NO_WEBSITES_FOUND = 300

    NO_BOTFLOWS_FOUND = 400
End Enum

''' <summary>
''' The hundreds digit gives the kind of request. 1xx values are queries, 2xx are removals and
''' deletes, 3xx are setters and 4xx are additions. 5xx values are updates, and 6xx covers key
''' generation, connection diagnostics and password reset. Legacy and New edition actions carry
''' separate IDs, so callers must pick the variant explicitly.
''' </summary>
Public Enum genmLicenseActionID
    QueryInfo = 100
    QueryUserInfo = 101
    QueryUsers = 102
    QueryClients = 103
    QueryClientInfo = 104
    QueryClientProductKeys = 105
    QueryLicensePool = 106
    QueryProductInfo = 107
    QueryProducts = 108
    QueryLicensePoolByID = 109
    QueryIssuers = 110
    QueryIssuerInfo = 111
    QueryLicensePoolByMachine = 112
    QueryMAXClients = 113
    QueryServerTime = 114
    QueryMAXClientInfo = 115
    QueryClientsWithSearchCiteria = 116
    QueryUsernames = 117
    QueryProductStats = 118
    QueryWebsiteByID = 119
    QueryCoreSettings = 120
    QueryWebsites = 121
    QueryEditions_Legacy = 122
    QueryEditionInfo_Legacy = 123
    QueryVersions = 124
    QueryVersionInfo = 125
    QueryBlacklistedWebsites = 126
    QueryBlacklistedWebsiteInfo = 127
    QueryUpdateExtensions = 128
    QueryUpdateExtensionInfo = 129
    QueryEditions_New = 130
    QueryEditionInfo_New = 131
    QueryOverriddenFeatures = 132
    QueryBotflowByID = 133
    QueryBotflowByNames = 134
    QueryBotflows = 135
    QueryBotflowActivatedState = 136

    RemoveLicense = 200
    RemoveClient = 201
    RemoveClientByID = 202
    RemoveProductKey = 203
    RemoveUser = 204
    RemoveIssuer = 205
    RemoveLicensePoolByID = 206
    RemoveLicensesByID = 207
    RemoveProduct = 208
    DeleteWebsite = 209
    DeleteEdition_Legacy = 210
    DeleteVersion = 211
    DeleteBlacklistedWebsite = 212
    DeleteUpdateExtension = 213
    DeleteEdition_New = 214
    DeleteBotflow = 215

    SetLicense = 300
    SetUser = 301
    SetProductKey = 302
    SetClient = 303
    SetTrial = 304
    SetProduct = 305
    SetLicenseByID = 306
    SetIssuer = 307
    SetPassword = 308
    SetProductKeysStateByClient = 309
    SetFTSuiteVersion = 310
    SetProductVersion = 311
    SetFTXTotalLicenses = 312
    SetWebsiteByID = 313
    SetCoreSettings = 314
    SetEditionID = 315
    SetSoftwareUpdatesExpirationDate = 316
    SetFoxBotTotalLicenses = 317
    SetLastContactDate = 318

    AddClient = 400
    AddProductKey = 401
    AddProduct = 402
    AddLicensePool = 403
    AddIssuer = 404
    AddUser = 405
    AddWebsite = 406
    AddEdition_Legacy = 407
    AddVersion = 408
    AddBlacklistedWebsite = 409
    AddUpdateExtension = 410
    AddEdition_New = 411
    AddOverriddenFeatures = 412
    AddBotflow = 413

    ''' <summary>
    ''' Updates start at 501; no member of this enum has the value 500.
    ''' </summary>
    UpdateLicense = 501
    UpdateEdition_Legacy = 502
    UpdateVersion = 503
    UpdateBlacklistedWebsite = 504
    UpdateUpdateExtension = 505
    UpdateEdition_New = 506
    UpdateOverriddenFeatures = 507
    UpdateBotflow = 508
    UpdateBotflowSignature = 509

    GenerateProductKey = 600
    ConnectionDiagnostic = 601

    ResetPassword = 602

End Enum

Public Enum genmProductStats
    All = 0
    IndividualIssuer = 1
End Enum

''' <summary>
''' Both is -1, outside the 0 and 1 used for a single state. genmStatus below uses the same three
''' values, so the two enums convert by number without a lookup.
''' </summary>
Public Enum genmSearch_State
    Both = -1
    Active = 0
    Inactive = 1
End Enum

Public Enum genmStatus
    Both = -1
    Active = 0
    Inactive = 1
End Enum

''' <summary>
''' Unknown is -1. The known orders run from 0 to 2, and each suffix gives the order of month, day
''' and year.
''' </summary>
Public Enum genmShortDateFormat
    shortDateFormat_UNKNOWN = -1
    ShortDateFormat_MDY = 0
    ShortDateFormat_DMY = 1
    ShortDateFormat_YMD = 2
End Enum
