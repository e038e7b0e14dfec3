/*
 * Stand-in for CspStat64.dll, the DS620 printers' device library, which can't be had here.
 * It exports only what Project1 calls. The attached printers are read at each call from the
 * text file that CSPSTAT_PRINTERS names, one printer a line, the line's position being its
 * port index: "<model code> <printer number> <firmware version text>", e.g. "20 3 DS620 1.10".
 * Bytes sent to a printer are logged, one line a call, to the file that CSPSTAT_LOG names;
 * the stand-in printer answers a query with the command's own bytes.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* Reads the line of this port into model, number and firmware; 0 when there is none. */
static int read_port(int port, int *model, int *number, char *firmware, size_t size)
{
    const char *path = getenv("CSPSTAT_PRINTERS");
    FILE *f = path ? fopen(path, "r") : NULL;
    char line[512];
    int n = 0, found = 0, used = 0;

    if (!f)
        return 0;
    while (fgets(line, sizeof line, f)) {
        if (n++ != port)
            continue;
        if (sscanf(line, "%d %d %n", model, number, &used) >= 2) {
            line[strcspn(line, "\r\n")] = '\0';
            snprintf(firmware, size, "%s", line + used);
            found = 1;
        }
        break;
    }
    fclose(f);
    return found;
}

static int attached(int port)
{
    int model, number;
    char firmware[256];
    return read_port(port, &model, &number, firmware, sizeof firmware);
}

/* Takes the bytes for a printer: one line in CSPSTAT_LOG; returns their count. */
static int take(const char *name, int port, const unsigned char *data, int len)
{
    const char *path = getenv("CSPSTAT_LOG");
    FILE *f;
    int i;

    if (!attached(port) || len < 0)
        return 0;
    if (path && (f = fopen(path, "a"))) {
        fprintf(f, "%s %d %d ", name, port, len);
        for (i = 0; i < len; i++)
            fprintf(f, "%02X", data[i]);
        fputc('\n', f);
        fclose(f);
    }
    return len;
}

/* Sends a command and answers with its echo, cut to the reply buffer's size. */
static int query(const char *name, int port, const unsigned char *cmd, int len, char *ret, int size)
{
    int n = take(name, port, cmd, len);

    if (n > size)
        n = size;
    memcpy(ret, cmd, n);
    if (n < size)
        ret[n] = '\0';
    return n;
}

int GetPrinterPortNum(unsigned char *portArray, int *Size)
{
    int model, number, port = 0;
    char firmware[256];

    while (read_port(port, &model, &number, firmware, sizeof firmware) && (port + 1) * 2 <= *Size) {
        portArray[port * 2] = (unsigned char)model;
        portArray[port * 2 + 1] = (unsigned char)number;
        port++;
    }
    return port;
}

/* The stand-in lists every attached printer; the filter setting changes nothing here. */
int SetPrinterFilter(int lFilter)
{
    return 1;
}

int GetFirmwVersion(int lPortNum, char *s)
{
    int model, number;
    char firmware[256];

    if (!read_port(lPortNum, &model, &number, firmware, sizeof firmware))
        return 0;
    strcpy(s, firmware);
    return (int)strlen(firmware);
}

/* The exports that send bytes to a printer, and those that read its reply. */
#define SENDER(name) \
    int name(int lPortNum, const unsigned char *lpBuff, int bLen) { return take(#name, lPortNum, lpBuff, bLen); }
#define QUERY(name) \
    int name(int lPortNum, const unsigned char *lpCmd, int dwCmdLen, char *lpRetBuff, int dwRetBuffSize) \
    { return query(#name, lPortNum, lpCmd, dwCmdLen, lpRetBuff, dwRetBuffSize); }

SENDER(SetCommand)
SENDER(CvSetCommand)
SENDER(SetFirmwDataWrite)
SENDER(SetDunitFirmwDataWrite)
SENDER(SetColorDataVersion)
SENDER(CvSetColorDataVersion)
SENDER(SetColorDataWrite)
QUERY(GetCommandEX)
QUERY(CvGetCommandEX)

int CvGetCommand(int lPortNum, const unsigned char *lpCmd, int dwCmdLen, char *lpRetBuff, int dwRetBuffSize, int *lpdwRetLen)
{
    *lpdwRetLen = query("CvGetCommand", lPortNum, lpCmd, dwCmdLen, lpRetBuff, dwRetBuffSize);
    return *lpdwRetLen;
}
