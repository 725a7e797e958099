/* Stand-in for the FTDI D2XX driver and the device behind it, built as libftd2xx.so beside
   evraVel.exe, with only the calls that evraVel's Module1 declares. The device is present when
   FTD2XX_DEVICE names a file: FT_Open opens it (one opener at a time), FT_Write appends the bytes
   to it, and FT_GetDeviceInfo reports FTD2XX_DESCRIPTION and FTD2XX_SERIAL. */
#include <stdio.h>
#include <stdlib.h>

enum { FT_OK, FT_INVALID_HANDLE, FT_DEVICE_NOT_FOUND, FT_DEVICE_NOT_OPENED, FT_IO_ERROR };
enum { DEVICE_HANDLE = 1 };

static FILE *device;

static const char *setting(const char *name)
{
    const char *value = getenv(name);
    return value ? value : "";
}

int FT_Open(int deviceNumber, unsigned int *handle)
{
    if (deviceNumber != 0 || !*setting("FTD2XX_DEVICE"))
        return FT_DEVICE_NOT_FOUND;
    if (device || !(device = fopen(setting("FTD2XX_DEVICE"), "ab")))
        return FT_DEVICE_NOT_OPENED;
    *handle = DEVICE_HANDLE;
    return FT_OK;
}

int FT_Close(unsigned int handle)
{
    if (handle != DEVICE_HANDLE || !device)
        return FT_INVALID_HANDLE;
    fclose(device);
    device = NULL;
    return FT_OK;
}

int FT_SetBitMode(unsigned int handle, unsigned char mask, unsigned char mode)
{
    return handle == DEVICE_HANDLE && device ? FT_OK : FT_INVALID_HANDLE;
}

int FT_Write(unsigned int handle, const void *buffer, unsigned int bytesToWrite, unsigned int *bytesWritten)
{
    if (handle != DEVICE_HANDLE || !device)
        return FT_INVALID_HANDLE;
    *bytesWritten = fwrite(buffer, 1, bytesToWrite, device);
    return fflush(device) == 0 && *bytesWritten == bytesToWrite ? FT_OK : FT_IO_ERROR;
}

int FT_GetDeviceInfo(unsigned int handle, unsigned int *type, unsigned int *id, char *serialNumber,
                     char *description, void *dummy)
{
    if (handle != DEVICE_HANDLE || !device)
        return FT_INVALID_HANDLE;
    *type = 0;
    *id = 0;
    snprintf(serialNumber, 16, "%s", setting("FTD2XX_SERIAL"));
    snprintf(description, 64, "%s", setting("FTD2XX_DESCRIPTION"));
    return FT_OK;
}
