/* Stand-in for Windows' iphlpapi.dll (GetTcpTable, SetTcpEntry), built as libiphlpapi.so so that
   Mono finds it for DllImport("iphlpapi.dll"). It reads this machine's IPv4 TCP table from
   /proc/net/tcp and closes a connection with `ss -K` (SOCK_DESTROY, needs root). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122
#define MIB_TCP_STATE_DELETE_TCB 12

typedef struct {
    int state;
    unsigned int local_addr; /* bytes in dotted order */
    int local_port;          /* network byte order in the low 16 bits */
    unsigned int remote_addr;
    int remote_port;
} tcp_row;

/* Linux TCP state numbers (1 ESTABLISHED .. 11 CLOSING) to the MIB_TCP_STATE numbers. */
static const int mib_state[] = {0, 5, 3, 4, 6, 7, 11, 1, 8, 10, 2, 9};

static int swap16(int port) { return ((port >> 8) & 0xFF) | ((port & 0xFF) << 8); }

/* Reads /proc/net/tcp into a new array (to be freed) and sets *count to its rows. */
static tcp_row *read_table(int *count) {
    FILE *f = fopen("/proc/net/tcp", "r");
    char line[512];
    tcp_row *rows = NULL;
    int capacity = 0;
    *count = 0;
    if (!f) return NULL;
    if (!fgets(line, sizeof line, f)) { fclose(f); return NULL; }
    while (fgets(line, sizeof line, f)) {
        unsigned int laddr, lport, raddr, rport, st;
        tcp_row *r;
        if (sscanf(line, " %*d: %8X:%4X %8X:%4X %2X", &laddr, &lport, &raddr, &rport, &st) != 5) continue;
        if (*count == capacity) {
            capacity = capacity ? capacity * 2 : 64;
            rows = realloc(rows, capacity * sizeof(tcp_row));
        }
        r = &rows[(*count)++];
        r->state = st < sizeof mib_state / sizeof mib_state[0] ? mib_state[st] : 0;
        r->local_addr = laddr;
        r->local_port = swap16((int)lport);
        r->remote_addr = raddr;
        r->remote_port = swap16((int)rport);
    }
    fclose(f);
    return rows;
}

/* A buffer too small for the table gets the size needed and 122, and is left as it was. */
int GetTcpTable(void *pTcpTable, int *pdwSize, int bOrder) {
    int count, result = 0;
    tcp_row *rows = read_table(&count);
    int needed = (int)sizeof(int) + count * (int)sizeof(tcp_row);
    (void)bOrder;
    if (pTcpTable == NULL || *pdwSize < needed) {
        *pdwSize = needed;
        result = ERROR_INSUFFICIENT_BUFFER;
    } else {
        *(int *)pTcpTable = count;
        if (count > 0) memcpy((char *)pTcpTable + sizeof(int), rows, count * sizeof(tcp_row));
    }
    free(rows);
    return result;
}

static void dotted(unsigned int addr, char *out) {
    const unsigned char *b = (const unsigned char *)&addr;
    sprintf(out, "%u.%u.%u.%u", b[0], b[1], b[2], b[3]);
}

int SetTcpEntry(const tcp_row *pTcprow) {
    int count, i, found = 0;
    char src[16], dst[16], command[160];
    tcp_row *rows;
    if (pTcprow->state != MIB_TCP_STATE_DELETE_TCB) return ERROR_INVALID_PARAMETER;
    rows = read_table(&count);
    for (i = 0; i < count; i++)
        if (rows[i].local_addr == pTcprow->local_addr && rows[i].local_port == pTcprow->local_port &&
            rows[i].remote_addr == pTcprow->remote_addr && rows[i].remote_port == pTcprow->remote_port)
            found = 1;
    free(rows);
    if (!found) return ERROR_INVALID_PARAMETER;
    dotted(pTcprow->local_addr, src);
    dotted(pTcprow->remote_addr, dst);
    snprintf(command, sizeof command, "ss -K src %s sport = %d dst %s dport = %d >/dev/null 2>&1",
             src, swap16(pTcprow->local_port), dst, swap16(pTcprow->remote_port));
    return system(command) == 0 ? 0 : ERROR_INVALID_PARAMETER;
}
