/*
 * Stand-in for the native LogixInterface library (a Windows DLL that talks CIP to an Allen-Bradley
 * controller; neither the DLL nor the PLC can be had here). It exports the LI_* entry points that
 * 002's LogixController imports and keeps the PLC's tags in memory, one table per controller address:
 * a tag comes into being when it is first written, with the type of that write, and reads answer
 * what was written. Error codes and texts follow 002's CIPErrorCode.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <pthread.h>

#if UINTPTR_MAX == 0xffffffffffffffffULL
#define LI(name) name##_x64
#else
#define LI(name) name##_x86
#endif
#define EXPORT __attribute__((visibility("default")))

enum { OK = 0, CONNECTION_FAILURE = 1, INVALID_PARAMETER_VALUE = 3, PATH_DESTINATION_UNKNOWN = 5,
       NOT_ENOUGH_DATA = 19, INSUFFICIENT_BUFFER = 83, UNKNOWN_ERROR = 255 };
enum { T_BOOL = 0xC1, T_SINT = 0xC2, T_INT = 0xC3, T_DINT = 0xC4, T_LINT = 0xC5, T_USINT = 0xC6,
       T_UINT = 0xC7, T_UDINT = 0xC8, T_LWORD = 0xC9, T_REAL = 0xCA, T_LREAL = 0xCB, T_STRING = 0xDA };
#define STRING_SIZE 1024

typedef struct tag {
    struct tag *next;
    char *address, *name;
    int type;
    size_t count, size;  /* elements, bytes per element */
    unsigned char *data;
} tag_t;

typedef struct {
    char *address;
    int open;
} controller_t;

static tag_t *tags;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static tag_t *find(const char *address, const char *name)
{
    for (tag_t *t = tags; t; t = t->next)
        if (!strcmp(t->address, address) && !strcmp(t->name, name))
            return t;
    return NULL;
}

/* Copies a tag's elements out; the tag must exist, be open and hold count elements of the type. */
static int read_tag(controller_t *c, const char *name, int type, size_t size, size_t count, void *out)
{
    int rc = OK;
    pthread_mutex_lock(&lock);
    tag_t *t = c && c->open ? find(c->address, name) : NULL;
    if (!c || !c->open) rc = CONNECTION_FAILURE;
    else if (!t) rc = PATH_DESTINATION_UNKNOWN;
    else if (t->type != type || t->size != size) rc = INVALID_PARAMETER_VALUE;
    else if (t->count < count) rc = NOT_ENOUGH_DATA;
    else memcpy(out, t->data, size * count);
    pthread_mutex_unlock(&lock);
    return rc;
}

/* Stores count elements; a new name makes a tag of the written type, an existing one keeps its type. */
static int write_tag(controller_t *c, const char *name, int type, size_t size, size_t count, const void *in)
{
    int rc = OK;
    pthread_mutex_lock(&lock);
    tag_t *t = c && c->open ? find(c->address, name) : NULL;
    if (!c || !c->open) rc = CONNECTION_FAILURE;
    else if (t && (t->type != type || t->size != size)) rc = INVALID_PARAMETER_VALUE;
    else {
        if (!t) {
            t = calloc(1, sizeof *t);
            t->address = strdup(c->address);
            t->name = strdup(name);
            t->type = type;
            t->size = size;
            t->next = tags;
            tags = t;
        }
        if (t->count < count) {
            t->data = realloc(t->data, size * count);
            t->count = count;
        }
        memcpy(t->data, in, size * count);
    }
    pthread_mutex_unlock(&lock);
    return rc;
}

EXPORT void *LI(LI_CreateExtended)(const char *ipAddress, unsigned char slot, int isMicro800)
{
    (void)slot; (void)isMicro800;
    controller_t *c = calloc(1, sizeof *c);
    c->address = strdup(ipAddress ? ipAddress : "");
    return c;
}
EXPORT void *LI(LI_CreateWithSlot)(const char *ipAddress, unsigned char slot) { return LI(LI_CreateExtended)(ipAddress, slot, 0); }
EXPORT void *LI(LI_Create)(const char *ipAddress) { return LI(LI_CreateExtended)(ipAddress, 0, 0); }

EXPORT void LI(LI_Destroy)(controller_t *c)
{
    if (!c) return;
    free(c->address);
    free(c);
}

EXPORT int LI(LI_OpenDevice)(controller_t *c) { if (!c) return CONNECTION_FAILURE; c->open = 1; return OK; }
EXPORT int LI(LI_CloseDevice)(controller_t *c) { if (c) c->open = 0; return OK; }
EXPORT int LI(LI_IsConnected)(controller_t *c) { return c && c->open; }

EXPORT int LI(LI_GetTagType)(controller_t *c, const char *name, int *valueOut)
{
    int rc = OK;
    pthread_mutex_lock(&lock);
    tag_t *t = c && c->open ? find(c->address, name) : NULL;
    if (!c || !c->open) rc = CONNECTION_FAILURE;
    else if (!t) rc = PATH_DESTINATION_UNKNOWN;
    else *valueOut = t->type;
    pthread_mutex_unlock(&lock);
    return rc;
}

/* Scalars and arrays of each fixed-size CIP type (BOOL is marshalled as a 4-byte Win32 BOOL). */
#define TYPED(Name, ctype, code) \
    EXPORT int LI(LI_Read##Name)(controller_t *c, const char *n, ctype *out) { return read_tag(c, n, code, sizeof(ctype), 1, out); } \
    EXPORT int LI(LI_Write##Name)(controller_t *c, const char *n, ctype in) { return write_tag(c, n, code, sizeof(ctype), 1, &in); } \
    EXPORT int LI(LI_Read##Name##Array)(controller_t *c, const char *n, uint64_t count, ctype *out) { return read_tag(c, n, code, sizeof(ctype), count, out); } \
    EXPORT int LI(LI_Write##Name##Array)(controller_t *c, const char *n, uint64_t count, const ctype *in) { return write_tag(c, n, code, sizeof(ctype), count, in); }

TYPED(Bool, int32_t, T_BOOL)
TYPED(SInt, int8_t, T_SINT)
TYPED(USInt, uint8_t, T_USINT)
TYPED(Int, int16_t, T_INT)
TYPED(UInt, uint16_t, T_UINT)
TYPED(DInt, int32_t, T_DINT)
TYPED(UDInt, uint32_t, T_UDINT)
TYPED(LInt, int64_t, T_LINT)
TYPED(LWord, uint64_t, T_LWORD)
TYPED(Real, float, T_REAL)
TYPED(LReal, double, T_LREAL)

/* Strings are kept as fixed STRING_SIZE elements, the buffer size the caller hands in. */
EXPORT int LI(LI_WriteStringArray)(controller_t *c, const char *n, uint64_t count, const char **in)
{
    char *buf = calloc(count ? count : 1, STRING_SIZE);
    for (uint64_t i = 0; i < count; i++)
        if (in[i]) strncpy(buf + i * STRING_SIZE, in[i], STRING_SIZE - 1);
    int rc = write_tag(c, n, T_STRING, STRING_SIZE, count, buf);
    free(buf);
    return rc;
}
EXPORT int LI(LI_WriteString)(controller_t *c, const char *n, const char *in) { return LI(LI_WriteStringArray)(c, n, 1, &in); }

EXPORT int LI(LI_ReadStringArray)(controller_t *c, const char *n, uint64_t count, char ***out, int maxLength)
{
    if (maxLength <= 0) return INSUFFICIENT_BUFFER;
    char *buf = calloc(count ? count : 1, STRING_SIZE);
    int rc = read_tag(c, n, T_STRING, STRING_SIZE, count, buf);
    for (uint64_t i = 0; rc == OK && i < count; i++) {
        strncpy((*out)[i], buf + i * STRING_SIZE, (size_t)maxLength - 1);
        (*out)[i][maxLength - 1] = 0;
    }
    free(buf);
    return rc;
}
EXPORT int LI(LI_ReadString)(controller_t *c, const char *n, char *out, uint64_t maxLength)
{
    char **table = &out;
    return LI(LI_ReadStringArray)(c, n, 1, &table, (int)(maxLength > STRING_SIZE ? STRING_SIZE : maxLength));
}

EXPORT const char *LI_GetErrorString(int code)
{
    static const char *const low[] = {
        "Success", "Connection failure", "Resource unavailable", "Invalid parameter value",
        "Path segment error", "Path destination unknown", "Partial transfer", "Connection lost",
        "Service not supported", "Invalid attribute value", "Attribute list error",
        "Already in requested mode/state", "Object state conflict", "Object already exists",
        "Attribute not settable", "Privilege violation", "Device state conflict", "Reply data too large",
        "Fragmentation of a primitive value", "Not enough data", "Attribute not supported", "Too much data",
        "Object does not exist", "Service fragmentation sequence not in progress", "No stored attribute data",
        "Store operation failure", "Routing failure, request packet too large",
        "Routing failure, response packet too large", "Missing attribute list entry data",
        "Invalid attribute value list", "Embedded service error", "Vendor specific error", "Invalid parameter",
        "Write-once value or medium already written", "Invalid reply received", "Buffer overflow",
        "Invalid message format", "Key failure in path", "Path size invalid", "Unexpected attribute in list",
        "Invalid member ID", "Member not settable", "Group 2 only server general failure",
        "Unknown Modbus error", "Attribute not gettable" };
    static const char *const high[] = {
        "Failed to get session handle", "Failed to get network connection ID", "Invalid bit request",
        "Insufficient buffer", "Response too short", "Timeout waiting for response" };
    if (code >= 0 && code < (int)(sizeof low / sizeof *low)) return low[code];
    if (code >= 80 && code < 80 + (int)(sizeof high / sizeof *high)) return high[code - 80];
    return "Unknown error";
}
