/* Stand-in for Windows CE's coredll.dll and the board's I2C1: stream driver, for running
 * i2csdk off the board. Only the five calls that I2CDriver makes, in the form that WINCEAPI.vb
 * declares them. It models one I2C bus with one device on it: a 256-byte memory of the 24C02
 * kind at 7-bit slave address 0x50. On a board the real coredll.dll serves instead. */
#include <string.h>

#define MAX_HANDLES 256
#define EEPROM_ADDRESS 0x50
#define EEPROM_SIZE 256

struct i2c_handle { int slave; unsigned position; };

static struct i2c_handle handles[MAX_HANDLES];
static int handle_count;
static unsigned char eeprom[EEPROM_SIZE];

static struct i2c_handle *find(int h)
{
    return h >= 1 && h <= handle_count ? &handles[h - 1] : 0;
}

int CreateFile(const char *name, unsigned access, unsigned share, int security,
               unsigned disposition, unsigned flags, int template_file)
{
    if (!name || strcmp(name, "I2C1:") != 0 || handle_count == MAX_HANDLES) return -1;
    handles[handle_count].slave = -1;
    return ++handle_count;
}

int DeviceIoControl(int h, unsigned code, const unsigned char *in, unsigned in_size,
                    unsigned char *out, unsigned out_size, unsigned *returned, unsigned *overlapped)
{
    struct i2c_handle *handle = find(h);
    int value;
    if (!handle || !in || in_size < 4) return 0;
    memcpy(&value, in, 4);
    switch (code) {
    case 0x220000: if (value < 0 || value > 0x7F) return 0; handle->slave = value; return 1;
    case 0x220004: /* sub-address mode, I2C_SUBADDRESS_MODE_0 to _32 */
    case 0x220008: /* baud index, 0 to MAX_SCALE_ENTRY - 1 */
        return value >= 0 && value <= 4;
    default: return 0;
    }
}

int SetFilePointer(int h, unsigned distance, unsigned *distance_high, unsigned mode)
{
    struct i2c_handle *handle = find(h);
    if (!handle || mode != 0) return -1;
    handle->position = distance;
    return (int)distance;
}

/* Moves count bytes between buf and the memory from the handle's position on; the position
 * wraps at the memory's end. Gives 0 when no device answers at the selected slave address. */
static int transfer(int h, unsigned char *buf, unsigned count, unsigned *done, int writing)
{
    struct i2c_handle *handle = find(h);
    unsigned i;
    if (!handle || handle->slave != EEPROM_ADDRESS) return 0;
    for (i = 0; i < count; i++) {
        unsigned char *cell = &eeprom[handle->position++ % EEPROM_SIZE];
        if (writing) *cell = buf[i]; else buf[i] = *cell;
    }
    if (done) *done = count;
    return 1;
}

int ReadFile(int h, unsigned char *buf, unsigned count, unsigned *done, unsigned *overlapped)
{
    return transfer(h, buf, count, done, 0);
}

int WriteFile(int h, unsigned char *buf, unsigned count, unsigned *done, unsigned *overlapped)
{
    return transfer(h, buf, count, done, 1);
}
