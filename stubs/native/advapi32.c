/* Stand-in for the advapi32 SID functions that 014_IISConfig P/Invokes (ConvertStringSidToSid,
   LookupAccountSid), mapped from "advapi32.dll" by the <dllmap> lines of IISTool.exe.config.
   A SID is kept in its string form; the well-known SIDs the code asks for resolve to their names. */
#include <errno.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_INVALID_SID 1337
#define ERROR_NONE_MAPPED 1332
#define ERROR_INSUFFICIENT_BUFFER 122
#define SidTypeWellKnownGroup 5

static const char *well_known[][3] = { /* SID, domain, name */
    { "S-1-1-0", "", "Everyone" },
};

/* The SID is returned in memory that Marshal.FreeHGlobal (free) releases. */
int ConvertStringSidToSid(const char *stringSid, char **sid)
{
    if (stringSid == NULL || strncmp(stringSid, "S-1-", 4) != 0) {
        errno = ERROR_INVALID_SID;
        return 0;
    }
    *sid = strdup(stringSid);
    return 1;
}

int LookupAccountSid(const char *systemName, const char *sid, char *name, int *cbName,
                     char *domain, int *cbDomain, int *use)
{
    size_t i;
    for (i = 0; i < sizeof(well_known) / sizeof(well_known[0]); i++) {
        int nameLen = (int)strlen(well_known[i][2]) + 1, domainLen = (int)strlen(well_known[i][1]) + 1;
        if (strcmp(sid, well_known[i][0]) != 0)
            continue;
        if (*cbName < nameLen || *cbDomain < domainLen) {
            *cbName = nameLen;
            *cbDomain = domainLen;
            errno = ERROR_INSUFFICIENT_BUFFER;
            return 0;
        }
        strcpy(name, well_known[i][2]);
        strcpy(domain, well_known[i][1]);
        *use = SidTypeWellKnownGroup;
        return 1;
    }
    errno = ERROR_NONE_MAPPED;
    return 0;
}
