/* Stand-in for sdtapi.dll, the reader DLL that mdlReaderHX (SDT_ functions) and mdlReaderJL
   (InitComm, CloseComm, Authenticate, ReadBaseInfos) call. No device: the card is the file named
   by IDCARD_FILE (see card.h). HX success codes are 144 (0x90) and 159 for a card found; JL's are
   1 for success and 0 for failure. */
#include "card.h"

static int port_open;

/* ---- HX ---- */
short SDT_OpenPort(short port)
{
    port_open = port > 0;
    return port_open ? 0x90 : 0x01;
}

short SDT_ClosePort(short port)
{
    if (!port_open)
        return 0x01;
    port_open = 0;
    return 0x90;
}

short SDT_SetMaxRFByte(short port, unsigned char max_byte, short state)
{
    return port_open ? 0x90 : 0x01;
}

short SDT_StartFindIDCard(short port, unsigned char *out, short state)
{
    card_t card;
    return port_open && card_load(&card) ? 0x9F : 0x80;
}

short SDT_SelectIDCard(short port, unsigned char *out, short state)
{
    card_t card;
    return port_open && card_load(&card) ? 0x90 : 0x81;
}

/* Hands back the text block and a 1024-byte block holding the card's photo file, and writes both
   to BaseInfo.txt. */
short SDT_ReadBaseMsg(short port, unsigned char *text, int *text_len, unsigned char *photo, int *photo_len, short state)
{
    card_t card;
    unsigned char file[256 + 1024] = {0};
    char path[1100];
    if (!port_open || !card_load(&card))
        return 0x41;
    card_text_block(&card, file);
    card_photo(&card, file + 256, 1024);
    memcpy(text, file, 256);
    memcpy(photo, file + 256, 1024);
    *text_len = 256;
    *photo_len = 1024;
    lib_path(path, sizeof path, "BaseInfo.txt");
    write_file(path, file, sizeof file);
    return 0x90;
}

/* ---- JL ---- */
short InitComm(int port)
{
    port_open = port > 0;
    return port_open ? 1 : 0;
}

short CloseComm(void)
{
    if (!port_open)
        return 0;
    port_open = 0;
    return 1;
}

short Authenticate(void)
{
    card_t card;
    return port_open && card_load(&card) ? 1 : 0;
}

/* Fills each buffer with its field's text, NUL-ended, and writes the photo to photo.bmp. */
short ReadBaseInfos(char *name, char *gender, char *folk, char *birthday, char *code, char *address,
                    char *agency, char *start, char *end)
{
    card_t card;
    char path[1100];
    if (!port_open || !card_load(&card))
        return 0;
    copy_text(name, card_get(&card, "name"), 32);
    copy_text(gender, card_get(&card, "sex"), 4);
    copy_text(folk, card_get(&card, "nationname"), 11);
    copy_text(birthday, card_get(&card, "birth"), 20);
    copy_text(code, card_get(&card, "id"), 20);
    copy_text(address, card_get(&card, "address"), 72);
    copy_text(agency, card_get(&card, "office"), 32);
    copy_text(start, card_get(&card, "start"), 20);
    copy_text(end, card_get(&card, "end"), 20);
    lib_path(path, sizeof path, "photo.bmp");
    card_save_photo(&card, path);
    return 1;
}
