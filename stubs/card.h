/* Shared part of the card-reader stand-ins in stubs/ (not a vendor file): reads the card lying on
   the reader, the UTF-8 key=value file named by IDCARD_FILE, afresh at each read, and writes files
   into the folder that the stand-in library lies in, as the vendor DLLs do beside the program. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define CARD_KEYS 16
#define PHOTO_MAX (1 << 20)

typedef struct {
    char key[CARD_KEYS][16];
    char value[CARD_KEYS][256];
    int count;
    char dir[1024];
} card_t;

/* Loads the card; returns 0 when no card lies on the reader. */
static int card_load(card_t *card)
{
    const char *path = getenv("IDCARD_FILE");
    char line[600], *text, *eq, *end;
    FILE *fp;
    card->count = 0;
    if (path == NULL || (fp = fopen(path, "r")) == NULL)
        return 0;
    snprintf(line, sizeof line, "%s", path);
    snprintf(card->dir, sizeof card->dir, "%s", dirname(line));
    while (fgets(line, sizeof line, fp) != NULL && card->count < CARD_KEYS) {
        text = strncmp(line, "\xEF\xBB\xBF", 3) == 0 ? line + 3 : line;
        if ((eq = strchr(text, '=')) == NULL)
            continue;
        *eq = '\0';
        for (end = eq + 1 + strlen(eq + 1); end > eq + 1 && strchr(" \t\r\n", end[-1]); end--)
            end[-1] = '\0';
        snprintf(card->key[card->count], sizeof card->key[0], "%s", text);
        snprintf(card->value[card->count], sizeof card->value[0], "%s", eq + 1);
        card->count++;
    }
    fclose(fp);
    return 1;
}

static const char *card_get(const card_t *card, const char *key)
{
    for (int i = 0; i < card->count; i++)
        if (strcmp(card->key[i], key) == 0)
            return card->value[i];
    return "";
}

/* Reads at most max bytes of the card's photo file; returns the count, 0 when it has none. */
static size_t card_photo(const card_t *card, unsigned char *buf, size_t max)
{
    char path[1400];
    size_t len;
    FILE *fp;
    if (*card_get(card, "photo") == '\0')
        return 0;
    snprintf(path, sizeof path, "%s/%s", card->dir, card_get(card, "photo"));
    if ((fp = fopen(path, "rb")) == NULL)
        return 0;
    len = fread(buf, 1, max, fp);
    fclose(fp);
    return len;
}

static void write_file(const char *path, const void *data, size_t len)
{
    FILE *fp = fopen(path, "wb");
    if (fp == NULL)
        return;
    fwrite(data, 1, len, fp);
    fclose(fp);
}

/* The path of a file in the folder that this library lies in. */
static void lib_path(char *out, size_t size, const char *name)
{
    Dl_info info;
    char self[1024] = ".";
    if (dladdr((void *)lib_path, &info) && info.dli_fname != NULL)
        snprintf(self, sizeof self, "%s", info.dli_fname);
    snprintf(out, size, "%s/%s", dirname(self), name);
}

/* Writes the card's photo, when it has one, to path. */
static void card_save_photo(const card_t *card, const char *path)
{
    static unsigned char photo[PHOTO_MAX];
    size_t len = card_photo(card, photo, sizeof photo);
    if (len > 0)
        write_file(path, photo, len);
}

/* Copies UTF-8 text cut to at most max bytes at a character's start, NUL-ended. */
static void copy_text(char *dst, const char *src, size_t max)
{
    size_t len = strlen(src);
    if (len > max)
        for (len = max; len > 0 && ((unsigned char)src[len] & 0xC0) == 0x80; len--)
            ;
    memcpy(dst, src, len);
    dst[len] = '\0';
}

/* The 256-byte text block of HX and SS002U: UTF-16LE, each field padded with spaces. */
static void card_text_block(const card_t *card, unsigned char block[256])
{
    static const char *keys[] = {"name", "sex", "nation", "birth", "address", "id", "office", "start", "end"};
    static const int widths[] = {15, 1, 2, 8, 35, 18, 15, 8, 8};
    int pos = 0;
    for (int f = 0; f < 9; f++) {
        const unsigned char *s = (const unsigned char *)card_get(card, keys[f]);
        for (int n = 0; n < widths[f]; n++, pos++) {
            unsigned int ch = ' ';
            if (*s >= 0xE0 && s[1] && s[2]) {
                ch = ((s[0] & 0x0F) << 12) | ((s[1] & 0x3F) << 6) | (s[2] & 0x3F);
                s += 3;
            } else if (*s >= 0xC0 && s[1]) {
                ch = ((s[0] & 0x1F) << 6) | (s[1] & 0x3F);
                s += 2;
            } else if (*s) {
                ch = *s++;
            }
            block[2 * pos] = ch & 0xFF;
            block[2 * pos + 1] = ch >> 8;
        }
    }
    for (; pos < 128; pos++) {
        block[2 * pos] = ' ';
        block[2 * pos + 1] = 0;
    }
}
