/*
 * Stand-in for the native licence library (BQTimeLock2015.dll, BQTimeLock2015x64.dll,
 * BQTimeLock2015Netx64.dll) that 002 and 006 TimeLockRegLic call through DllImport/Declare.
 * The real library cannot be had here, so every entry point the code calls refuses: no key is
 * ever accepted, the time lock is reported, nothing is registered or written. The string
 * arguments (ANSI buffers, VBByRefStr) are left untouched.
 *
 * Return values, as the callers read them:
 *   IsLicKeyOk, IsRegKeyOK: 0 = key OK; 1 = not OK.
 *   CheckTimeLockInternal: 0 = normal mode; 999 = trial licence expired (the lock).
 *   gf_WriteRegKey, RegisterEval: 0 = written/registered; 1 = failed.
 */

#define NOT_OK 1
#define TIME_LOCKED 999

int IsLicKeyOk(char *strLicKey, char *strNUsers, char *strCoName, char *strProdCode,
               char *strAppendChars)
{
    (void)strLicKey; (void)strNUsers; (void)strCoName; (void)strProdCode; (void)strAppendChars;
    return NOT_OK;
}

int IsRegKeyOK(char *strRegKey, char *strCoName, char *strProdCode, char *strAppendChars)
{
    (void)strRegKey; (void)strCoName; (void)strProdCode; (void)strAppendChars;
    return NOT_OK;
}

int CheckTimeLockInternal(char *strCoName, char *strProdCode, char *strAppendChars,
                          char *strAppName, char *lpszHelpFilePathName, int lnHelpMapID,
                          int nFromUserManag)
{
    (void)strCoName; (void)strProdCode; (void)strAppendChars; (void)strAppName;
    (void)lpszHelpFilePathName; (void)lnHelpMapID; (void)nFromUserManag;
    return TIME_LOCKED;
}

int gf_WriteRegKey(char *strRegKey, char *strAppCode, char *strAppendChars)
{
    (void)strRegKey; (void)strAppCode; (void)strAppendChars;
    return NOT_OK;
}

int RegisterEval(char *strEvalKey, char *strAppCode, char *strAppChars)
{
    (void)strEvalKey; (void)strAppCode; (void)strAppChars;
    return NOT_OK;
}
