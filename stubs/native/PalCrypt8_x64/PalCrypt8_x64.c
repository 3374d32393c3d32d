/* Stands in for the Cryptlex licence library PalCrypt8_x64.dll: it holds no licence, so every checkout, activation and trial is refused. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

/* Exception ids this library hands out; PCT8_GetExceptionInfoVB turns them into texts. */
enum { PCT_NOT_CRYPTLEX = 1, PCT_NO_LICENSE };

static const struct { int id, messageId; const char *name, *method, *message; } s_Exceptions[] = {
    { PCT_NOT_CRYPTLEX, 3001, "PalCryptlexLicenseToUseIsNotCryptlexLicense", "PCT8_CheckOutProduct2VB",
      "No Cryptlex licence is selected for use on this computer." },
    { PCT_NO_LICENSE, 3002, "PalCryptlexNoAvailableLicense", "PCT8_UpdateLocalLicenseVB",
      "No licence for this product was found on this computer." },
};

/* The licence record of PalFlexServerLicenseInfo, as far as this library writes it. */
typedef struct { int16_t major, minor, revision, isBeta; } VersionInfo;
typedef struct { int16_t year, month, day; } DateInfo;
typedef struct {
    int32_t source, failureReason;
    void *failureReasonExtraInfo, *signature;
    int32_t licenseProduct;
    VersionInfo licenseVersion;
    int32_t edition, productType;
    void *serialNumber;
    int32_t activationStatus;
    int16_t isBroken, isDisabled, canBeCheckedOut;
} LicenseInfo;

#define LICENSE_SOURCE_INVALID (-1)
#define FAILURE_NO_LICENSE_FOR_PRODUCT 6

/* A BSTR as Mono's marshaller reads and frees it: a byte length before UTF-16 text. */
static void SetBstr(uint16_t **target, const char *text)
{
    size_t n = strlen(text), i;
    uint32_t *block = malloc(4 + n * 2 + 2);
    if (*target != NULL)
        free((char *)*target - 4);
    *target = NULL;
    if (block == NULL)
        return;
    block[0] = (uint32_t)(n * 2);
    *target = (uint16_t *)(block + 1);
    for (i = 0; i <= n; i++)
        (*target)[i] = (unsigned char)text[i];
}

static int s_InitCount;

/* The library starts (0 = success); it simply has no licence to offer. */
int PCT5_InitLibraryVB(void) { s_InitCount++; return 0; }
int64_t PCT5_FreeLibraryVB(void) { if (s_InitCount > 0) s_InitCount--; return 0; }

int PCT8_GetExceptionInfoVB(int exceptionId, int languageId, uint16_t **exceptionName, uint16_t **methodName,
                            uint16_t **message, int *messageId)
{
    size_t i;
    (void)languageId;
    for (i = 0; i < sizeof(s_Exceptions) / sizeof(s_Exceptions[0]); i++)
        if (s_Exceptions[i].id == exceptionId) {
            SetBstr(exceptionName, s_Exceptions[i].name);
            SetBstr(methodName, s_Exceptions[i].method);
            SetBstr(message, s_Exceptions[i].message);
            *messageId = s_Exceptions[i].messageId;
            return 1;
        }
    return 0;
}

/* No Cryptlex licence is selected, so the caller falls back to the FlexNet library, which has none either. */
int PCT8_CheckOutProduct2VB(int parentWnd, const char *productName, const char *productVersion, int languageId,
                            int requiredPermissions, int *productHandle)
{
    (void)parentWnd; (void)productName; (void)productVersion; (void)languageId; (void)requiredPermissions;
    *productHandle = 0;
    return PCT_NOT_CRYPTLEX;
}

/* There is no licence to bring up to date. */
int PCT8_UpdateLocalLicenseVB(int timeOutInSecs) { (void)timeOutInSecs; return PCT_NO_LICENSE; }

/* Restricted (offline-only) activation mode is off: 0. */
int PCT8_GetRestrictedModeVB(int *mode) { *mode = 0; return 0; }

/* No verified trial has been started, none is valid, and none is offered. */
int PCT8_UseCryptlexVerifiedTrialsVB(void) { return 0; }
int PCT8_CryptlexTrialIsValidVB(void) { return 0; }
int PCT8_CryptlexTrialIsExpiredVB(void) { return 0; }

/* The licence to use for a product: none, so the record says the source is invalid and nothing can be checked out. */
void PCT8_GetLicenseToUseVB(const char *productName, const char *productVersion, LicenseInfo *license)
{
    (void)productName; (void)productVersion;
    license->source = LICENSE_SOURCE_INVALID;
    if (license->failureReason == 0)
        license->failureReason = FAILURE_NO_LICENSE_FOR_PRODUCT;
    license->canBeCheckedOut = 0;
}
