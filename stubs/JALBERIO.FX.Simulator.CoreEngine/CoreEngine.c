/* Stand-in for the native simulator core JALBERIO.FX.Simulator.CoreEngine.dll (the controller's firmware core). */
/* A small controller model: the configured databases, the variable and object areas, the hardware images and the
   clock, with the entry points FXSimulatorEngine.PI_CoreDeviceAPI declares. It runs no application logic: a read
   answers with what was written. Return codes are JALBERIO.FX.eErrorCode values. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

enum { ERR_NO = 0, ERR_APP_FORMAT = 3, ERR_APP_LENGTH = 4, ERR_INITIALIZATION = 7, ERR_INVPARAM = 9 };
enum { CMD_OBJPROC = 1, CMD_HWPROC = 2, CMD_OBJINIT = 3 };

#define MAX_DEVICES 16
#define MAX_VARS 1024
#define MAX_VAR_SIZE 64
#define MAX_HW 256
#define DB_COUNT 4

/* FXSimulatorEngine.DEV_CFG, sequential layout. */
typedef struct {
    int32_t cdb, ddb, sdb;
    uint8_t nDIs, nDOs, nAIs, nAOs, maxNumObjs, failRel;
} DEV_CFG;

typedef struct {
    uint8_t size;
    uint8_t data[MAX_VAR_SIZE];
} CELL;

typedef struct {
    int used, configured, loaded;
    DEV_CFG cfg;
    uint8_t *db[DB_COUNT];      /* CDB, DDB, SDB, ADB (eFWDBType order) */
    int32_t dbSize[DB_COUNT];
    CELL vars[2][MAX_VARS];     /* eVarType NV, CP */
    CELL hwIn[16][MAX_HW];      /* written by SetHWInputs, per memory type */
    CELL hwOut[16][MAX_HW];     /* the outputs the application drives */
    int64_t clock;              /* seconds since 1970-01-01 */
    uint32_t cycles;
} DEVICE;

static DEVICE devices[MAX_DEVICES];

/* The caller's buffer is a managed byte[] passed pinned: under Mono its length sits in the word before the data,
   which gives the variable's size the real core takes from the application's tables. */
static size_t buffer_length(const uint8_t *buffer)
{
    size_t length = ((const uintptr_t *)buffer)[-1];
    return length > MAX_VAR_SIZE ? MAX_VAR_SIZE : length;
}

static DEVICE *device(uint16_t handle)
{
    if (handle == 0 || handle > MAX_DEVICES || !devices[handle - 1].used) return NULL;
    return &devices[handle - 1];
}

static void cell_write(CELL *cell, const uint8_t *value)
{
    cell->size = (uint8_t)buffer_length(value);
    memcpy(cell->data, value, cell->size);
}

static void cell_read(const CELL *cell, uint8_t *value)
{
    size_t length = buffer_length(value);
    memset(value, 0, length);
    memcpy(value, cell->data, cell->size < length ? cell->size : length);
}

uint16_t OE_Initialize(void)
{
    for (int i = 0; i < MAX_DEVICES; i++)
        if (!devices[i].used) {
            memset(&devices[i], 0, sizeof(DEVICE));
            devices[i].used = 1;
            return (uint16_t)(i + 1);
        }
    return 0;
}

void OE_Terminate(uint16_t handle)
{
    DEVICE *d = device(handle);
    if (!d) return;
    for (int i = 0; i < DB_COUNT; i++) free(d->db[i]);
    d->used = 0;
}

int OE_Configure(uint16_t handle, DEV_CFG *cfg)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    if (cfg->cdb <= 0 || cfg->ddb < 0 || cfg->sdb < 0) return ERR_INVPARAM;
    d->cfg = *cfg;
    int32_t sizes[DB_COUNT] = { cfg->cdb, cfg->ddb, cfg->sdb, cfg->cdb };
    for (int i = 0; i < DB_COUNT; i++) {
        free(d->db[i]);
        d->dbSize[i] = sizes[i];
        d->db[i] = calloc(sizes[i] > 0 ? sizes[i] : 1, 1);
    }
    d->configured = 1;
    return ERR_NO;
}

int OE_LoadApplication(uint16_t handle, uint16_t length, uint8_t *stream)
{
    DEVICE *d = device(handle);
    if (!d || !d->configured) return ERR_INITIALIZATION;
    if (length == 0) return ERR_APP_FORMAT;
    if (length > d->dbSize[0]) return ERR_APP_LENGTH;
    memset(d->db[0], 0, d->dbSize[0]);
    memcpy(d->db[0], stream, length);
    d->loaded = 1;
    return ERR_NO;
}

int OE_Command(uint16_t handle, int command)
{
    DEVICE *d = device(handle);
    if (!d || !d->loaded) return ERR_INITIALIZATION;
    switch (command) {
    case CMD_OBJPROC:
        /* One object-processor cycle: the core's clock moves on by a second. */
        d->cycles++;
        d->clock++;
        return ERR_NO;
    case CMD_HWPROC:
    case CMD_OBJINIT:
        return ERR_NO;
    default:
        return ERR_INVPARAM;
    }
}

int64_t OE_GetTimeStamp(uint16_t handle)
{
    DEVICE *d = device(handle);
    return d ? d->clock : 0;
}

int OE_SetTimeStamp(uint16_t handle, int64_t time)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    if (time < 0) return ERR_INVPARAM;
    d->clock = time;
    return ERR_NO;
}

int OE_SetVarValue(uint16_t handle, uint8_t type, uint16_t number, uint8_t *value)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    if (type > 1 || number >= MAX_VARS) return ERR_INVPARAM;
    cell_write(&d->vars[type][number], value);
    return ERR_NO;
}

int OE_GetVarValue(uint16_t handle, uint8_t type, uint16_t number, uint8_t *value)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    if (type > 1 || number >= MAX_VARS) return ERR_INVPARAM;
    cell_read(&d->vars[type][number], value);
    return ERR_NO;
}

/* Object areas: object obj's record lies in database type at the object's slot (maxNumObjs equal slots). */
static uint8_t *object_area(DEVICE *d, uint8_t type, uint16_t obj, uint16_t offset, uint16_t length)
{
    if (type >= DB_COUNT || !d->db[type] || d->cfg.maxNumObjs == 0 || obj >= d->cfg.maxNumObjs) return NULL;
    int32_t slot = d->dbSize[type] / d->cfg.maxNumObjs;
    if ((int32_t)offset + length > slot) return NULL;
    return d->db[type] + (int32_t)obj * slot + offset;
}

int OE_GetObjectArea(uint16_t handle, uint8_t type, uint16_t obj, uint16_t offset, uint16_t length, uint8_t *value)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    uint8_t *area = object_area(d, type, obj, offset, length);
    if (!area) return ERR_INVPARAM;
    memcpy(value, area, length);
    return ERR_NO;
}

int OE_SetObjectArea(uint16_t handle, uint8_t type, uint16_t obj, uint16_t offset, uint16_t length, uint8_t *value)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    uint8_t *area = object_area(d, type, obj, offset, length);
    if (!area) return ERR_INVPARAM;
    memcpy(area, value, length);
    return ERR_NO;
}

/* Hardware: the memory type's low four bits select the image, the high four the extension module. */
int OE_SetHWInputs(uint16_t handle, uint8_t type, uint16_t number, uint8_t *value)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    if (number >= MAX_HW) return ERR_INVPARAM;
    cell_write(&d->hwIn[type & 0x0F][number], value);
    return ERR_NO;
}

int OE_GetHWOutputs(uint16_t handle, uint8_t type, uint16_t number, uint8_t *value)
{
    DEVICE *d = device(handle);
    if (!d) return ERR_INITIALIZATION;
    if (number >= MAX_HW) return ERR_INVPARAM;
    cell_read(&d->hwOut[type & 0x0F][number], value);
    return ERR_NO;
}

/* Calibration points of the analog input converters, by converter (HwIoConverter's low five bits): the raw
   readings at the range ends for the voltage inputs, the full-scale reading and reference resistor for the
   resistive ones. */
static void calibrations(uint8_t mode, uint16_t *values)
{
    switch (mode & 0x1F) {
    case 5: case 6: case 7: case 8: case 9:
        values[0] = 4095; values[1] = 1000; values[2] = 0;
        break;
    default:
        values[0] = 0; values[1] = 4095; values[2] = 0;
        break;
    }
}

int OE_GetCalibrations2(uint8_t mode, uint16_t *values)
{
    calibrations(mode, values);
    return ERR_NO;
}

int OE_GetCalibrations(uint8_t *types, uint16_t *values, uint8_t size)
{
    uint16_t points[3];
    for (int i = 0; i < size; i++) {
        calibrations(types[i], points);
        values[i] = points[0];
    }
    return ERR_NO;
}
