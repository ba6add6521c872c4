/* Stand-in for the service trigger calls of Windows' advapi32.dll where there is none (Mono on
 * Linux): OpenSCManagerW, OpenServiceW, QueryServiceConfig2W and ChangeServiceConfig2W for
 * SERVICE_CONFIG_TRIGGER_INFO, CloseServiceHandle. The triggers stay where Windows keeps them,
 * HKLM\SYSTEM\CurrentControlSet\Services\NAME\TriggerInfo\N (Type, Action, GUID, DataN, DataTypeN),
 * here in Mono's registry files under MONO_REGISTRY_PATH: a folder a key, named in lower case,
 * its values in values.xml. */
#include <ctype.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define SERVICE_CONFIG_TRIGGER_INFO 8
#define MAX_TRIGGERS 64

typedef struct { int type; int cb; unsigned char *data; } DATA_ITEM;
typedef struct { int type; int action; unsigned char *subtype; int count; DATA_ITEM *items; } TRIGGER;
typedef struct { int count; TRIGGER *triggers; void *reserved; } TRIGGER_INFO;

static char scm;
static const char b64[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/";

void *OpenSCManagerW(const uint16_t *machine, const uint16_t *database, int access) { return &scm; }

/* The handle is the service's key folder; NULL when the service is not installed. */
void *OpenServiceW(void *manager, const uint16_t *name, int access) {
    const char *root = getenv("MONO_REGISTRY_PATH");
    char path[4096];
    int n = snprintf(path, sizeof path, "%s/LocalMachine/system/currentcontrolset/services/", root ? root : "/etc/mono/registry");
    for (; *name && n < (int)sizeof path - 1; name++) path[n++] = (char)tolower(*name); /* service names are ASCII */
    path[n] = 0;
    struct stat st;
    return stat(path, &st) == 0 && S_ISDIR(st.st_mode) ? strdup(path) : NULL;
}

int CloseServiceHandle(void *handle) {
    if (handle != &scm) free(handle);
    return 1;
}

static char *read_file(const char *path) {
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    rewind(f);
    char *text = malloc(n + 1);
    text[fread(text, 1, n, f)] = 0;
    fclose(f);
    return text;
}

/* The text of the value NAME in values.xml, and its length; NULL when there is no such value. */
static const char *value_text(const char *xml, const char *name, size_t *len) {
    char key[64];
    snprintf(key, sizeof key, "name=\"%s\"", name);
    const char *p = strstr(xml, key);
    if (!p || !(p = strchr(p, '>'))) return NULL;
    *len = strcspn(++p, "<");
    return p;
}

static int int_value(const char *xml, const char *name) {
    size_t len;
    const char *p = value_text(xml, name, &len);
    return p ? atoi(p) : 0;
}

/* Decodes Base64 into out (when not NULL) and gives the length of the data. */
static int decode(const char *text, size_t len, unsigned char *out) {
    int n = 0, have = 0;
    unsigned bits = 0;
    for (size_t i = 0; i < len; i++) {
        const char *c = text[i] ? strchr(b64, text[i]) : NULL;
        if (!c) continue;
        bits = bits << 6 | (unsigned)(c - b64);
        if ((have += 6) >= 8) {
            have -= 8;
            if (out) out[n] = (unsigned char)(bits >> have);
            n++;
        }
    }
    return n;
}

static void encode(FILE *f, const unsigned char *data, int n) {
    for (int i = 0; i < n; i += 3) {
        unsigned v = data[i] << 16 | (i + 1 < n ? data[i + 1] << 8 : 0) | (i + 2 < n ? data[i + 2] : 0);
        for (int j = 0; j < 4; j++) fputc(j <= n - i ? b64[v >> (18 - 6 * j) & 63] : '=', f);
    }
}

/* Fills buffer with a SERVICE_TRIGGER_INFO and what it points to: the triggers, their GUIDs, their
 * data items, then the items' data. The size needed comes back in needed. */
int QueryServiceConfig2W(void *service, int level, unsigned char *buffer, int size, int *needed) {
    if (!service || level != SERVICE_CONFIG_TRIGGER_INFO) return 0;
    char path[4200], name[32], *xml[MAX_TRIGGERS];
    const char *p;
    size_t len, total = sizeof(TRIGGER_INFO);
    int count = 0, items = 0;
    for (; count < MAX_TRIGGERS; count++) {
        snprintf(path, sizeof path, "%s/triggerinfo/%d/values.xml", (char *)service, count);
        if (!(xml[count] = read_file(path))) break;
        total += sizeof(TRIGGER) + 16;
        for (int k = 0; snprintf(name, sizeof name, "Data%d", k), (p = value_text(xml[count], name, &len)); k++, items++)
            total += sizeof(DATA_ITEM) + decode(p, len, NULL);
    }
    *needed = (int)total;
    if (buffer && size >= (int)total) {
        TRIGGER_INFO *info = (TRIGGER_INFO *)buffer;
        TRIGGER *t = (TRIGGER *)(info + 1);
        unsigned char *guids = (unsigned char *)(t + count);
        DATA_ITEM *item = (DATA_ITEM *)(guids + 16 * count);
        unsigned char *data = (unsigned char *)(item + items);
        *info = (TRIGGER_INFO){count, count ? t : NULL, NULL};
        for (int i = 0; i < count; i++, t++) {
            *t = (TRIGGER){int_value(xml[i], "Type"), int_value(xml[i], "Action"), guids + 16 * i, 0, item};
            memset(t->subtype, 0, 16);
            if ((p = value_text(xml[i], "GUID", &len)) && decode(p, len, NULL) == 16) decode(p, len, t->subtype);
            for (; snprintf(name, sizeof name, "Data%d", t->count), (p = value_text(xml[i], name, &len)); t->count++, item++) {
                snprintf(name, sizeof name, "DataType%d", t->count);
                *item = (DATA_ITEM){int_value(xml[i], name), decode(p, len, data), data};
                data += item->cb;
            }
            if (!t->count) t->items = NULL;
        }
    }
    for (int i = 0; i < count; i++) free(xml[i]);
    return buffer && size >= (int)total;
}

/* Replaces the service's triggers with those of info. */
int ChangeServiceConfig2W(void *service, int level, TRIGGER_INFO *info) {
    static const unsigned char no_guid[16];
    if (!service || level != SERVICE_CONFIG_TRIGGER_INFO) return 0;
    char path[4200];
    for (int i = 0; snprintf(path, sizeof path, "%s/triggerinfo/%d/values.xml", (char *)service, i), unlink(path) == 0; i++) {
        path[strlen(path) - strlen("/values.xml")] = 0;
        rmdir(path);
    }
    snprintf(path, sizeof path, "%s/triggerinfo", (char *)service);
    rmdir(path);
    for (int i = 0; i < info->count; i++) {
        TRIGGER *t = &info->triggers[i];
        snprintf(path, sizeof path, "%s/triggerinfo", (char *)service);
        mkdir(path, 0755);
        snprintf(path, sizeof path, "%s/triggerinfo/%d", (char *)service, i);
        mkdir(path, 0755);
        strcat(path, "/values.xml");
        FILE *f = fopen(path, "w");
        if (!f) return 0;
        fprintf(f, "<values>\n<value name=\"Type\" type=\"int\">%d</value>\n<value name=\"Action\" type=\"int\">%d</value>\n<value name=\"GUID\" type=\"bytearray\">", t->type, t->action);
        encode(f, t->subtype ? t->subtype : no_guid, 16);
        fputs("</value>\n", f);
        for (int k = 0; k < t->count; k++) {
            fprintf(f, "<value name=\"DataType%d\" type=\"int\">%d</value>\n<value name=\"Data%d\" type=\"bytearray\">", k, t->items[k].type, k);
            encode(f, t->items[k].data, t->items[k].cb);
            fputs("</value>\n", f);
        }
        fputs("</values>\n", f);
        fclose(f);
    }
    return 1;
}
