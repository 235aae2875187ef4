/* Stand-in for cardapi3.dll, the reader DLL that mdlReaderPT calls. No device: the card is the
   file named by IDCARD_FILE (see card.h). 0 is success, 1 failure. */
#include "card.h"

static int port_open;

short OpenCardReader(int port, int flag, int baud)
{
    port_open = port > 0;
    return port_open ? 0 : 1;
}

short CloseCardReader(void)
{
    if (!port_open)
        return 1;
    port_open = 0;
    return 0;
}

/* Fills the 1265-byte block at the offsets that mdlReaderPT reads, and writes the photo to
   image_path. */
short GetPersonMsgW(unsigned char *data, const char *image_path)
{
    static const char *keys[] = {"name", "sex", "nationname", "birth", "address", "id", "office", "start", "end"};
    static const int offsets[] = {0, 32, 36, 56, 76, 148, 188, 220, 240, 260};
    card_t card;
    if (!port_open || !card_load(&card))
        return 1;
    memset(data, 0, 1265);
    for (int f = 0; f < 9; f++)
        copy_text((char *)data + offsets[f], card_get(&card, keys[f]), offsets[f + 1] - offsets[f] - 1);
    card_save_photo(&card, image_path);
    return 0;
}
