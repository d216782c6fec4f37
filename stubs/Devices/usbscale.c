/* Stand-in for the USB HID side of Windows (the setupapi.dll, hid.dll and kernel32 CreateFile
 * calls that 007_EllaNex's CUSBScale makes), for machines without such devices. A HID device is a
 * file in the folder hid/ under the working directory (or $HID_DIR when set), holding lines
 * VendorID=<hex>, ProductID=<hex>, VersionNumber=<hex> and SerialNumber=<text>; its device path is
 * that file's path. SetupDiGetClassDevs lists the folder for the HID interface class, CreateFile
 * opens a device file, HidD_GetAttributes and HidD_GetSerialNumberString read it. */
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_NO_MORE_ITEMS 259
#define ERROR_INVALID_USER_BUFFER 1784
#define DIGCF_DEVICEINTERFACE 0x10

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;
static const GUID HidGuid = { 0x4D1E55B2, 0xF16F, 0x11CF, { 0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30 } };

typedef struct { uint32_t cbSize; GUID InterfaceClassGuid; uint32_t Flags; uintptr_t Reserved; } SP_DEVICE_INTERFACE_DATA;
typedef struct { uint32_t cbSize; char DevicePath[1]; } SP_DEVICE_INTERFACE_DETAIL_DATA_A;
typedef struct { uint32_t Size; uint16_t VendorID, ProductID, VersionNumber; } HIDD_ATTRIBUTES;
typedef struct { int count; char **paths; } DeviceList;

static int by_name(const void *a, const void *b) { return strcmp(*(char *const *)a, *(char *const *)b); }

void HidD_GetHidGuid(GUID *guid) { *guid = HidGuid; }

DeviceList *SetupDiGetClassDevs(const GUID *guid, void *enumerator, void *parent, int flags)
{
    const char *dir = getenv("HID_DIR") ? getenv("HID_DIR") : "hid";
    DeviceList *list = calloc(1, sizeof(DeviceList));
    DIR *d;
    struct dirent *e;
    if (!(flags & DIGCF_DEVICEINTERFACE) || memcmp(guid, &HidGuid, sizeof(GUID)) != 0 || (d = opendir(dir)) == NULL)
        return list;
    while ((e = readdir(d)) != NULL) {
        if (e->d_name[0] == '.') continue;
        list->paths = realloc(list->paths, (list->count + 1) * sizeof(char *));
        list->paths[list->count] = malloc(strlen(dir) + strlen(e->d_name) + 2);
        sprintf(list->paths[list->count++], "%s/%s", dir, e->d_name);
    }
    closedir(d);
    qsort(list->paths, list->count, sizeof(char *), by_name);
    return list;
}

int SetupDiEnumDeviceInterfaces(DeviceList *list, void *info, const GUID *guid, int index, SP_DEVICE_INTERFACE_DATA *data)
{
    if (data->cbSize != sizeof(SP_DEVICE_INTERFACE_DATA)) { errno = ERROR_INVALID_USER_BUFFER; return 0; }
    if (index < 0 || index >= list->count) { errno = ERROR_NO_MORE_ITEMS; return 0; }
    data->InterfaceClassGuid = *guid;
    data->Flags = 1;
    data->Reserved = (uintptr_t)index;
    return 1;
}

int SetupDiGetDeviceInterfaceDetail(DeviceList *list, SP_DEVICE_INTERFACE_DATA *data, SP_DEVICE_INTERFACE_DETAIL_DATA_A *detail,
                                    int size, int *required, void *info)
{
    const char *path;
    int need;
    if (data->Reserved >= (uintptr_t)list->count) { errno = ERROR_INVALID_PARAMETER; return 0; }
    path = list->paths[data->Reserved];
    need = (int)(sizeof(uint32_t) + strlen(path) + 1);
    if (required != NULL) *required = need;
    if (detail == NULL || size < need) { errno = ERROR_INSUFFICIENT_BUFFER; return 0; }
    if (detail->cbSize != sizeof(SP_DEVICE_INTERFACE_DETAIL_DATA_A)) { errno = ERROR_INVALID_USER_BUFFER; return 0; }
    strcpy(detail->DevicePath, path);
    return 1;
}

int SetupDiDestroyDeviceInfoList(DeviceList *list)
{
    int i;
    for (i = 0; i < list->count; i++) free(list->paths[i]);
    free(list->paths);
    free(list);
    return 1;
}

intptr_t CreateFile(const char *name, uint32_t access, int share, void *security, int disposition, int flags, int templ)
{
    int fd;
    if (name == NULL) { errno = ERROR_INVALID_PARAMETER; return -1; }
    fd = open(name, O_RDONLY);
    return fd < 0 ? -1 : fd;
}

/* Reads the value of one Name=value line of the device file behind the handle. */
static int device_value(intptr_t handle, const char *name, char *value, size_t size)
{
    char line[256];
    FILE *f;
    int found = 0;
    size_t n = strlen(name);
    int fd = dup((int)handle);
    if (fd < 0 || lseek(fd, 0, SEEK_SET) < 0 || (f = fdopen(fd, "r")) == NULL) { errno = ERROR_INVALID_PARAMETER; return 0; }
    while (!found && fgets(line, sizeof line, f) != NULL) {
        if (strncmp(line, name, n) == 0 && line[n] == '=') {
            line[strcspn(line, "\r\n")] = 0;
            snprintf(value, size, "%s", line + n + 1);
            found = 1;
        }
    }
    fclose(f);
    return found;
}

int HidD_GetAttributes(intptr_t handle, HIDD_ATTRIBUTES *attributes)
{
    char vid[16], pid[16], ver[16];
    if (!device_value(handle, "VendorID", vid, sizeof vid) || !device_value(handle, "ProductID", pid, sizeof pid)
        || !device_value(handle, "VersionNumber", ver, sizeof ver))
        return 0;
    attributes->VendorID = (uint16_t)strtoul(vid, NULL, 16);
    attributes->ProductID = (uint16_t)strtoul(pid, NULL, 16);
    attributes->VersionNumber = (uint16_t)strtoul(ver, NULL, 16);
    return 1;
}

/* Writes the serial as a null-terminated UTF-16LE string, as the Windows call does. */
int HidD_GetSerialNumberString(intptr_t handle, uint8_t *buffer, int length)
{
    char serial[128];
    size_t i, n;
    if (!device_value(handle, "SerialNumber", serial, sizeof serial)) return 0;
    n = strlen(serial);
    if ((int)((n + 1) * 2) > length) { errno = ERROR_INSUFFICIENT_BUFFER; return 0; }
    for (i = 0; i <= n; i++) { buffer[2 * i] = (uint8_t)serial[i]; buffer[2 * i + 1] = 0; }
    return 1;
}
