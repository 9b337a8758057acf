/*
 * Stand-in for this machine: the licence library the programs declare (BQTimeLock2016*.dll),
 * which can't be had here. It always refuses: no key, registration or evaluation key is ever
 * accepted, and the time lock answers 999 (the evaluation period is over). Mono loads it under
 * each of the names the Declares use (see build.sh).
 */
int CheckTimeLockInternal(const char *coName, const char *prodCode, const char *appendChars,
                          const char *appName, const char *helpFile, int helpMapId, int fromUserManag)
{
    return 999;
}

int IsRegKeyOK(const char *regKey, const char *coName, const char *prodCode, const char *appendChars)
{
    return 1;
}

int IsLicKeyOk(const char *licKey, const char *nUsers, const char *coName, const char *prodCode,
               const char *appendChars)
{
    return 1;
}

int gf_WriteRegKey(const char *regKey, const char *appCode, const char *appendChars)
{
    return 0;
}

int RegisterEval(const char *evalKey, const char *appCode, const char *appChars)
{
    return 0;
}
