/*
 * Stand-in for the phone's own DLLs (coredll, aygshell): the calls that the program reaches.
 * Each prints its name and arguments and returns success, in place of what the phone did:
 * start a program, show or minimize a window, add or remove a notification of the shell.
 */
#include <stdint.h>
#include <stdio.h>

typedef struct {
    const uint16_t *pszTitle;
    uintptr_t wpCmd;
    uint32_t grfFlags;
} SOFTKEYNOTIFY;

typedef struct {
    uint32_t cbStruct;
    uint32_t dwID;
    int32_t npPriority;
    uint32_t csDuration;
    void *hicon;
    uint32_t grfFlags;
    unsigned char clsid[16];
    void *hwndSink;
    const uint16_t *pszHTML;
    const uint16_t *pszTitle;
    intptr_t lParam;
    SOFTKEYNOTIFY rgskn[2];
    const uint16_t *pszTodaySK;
    const uint16_t *pszTodayExec;
} SHNOTIFICATIONDATA;

/* Prints a UTF-16 string (as the shell takes its texts) as UTF-8. */
static void print_wide(const uint16_t *text)
{
    for (; text && *text; text++) {
        unsigned c = *text;
        if (c < 0x80) {
            putchar((int)c);
        } else if (c < 0x800) {
            putchar(0xC0 | (c >> 6));
            putchar(0x80 | (c & 0x3F));
        } else {
            putchar(0xE0 | (c >> 12));
            putchar(0x80 | ((c >> 6) & 0x3F));
            putchar(0x80 | (c & 0x3F));
        }
    }
}

void *CreateProcess(const char *imageName, const char *cmdLine, void *processAttributes, void *threadAttributes,
                    int32_t inheritHandles, int32_t creationFlags, void *environment, void *currentDir,
                    void *startupInfo, void *processInfo)
{
    printf("CreateProcess: %s %s\n", imageName ? imageName : "", cmdLine ? cmdLine : "");
    fflush(stdout);
    return (void *)1;
}

int32_t ShowWindow(void *hwnd, int32_t cmdShow)
{
    printf("ShowWindow: window %p, show command %d\n", hwnd, cmdShow);
    fflush(stdout);
    return 1;
}

int32_t SHNotificationAdd(const SHNOTIFICATIONDATA *data)
{
    printf("SHNotificationAdd: id %u, sink %p, caption \"", data->dwID, data->hwndSink);
    print_wide(data->pszTitle);
    printf("\", text \"");
    print_wide(data->pszHTML);
    printf("\"");
    for (int key = 0; key < 2; key++) {
        printf(", %s soft key \"", key == 0 ? "left" : "right");
        print_wide(data->rgskn[key].pszTitle);
        printf("\" (command 0x%lx)", (unsigned long)data->rgskn[key].wpCmd);
    }
    printf("\n");
    fflush(stdout);
    return 0;
}

int32_t SHNotificationRemove(const unsigned char *clsid, uint32_t id)
{
    printf("SHNotificationRemove: id %u\n", id);
    fflush(stdout);
    return 0;
}
