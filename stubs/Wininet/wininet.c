/* Stand-in for wininet.dll's InternetGetConnectedState (Windows only), which 009 VelneVan asks before it
 * looks for updates. Connected when a network interface other than the loopback is up and running with an
 * IPv4 or IPv6 address: the flags are then INTERNET_CONNECTION_LAN | INTERNET_CONNECTION_CONFIGURED and the
 * result is TRUE; otherwise the flags are 0 and the result is FALSE. Built as libwininet.so, mapped by
 * 009_VelneVan/src/app.config. */
#include <ifaddrs.h>
#include <net/if.h>
#include <stddef.h>
#include <sys/socket.h>

#define INTERNET_CONNECTION_LAN 0x02
#define INTERNET_CONNECTION_CONFIGURED 0x40

int InternetGetConnectedState(int *lpdwFlags, int dwReserved)
{
    struct ifaddrs *list, *a;
    int connected = 0;

    (void)dwReserved;
    if (getifaddrs(&list) == 0) {
        for (a = list; a != NULL; a = a->ifa_next)
            if (a->ifa_addr != NULL && (a->ifa_addr->sa_family == AF_INET || a->ifa_addr->sa_family == AF_INET6)
                && (a->ifa_flags & IFF_UP) && (a->ifa_flags & IFF_RUNNING) && !(a->ifa_flags & IFF_LOOPBACK))
                connected = 1;
        freeifaddrs(list);
    }
    if (lpdwFlags != NULL)
        *lpdwFlags = connected ? INTERNET_CONNECTION_LAN | INTERNET_CONNECTION_CONFIGURED : 0;
    return connected;
}
