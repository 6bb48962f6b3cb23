/* Device stand-in for CoreDll.dll's KernelIoControl (Windows CE), built into libCoreDll.so.
   It answers IOCTL_HAL_GET_DEVICEID with a DEVICE_ID buffer: size at byte 0, preset-ID offset and
   size at bytes 4 and 8, platform GUID offset and size at 12 and 16. The preset ID is the first 8
   bytes and the GUID the 16 bytes of /etc/machine-id. A short buffer gets ERROR_INSUFFICIENT_BUFFER
   with the size it needs in its first four bytes. Every other control code is ERROR_NOT_SUPPORTED. */
#include <errno.h>
#include <stdio.h>
#include <string.h>

#define IOCTL_HAL_GET_DEVICEID 0x01010054
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INSUFFICIENT_BUFFER 122
#define HEADER 20
#define PRESET_SIZE 8
#define GUID_SIZE 16

static void put_int(unsigned char *at, int value)
{
    memcpy(at, &value, sizeof value);
}

static void machine_id(unsigned char id[GUID_SIZE])
{
    char text[64] = "";
    unsigned int byte;
    int i;
    FILE *file = fopen("/etc/machine-id", "r");
    memset(id, 0, GUID_SIZE);
    if (file == NULL)
        return;
    if (fgets(text, sizeof text, file) != NULL)
        for (i = 0; i < GUID_SIZE && sscanf(text + 2 * i, "%2x", &byte) == 1; i++)
            id[i] = (unsigned char)byte;
    fclose(file);
}

int KernelIoControl(int code, void *in_buf, int in_size, unsigned char *out_buf, int out_size, int *returned)
{
    const int needed = HEADER + PRESET_SIZE + GUID_SIZE;
    unsigned char id[GUID_SIZE];
    (void)in_buf;
    (void)in_size;
    if (code != IOCTL_HAL_GET_DEVICEID) {
        errno = ERROR_NOT_SUPPORTED;
        return 0;
    }
    if (out_buf == NULL || out_size < needed) {
        if (out_buf != NULL && out_size >= 4)
            put_int(out_buf, needed);
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    machine_id(id);
    put_int(out_buf, needed);
    put_int(out_buf + 4, HEADER);
    put_int(out_buf + 8, PRESET_SIZE);
    put_int(out_buf + 12, HEADER + PRESET_SIZE);
    put_int(out_buf + 16, GUID_SIZE);
    memcpy(out_buf + HEADER, id, PRESET_SIZE);
    memcpy(out_buf + HEADER + PRESET_SIZE, id, GUID_SIZE);
    if (returned != NULL)
        *returned = needed;
    return 1;
}
