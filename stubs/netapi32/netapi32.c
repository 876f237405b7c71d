/* Stand-in for Windows' netapi32.dll (a host these machines lack), built as libnetapi32.so and put beside each
 * program; the programs' .config files map every spelling the parts use onto it. It holds only
 * NetWkstaGetInfo (level 100) and NetApiBufferFree. For this machine (no server name, or this machine's own
 * name) NetWkstaGetInfo answers this machine's name and its domain: the machine's DNS domain, else WORKGROUP,
 * as Windows answers for a machine outside a domain. For any other computer it answers the error Windows gives
 * for a computer it cannot reach. The other netapi32 functions are absent: their callers take their error path.
 * The parts declare it with VB's Declare, whose String arguments Mono hands over as 8-bit (UTF-8) strings even
 * where the Declare says Unicode: the server name is read so. */
#define _GNU_SOURCE
#include <ctype.h>
#include <netdb.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define NERR_Success 0
#define ERROR_BAD_NETPATH 53
#define ERROR_INVALID_LEVEL 124
#define PLATFORM_ID_NT 500

typedef uint16_t WCHAR;

typedef struct {
    uint32_t wki100_platform_id;
    WCHAR *wki100_computername;
    WCHAR *wki100_langroup;
    uint32_t wki100_ver_major;
    uint32_t wki100_ver_minor;
} WKSTA_INFO_100;

/* This machine's name as Windows gives it: the host name's first label in upper case. */
static void computer_name(char *name, size_t size)
{
    gethostname(name, size - 1);
    name[size - 1] = 0;
    char *dot = strchr(name, '.');
    if (dot) *dot = 0;
    for (char *c = name; *c; c++) *c = (char)toupper((unsigned char)*c);
}

/* The machine's DNS domain (what follows the host's first label), else WORKGROUP. */
static void domain_name(char *domain, size_t size)
{
    char host[256];
    const char *dot;
    struct addrinfo hints, *info = NULL;
    gethostname(host, sizeof host - 1);
    host[sizeof host - 1] = 0;
    dot = strchr(host, '.');
    if (!dot) {
        memset(&hints, 0, sizeof hints);
        hints.ai_flags = AI_CANONNAME;
        if (getaddrinfo(host, NULL, &hints, &info) == 0 && info && info->ai_canonname) {
            strncpy(host, info->ai_canonname, sizeof host - 1);
            dot = strchr(host, '.');
        }
        if (info) freeaddrinfo(info);
    }
    strncpy(domain, dot && dot[1] ? dot + 1 : "WORKGROUP", size - 1);
    domain[size - 1] = 0;
}

/* Whether a server name (with or without leading backslashes) names this machine. */
static int is_this_machine(const char *server, const char *name)
{
    if (!server || !server[0]) return 1;
    while (*server == '\\') server++;
    return strcasecmp(server, name) == 0;
}

static WCHAR *put_wide(WCHAR *to, const char *from)
{
    while (*from) *to++ = (unsigned char)*from++;
    *to++ = 0;
    return to;
}

uint32_t NetWkstaGetInfo(const char *servername, uint32_t level, uint8_t **bufptr)
{
    char name[256], domain[256];
    WKSTA_INFO_100 *info;
    computer_name(name, sizeof name);
    if (!is_this_machine(servername, name)) return ERROR_BAD_NETPATH;
    if (level != 100) return ERROR_INVALID_LEVEL;
    domain_name(domain, sizeof domain);
    info = malloc(sizeof *info + (strlen(name) + strlen(domain) + 2) * sizeof(WCHAR));
    if (!info) return 8; /* ERROR_NOT_ENOUGH_MEMORY */
    info->wki100_platform_id = PLATFORM_ID_NT;
    info->wki100_computername = (WCHAR *)(info + 1);
    info->wki100_langroup = put_wide(info->wki100_computername, name);
    put_wide(info->wki100_langroup, domain);
    info->wki100_ver_major = 10;
    info->wki100_ver_minor = 0;
    *bufptr = (uint8_t *)info;
    return NERR_Success;
}

uint32_t NetApiBufferFree(void *buffer)
{
    free(buffer);
    return NERR_Success;
}
