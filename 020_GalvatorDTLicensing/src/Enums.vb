''' <summary>
''' Shared enumerations for license state, requests and dialog results. Several have explicit
''' numbers because LicenseManagement casts them to Integer for its COM callers, so changing a value
''' changes what those callers receive.
''' </summary>
Public Enum ActivationDialogCloseMode
    NormalClose = 0
    NotClosed = 1
    ''' <summary>
    ''' ManageLicense returns these non-sequential values as raw integers. CloseLicenseChanged is
    ''' the code it returns after switching the user to the trial license.
    ''' </summary>
    CloseLicenseReturned = 78
    CloseLicenseChanged = 137
    CloseLicenseSystemChanged = 139
End Enum

Friend Enum ActivationRequestType
    LicenseActivation = 0
    LicenseDeactivation = 1
    LicenseRenewal = 2
    LicenseCryptlexTrialActivation = 3
    LicenseCryptlexTrialExtension = 4
End Enum

Friend Enum ActivationStatus
    Unknown = -1
    None = 0
    Galvator = 1
    Enterprise = 2
    Borrowed = 3
End Enum

Friend Enum ActivationWizardReturnCode
    Cancel = 0
    LicenseChangePending = 1
    LicenseChanged = 2
    PreviousDialog = 3
    NextDialog = 4
    LicenseSystemChanged = 5
End Enum

Friend Enum ClientLicenseAction
    None = 0
    Purchase = 1
    ActivateExistingLicense = 2
    ActivateNewLicense = 3
    Deactivate = 4
    SelectLicense = 5
    ResumePendingActivation = 6
    ResetPendingActivation = 7
    ResumePendingDeactivation = 8
    ResetPendingDeactivation = 9
    BorrowCheckOut = 10
    BorrowReturn = 11
    Repair = 12
    Renew = 13
    StartTrial = 14
    ExtendTrial = 15
End Enum

Friend Enum CryptlexServer
    Production = 0
    Testing = 1
    Development = 2
End Enum

Friend Enum FailureReason
    None = 0
    Unknown = 1
    LicenseExpired = 2
    CantReachNetworkServer = 3
    RemoteAccessNotAllowed = 4
    AllConcurrentLicensesInUse = 5
    NoLicenseForProduct = 6
    CertificateFileNotFound = 7
    CertificateFileInvalid = 8
    LicenseBroken = 9
    LicenseDisabled = 10
    MachineSignatureChanged = 11
    ''' <summary>
    ''' ManageLicense offers the trial switch only when the calling license fails with
    ''' MaintenanceExpired and the alternate evaluation license has a reason of None.
    ''' </summary>
    MaintenanceExpired = 12
    InsufficientLicenseVersion = 13
    ExpiredSubscription = 14
    ServerOSNotAllowed = 15
    VMNotAllowed = 16
    BetaProductCantUseNonBetaLicense = 17
    NonBetaProductCantUseBetaLicense = 18
    SubscriptionInformationNotAvailable = 19
    LicenseObsolete = 20
    LicenseActivationDeleted = 21
    LicenseSuspended = 22
    LicenseRevoked = 23
    NoLicenseFound = 24
    InvalidLicense = 25
End Enum

Friend Enum LexFloatServerCallStatus
    Success = 0
    Failure = 1
End Enum

Friend Enum LicenseModel
    Standalone = 0
    Course = 1
    Student = 2
    ServerConcurrent = 3
    ServerEnterprise = 4
    StandaloneSubscription = 5
    NetworkSubscription = 6
    ''' <summary>
    ''' Unknown is the last value here (7), unlike ActivationStatus and LicenseSource, which use -1
    ''' for their unknown or invalid member.
    ''' </summary>
    Unknown = 7
End Enum

Friend Enum LicenseSource
    Invalid = -1
    TrustedStorage = 0
    ''' <summary>
    ''' ManageLicense passes Certificate as its Integer value to PFX8_SetLicenseToUseByLicense when
    ''' it switches to the trial.
    ''' </summary>
    Certificate = 1
    ConcurrentNetwork = 2
    Registry = 3
    NetworkServer = 4
    ElmComponents = 5
    Cryptlex = 6
End Enum

Friend Enum Operation
    Activate = 0
    Deactivate = 1
    ActivateTrial = 2
End Enum

Friend Enum SelectLicenseReturnCode
    Cancel = 0
    LicenseChanged = 1
    LicenseSystemChanged = 2
End Enum

Friend Enum ServerNetworkType
    Invalid = -1
    Concurrent = 0
    Enterprise = 1
End Enum

Friend Enum ServerViewMode
    Cryptlex = 0
    Flexera = 1
End Enum

''' <summary>
''' Each uninstaller COM entry point returns Canceled only on OperationCanceledException. Any other
''' exception is displayed and still yields OK, so the uninstall goes on.
''' </summary>
Friend Enum UninstallerQueryReturnCodes
    Canceled = 0
    OK = 1
End Enum

Friend Enum WizardDialogStep
    RenewLicenseDialog = 0
    IDDialog = 1
    NumberOfUsersDialog = 2
    AutomaticActivationDialog = 3
    ManualActivationDialog = 4
    RestrictedActivationDialog = 5
End Enum
