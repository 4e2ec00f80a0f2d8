/* STAND-IN: the NFC/RFID USB reader library (MasterRD.dll) and the DESFire card on the reader are a
 * device that can't be had here. This plain replacement has only the functions that ComRFID's jobs
 * call, with the signatures of its Declares. The card (UID, storage size, applications, files and
 * their contents) is kept in the file that MASTERRD_CARD names (default: MasterRD.card beside this
 * library); no file means no card on the reader. MASTERRD_MODEL sets the reader's model text.
 * DES and two-key triple DES are done by OpenSSL's libcrypto.
 *
 * Card file: uid[7] storage[1] apps[1], then per application aid[3] files[1], then per file
 * id[1] size[4, little endian] data[size]. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <openssl/des.h>
#include <openssl/rand.h>

#define MAX_APPS 8
#define MAX_FILES 8

typedef struct { uint8_t id; uint32_t size; uint8_t *data; } file_t;
typedef struct { uint8_t aid[3]; int nfiles; file_t files[MAX_FILES]; } app_t;
static struct { int present; uint8_t uid[7]; uint8_t storage; int napps; app_t apps[MAX_APPS]; } card;

static int selected = -1;        /* selected application, -1 = PICC level */
static int authenticated = 0;
static int version_frame = 0;    /* next Get_Version frame, 0 = none pending */
static uint8_t rnd_b[8];
static int auth_pending = 0;

static void card_path(char *path, size_t len) {
    const char *env = getenv("MASTERRD_CARD");
    Dl_info info;
    if (env && *env) { snprintf(path, len, "%s", env); return; }
    dladdr((void *)card_path, &info);
    char dir[4096];
    snprintf(dir, sizeof dir, "%s", info.dli_fname);
    snprintf(path, len, "%s/MasterRD.card", dirname(dir));
}

static void card_free(void) {
    for (int a = 0; a < card.napps; a++)
        for (int f = 0; f < card.apps[a].nfiles; f++) free(card.apps[a].files[f].data);
    memset(&card, 0, sizeof card);
}

static int card_load(void) {
    char path[4096];
    card_path(path, sizeof path);
    card_free();
    FILE *in = fopen(path, "rb");
    if (!in) return 1;
    uint8_t n;
    int ok = fread(card.uid, 1, 7, in) == 7 && fread(&card.storage, 1, 1, in) == 1 && fread(&n, 1, 1, in) == 1;
    card.napps = n;
    for (int a = 0; ok && a < card.napps; a++) {
        app_t *app = &card.apps[a];
        ok = fread(app->aid, 1, 3, in) == 3 && fread(&n, 1, 1, in) == 1;
        app->nfiles = n;
        for (int f = 0; ok && f < app->nfiles; f++) {
            uint8_t size[4];
            ok = fread(&app->files[f].id, 1, 1, in) == 1 && fread(size, 1, 4, in) == 4;
            app->files[f].size = size[0] | size[1] << 8 | size[2] << 16 | (uint32_t)size[3] << 24;
            app->files[f].data = calloc(app->files[f].size + 1, 1);
            ok = ok && fread(app->files[f].data, 1, app->files[f].size, in) == app->files[f].size;
        }
    }
    fclose(in);
    card.present = ok;
    return ok ? 0 : 1;
}

static void card_save(void) {
    char path[4096];
    card_path(path, sizeof path);
    FILE *out = fopen(path, "wb");
    if (!out) return;
    uint8_t n = card.napps;
    fwrite(card.uid, 1, 7, out); fwrite(&card.storage, 1, 1, out); fwrite(&n, 1, 1, out);
    for (int a = 0; a < card.napps; a++) {
        app_t *app = &card.apps[a];
        n = app->nfiles;
        fwrite(app->aid, 1, 3, out); fwrite(&n, 1, 1, out);
        for (int f = 0; f < app->nfiles; f++) {
            uint32_t s = app->files[f].size;
            uint8_t size[4] = { s & 0xFF, s >> 8 & 0xFF, s >> 16 & 0xFF, s >> 24 };
            fwrite(&app->files[f].id, 1, 1, out); fwrite(size, 1, 4, out);
            fwrite(app->files[f].data, 1, s, out);
        }
    }
    fclose(out);
}

static int find_app(const uint8_t *aid) {
    for (int a = 0; a < card.napps; a++) if (!memcmp(card.apps[a].aid, aid, 3)) return a;
    return -1;
}

static file_t *find_file(uint8_t id) {
    if (selected < 0) return NULL;
    for (int f = 0; f < card.apps[selected].nfiles; f++)
        if (card.apps[selected].files[f].id == id) return &card.apps[selected].files[f];
    return NULL;
}

/* Select Application: AID 000000 is PICC level. Gives the status byte. */
static uint8_t select_app(const uint8_t *aid) {
    authenticated = 0;
    if (!memcmp(aid, "\0\0\0", 3)) { selected = -1; return 0x00; }
    if (find_app(aid) < 0) return 0xA0;
    selected = find_app(aid);
    return 0x00;
}

/* Get Application IDs: the AIDs one after another. Gives their length. */
static int list_apps(uint8_t *out) {
    for (int a = 0; a < card.napps; a++) memcpy(out + 3 * a, card.apps[a].aid, 3);
    return 3 * card.napps;
}

static uint32_t le24(const uint8_t *p) { return p[0] | p[1] << 8 | p[2] << 16; }

/* DES for an 8-byte key, two-key triple DES for a 16-byte key, block by block. */
static int des(uint8_t *out, const uint8_t *in, uint32_t len, const uint8_t *key, uint32_t keylen, int enc) {
    DES_key_schedule k1, k2;
    if (len % 8 || (keylen != 8 && keylen != 16)) return 1;
    DES_set_key_unchecked((const_DES_cblock *)key, &k1);
    DES_set_key_unchecked((const_DES_cblock *)(key + (keylen == 16 ? 8 : 0)), &k2);
    for (uint32_t i = 0; i < len; i += 8)
        DES_ecb3_encrypt((const_DES_cblock *)(in + i), (DES_cblock *)(out + i), &k1, &k2, &k1, enc);
    return 0;
}

int des_encrypt(uint8_t *out, uint8_t *in, uint32_t inlen, uint8_t *key, uint32_t keylen) { return des(out, in, inlen, key, keylen, DES_ENCRYPT); }
int des_decrypt(uint8_t *out, uint8_t *in, uint32_t inlen, uint8_t *key, uint32_t keylen) { return des(out, in, inlen, key, keylen, DES_DECRYPT); }

int lib_ver(uint32_t *ver) { *ver = 0x01000000; return 0; }
void *rf_init_usb(int hid) { (void)hid; return (void *)1; }
int rf_ClosePort(void *handle) { return handle ? 0 : 1; }
int rf_init_type(uint16_t dev, uint8_t type) { (void)dev; return type == 0x41 ? 0 : 1; }
int rf_antenna_sta(uint16_t dev, uint8_t mode) { (void)dev; (void)mode; return 0; }
int rf_light(uint16_t dev, uint8_t color) { (void)dev; (void)color; return 0; }

int rf_get_device_name(int hid, uint8_t *buf, int size) {
    (void)hid;
    snprintf((char *)buf, size, "USB-RF");
    return 0;
}

int rf_get_model(uint16_t dev, uint8_t *version, uint8_t *len) {
    const char *model = getenv("MASTERRD_MODEL");
    (void)dev;
    if (!model || !*model) model = "SMRF800809 V1.0";
    *len = (uint8_t)strlen(model);
    memcpy(version, model, *len);
    return 0;
}

/* Card reset: UID, then the answer to select. The card is read from its file and left at PICC level. */
int rf_DESFire_rst(uint16_t dev, uint8_t model, uint8_t *data, uint8_t *len) {
    static const uint8_t ats[] = { 0x06, 0x75, 0x77, 0x81, 0x02, 0x80 };
    (void)dev; (void)model;
    selected = -1; authenticated = 0; version_frame = 0; auth_pending = 0;
    if (card_load()) { *len = 0; return 1; }
    memcpy(data, card.uid, 7);
    memcpy(data + 7, ats, sizeof ats);
    *len = 7 + sizeof ats;
    return 0;
}

/* The answer to one native command: status byte first, then data. Returns the answer's length. */
static int native(const uint8_t *cmd, int len, uint8_t *out) {
    uint8_t *data = out + 1;
    out[0] = 0x00;
    if (len < 1) { out[0] = 0x7E; return 1; }
    if (version_frame && cmd[0] != 0xAF) version_frame = 0;
    switch (cmd[0]) {
    case 0x60:
    case 0xAF:
        if (cmd[0] == 0xAF && auth_pending) {
            uint8_t plain[16], rot[8];
            auth_pending = 0;
            if (len != 17) { out[0] = 0x7E; return 1; }
            des(plain, cmd + 1, 16, (const uint8_t[16]){0}, 16, DES_DECRYPT);
            for (int i = 0; i < 8; i++) rot[i] = rnd_b[(i + 1) % 8];
            if (memcmp(plain + 8, rot, 8)) { out[0] = 0xAE; return 1; }
            for (int i = 0; i < 8; i++) rot[i] = plain[(i + 1) % 8];
            des(data, rot, 8, (const uint8_t[16]){0}, 16, DES_ENCRYPT);
            authenticated = 1;
            return 9;
        }
        if (cmd[0] == 0x60) version_frame = 1;
        if (version_frame == 1 || version_frame == 2) {
            const uint8_t info[7] = { 0x04, 0x01, 0x01, 0x01, version_frame == 1 ? 0x00 : 0x04, card.storage, 0x05 };
            out[0] = 0xAF; memcpy(data, info, 7); version_frame++;
            return 8;
        }
        if (version_frame == 3) {
            memcpy(data, card.uid, 7);
            memcpy(data + 7, "\x12\x34\x56\x78\x9A\x21\x26", 7);
            version_frame = 0;
            return 15;
        }
        out[0] = 0x1C; return 1;
    case 0x6A:
        return 1 + list_apps(data);
    case 0x5A:
        if (len != 4) { out[0] = 0x7E; return 1; }
        out[0] = select_app(cmd + 1);
        return 1;
    case 0x6F:
        if (selected < 0) { out[0] = 0x9D; return 1; }
        for (int f = 0; f < card.apps[selected].nfiles; f++) data[f] = card.apps[selected].files[f].id;
        return 1 + card.apps[selected].nfiles;
    case 0xBD:
    case 0x3D: {
        if (len < 8) { out[0] = 0x7E; return 1; }
        file_t *file = find_file(cmd[1]);
        uint32_t offset = le24(cmd + 2), count = le24(cmd + 5);
        if (!file) { out[0] = 0xF0; return 1; }
        if (offset + count > file->size || count > 59) { out[0] = 0xBE; return 1; }
        if (cmd[0] == 0xBD) { memcpy(data, file->data + offset, count); return 1 + count; }
        if ((uint32_t)len != 8 + count) { out[0] = 0x7E; return 1; }
        memcpy(file->data + offset, cmd + 8, count);
        card_save();
        return 1;
    }
    case 0x1A: {
        if (len != 2 || cmd[1] != 0) { out[0] = 0x40; return 1; }
        RAND_bytes(rnd_b, 8);
        des(data, rnd_b, 8, (const uint8_t[16]){0}, 16, DES_ENCRYPT);
        out[0] = 0xAF; auth_pending = 1;
        return 9;
    }
    case 0xFC:
        if (selected >= 0 || !authenticated) { out[0] = 0xAE; return 1; }
        { uint8_t uid[7], storage = card.storage; memcpy(uid, card.uid, 7); card_free(); card.present = 1; memcpy(card.uid, uid, 7); card.storage = storage; }
        card_save();
        return 1;
    }
    out[0] = 0x1C;
    return 1;
}

/* ISO 7816 wrapped commands (CLA 90): the answer's data, then 91 and the native status. */
static int wrapped(const uint8_t *cmd, int len, uint8_t *out) {
    int n = len > 5 ? cmd[4] : 0, count;
    uint8_t status = 0x00;
    if (len < 5 || len < 5 + n) { out[0] = 0x91; out[1] = 0x7E; return 2; }
    const uint8_t *data = cmd + 5;
    switch (cmd[1]) {
    case 0x6A:
        count = list_apps(out);
        break;
    case 0x5A:
        count = 0;
        authenticated = 0;
        status = n != 3 ? 0x7E : select_app(data);
        break;
    case 0xCA:
        count = 0;
        if (n < 5) status = 0x7E;
        else if (selected >= 0) status = 0x9D;
        else if (find_app(data) >= 0) status = 0xDE;
        else if (card.napps == MAX_APPS) status = 0xCE;
        else { memcpy(card.apps[card.napps++].aid, data, 3); card_save(); }
        break;
    case 0xCD:
        count = 0;
        if (n != 9) status = 0x7E;
        else if (selected < 0) status = 0x9D;
        else if (find_file(data[0])) status = 0xDE;
        else if (card.apps[selected].nfiles == MAX_FILES) status = 0xCE;
        else {
            file_t *file = &card.apps[selected].files[card.apps[selected].nfiles++];
            file->id = data[0];
            file->size = le24(data + 6);
            file->data = calloc(file->size + 1, 1);
            card_save();
        }
        break;
    default:
        count = 0;
        status = 0x1C;
    }
    out[count] = 0x91;
    out[count + 1] = status;
    return count + 2;
}

int rf_cos_command(uint16_t dev, uint8_t *cmd, uint8_t len, uint8_t *data, uint8_t *answer_len) {
    (void)dev;
    if (!card.present) { *answer_len = 0; return 1; }
    *answer_len = (uint8_t)(len > 0 && cmd[0] == 0x90 ? wrapped(cmd, len, data) : native(cmd, len, data));
    return 0;
}
