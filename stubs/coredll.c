/* Stand-in for coredll, the Windows CE device's system library, with only the calls the program
 * makes: KernelIoControl for IOCTL_HAL_GET_DEVICEID (the ID bytes come from this machine's
 * machine-id) and the local heap (LocalAlloc, LocalFree, LocalReAlloc), which hands out blocks
 * below 2 GB as the 32-bit device does, since the callers read pointers with ToInt32. */
#define _GNU_SOURCE
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/mman.h>

#define IOCTL_HAL_GET_DEVICEID 0x01010054
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INSUFFICIENT_BUFFER 122
#define LMEM_MOVEABLE 2
#define PRESET_BYTES 10
#define PLATFORM_BYTES 6

typedef struct {
    uint32_t dwSize;
    uint32_t dwPresetIDOffset;
    uint32_t dwPresetIDBytes;
    uint32_t dwPlatformIDOffset;
    uint32_t dwPlatformIDBytes;
} DEVICE_ID;

static void machine_id(uint8_t *id)
{
    const char *paths[] = { "/etc/machine-id", "/var/lib/dbus/machine-id" };
    char hex[33] = { 0 };
    memset(id, 0, PRESET_BYTES + PLATFORM_BYTES);
    for (int p = 0; p < 2 && hex[0] == 0; p++) {
        FILE *f = fopen(paths[p], "r");
        if (f) {
            if (!fgets(hex, sizeof hex, f))
                hex[0] = 0;
            fclose(f);
        }
    }
    for (int i = 0; i < PRESET_BYTES + PLATFORM_BYTES && hex[2 * i] && hex[2 * i + 1]; i++) {
        unsigned int b;
        if (sscanf(hex + 2 * i, "%2x", &b) == 1)
            id[i] = (uint8_t)b;
    }
}

int KernelIoControl(uint32_t code, void *in, uint32_t in_size, uint8_t *out, uint32_t out_size,
                    uint32_t *returned)
{
    uint32_t needed = sizeof(DEVICE_ID) + PRESET_BYTES + PLATFORM_BYTES;
    DEVICE_ID head = { needed, sizeof(DEVICE_ID), PRESET_BYTES,
                       sizeof(DEVICE_ID) + PRESET_BYTES, PLATFORM_BYTES };
    (void)in;
    (void)in_size;
    if (code != IOCTL_HAL_GET_DEVICEID) {
        errno = ERROR_NOT_SUPPORTED;
        return 0;
    }
    if (returned)
        *returned = 0;
    if (out == NULL || out_size < needed) {
        if (out != NULL && out_size >= sizeof(uint32_t))
            memcpy(out, &needed, sizeof(uint32_t));
        if (returned)
            *returned = needed;
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    memcpy(out, &head, sizeof head);
    machine_id(out + sizeof head);
    if (returned)
        *returned = needed;
    return 1;
}

/* Each block keeps its size in front of the address handed out. */
void *LocalAlloc(uint32_t flags, uint32_t bytes)
{
    size_t total = (size_t)bytes + 16;
    int map = MAP_PRIVATE | MAP_ANONYMOUS;
#ifdef MAP_32BIT
    map |= MAP_32BIT;
#endif
    (void)flags; /* fresh mappings are always zero-filled */
    uint8_t *block = mmap(NULL, total, PROT_READ | PROT_WRITE, map, -1, 0);
    if (block == MAP_FAILED) {
        errno = 8; /* ERROR_NOT_ENOUGH_MEMORY */
        return NULL;
    }
    memcpy(block, &total, sizeof total);
    return block + 16;
}

void *LocalFree(void *mem)
{
    size_t total;
    if (mem == NULL)
        return NULL;
    memcpy(&total, (uint8_t *)mem - 16, sizeof total);
    if (munmap((uint8_t *)mem - 16, total) != 0)
        return mem;
    return NULL;
}

void *LocalReAlloc(void *mem, uint32_t bytes, uint32_t flags)
{
    size_t total;
    uint8_t *moved;
    if (mem == NULL || !(flags & LMEM_MOVEABLE)) {
        errno = ERROR_NOT_SUPPORTED;
        return NULL;
    }
    memcpy(&total, (uint8_t *)mem - 16, sizeof total);
    moved = LocalAlloc(flags, bytes);
    if (moved == NULL)
        return NULL;
    memcpy(moved, mem, total - 16 < bytes ? total - 16 : bytes);
    LocalFree(mem);
    return moved;
}
