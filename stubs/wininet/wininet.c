/* Stands in for wininet.dll (Windows), only InternetGetConnectedStateEx, as AltaVel's modFunctions
   declares it: it answers connected over the LAN, naming the connection after the first network
   interface that is up (one other than loopback if there is one, else loopback: every server of
   this environment listens there). Built by build.sh as dist/libwininet.so. */
#include <ifaddrs.h>
#include <net/if.h>
#include <string.h>

#define INTERNET_CONNECTION_LAN 0x02
#define INTERNET_CONNECTION_OFFLINE 0x20

int InternetGetConnectedStateEx(int *lpdwFlags, char *lpszConnectionName, int dwNameLen, int dwReserved)
{
    struct ifaddrs *list = NULL, *ifa;
    const char *name = NULL;

    (void)dwReserved;
    if (getifaddrs(&list) == 0) {
        for (ifa = list; ifa != NULL; ifa = ifa->ifa_next) {
            if (ifa->ifa_addr == NULL || !(ifa->ifa_flags & IFF_UP))
                continue;
            if (!(ifa->ifa_flags & IFF_LOOPBACK)) { name = ifa->ifa_name; break; }
            if (name == NULL) name = ifa->ifa_name;
        }
    }
    if (lpdwFlags != NULL)
        *lpdwFlags = name != NULL ? INTERNET_CONNECTION_LAN : INTERNET_CONNECTION_OFFLINE;
    if (name != NULL && lpszConnectionName != NULL && dwNameLen > 0) {
        strncpy(lpszConnectionName, name, dwNameLen - 1);
        lpszConnectionName[dwNameLen - 1] = '\0';
    }
    if (list != NULL) freeifaddrs(list);
    return name != NULL;
}
