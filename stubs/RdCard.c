/* Stand-in for RdCard.dll, the reader DLL that mdlReaderSS002U calls through UCommand1. No
   device: the card is the file named by IDCARD_FILE (see card.h). 62171 is success. */
#include "card.h"

#define DONE 62171

static int port_open;

int UCommand1(unsigned char *cmd, int *para0, int *para1, int *para2)
{
    card_t card;
    unsigned char text[256];
    char path[1100];
    switch (*cmd) {
    case 65: /* open the port para0 */
        port_open = *para0 > 0 && *para1 == 8811 && *para2 == 9986;
        return port_open ? DONE : -1;
    case 66: /* close */
        if (!port_open)
            return -1;
        port_open = 0;
        return DONE;
    case 67: /* initialise */
        return port_open ? DONE : -1;
    case 68: /* find and read a card into wz.txt and zp.bmp */
        if (!port_open)
            return -1;
        if (!card_load(&card))
            return -5;
        card_text_block(&card, text);
        lib_path(path, sizeof path, "wz.txt");
        write_file(path, text, sizeof text);
        lib_path(path, sizeof path, "zp.bmp");
        card_save_photo(&card, path);
        return DONE;
    }
    return -1;
}
