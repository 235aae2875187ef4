/* Stand-in for WltRS.dll, which mdlReaderHX calls to turn the photo block saved as a .wlt file
   into Picture.bmp. The HX stand-in stores the card's BMP itself in that block, so this copies
   the BMP out rather than decoding anything. */
#include "card.h"

short GetBmp(const char *file_name, short port)
{
    static unsigned char data[PHOTO_MAX];
    char folder[1024], path[1100];
    size_t len, size;
    FILE *fp = fopen(file_name, "rb");
    if (fp == NULL)
        return 0;
    len = fread(data, 1, sizeof data, fp);
    fclose(fp);
    if (len < 14 || data[0] != 'B' || data[1] != 'M')
        return 0;
    size = data[2] | data[3] << 8 | data[4] << 16 | (size_t)data[5] << 24;
    if (size < 14 || size > len)
        return 0;
    snprintf(folder, sizeof folder, "%s", file_name);
    snprintf(path, sizeof path, "%s/Picture.bmp", dirname(folder));
    write_file(path, data, size);
    return 1;
}
