/* Stand-in for the Telsator one-channel recorder box and its driver TelsatorDevice1Ch.dll,
 * built as libTelsatorDevice1Ch.so so that Mono loads it in the driver's place. It is not the
 * driver: it is one box whose drive is a folder. What the line brings is read from line.dat in
 * that folder (an idle line once it ends), and what is played to the line is appended to
 * play.dat there. Only the functions that Form1 calls are here. */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

static FILE *line, *play;
static struct timespec started;
static int offhook;

static int64_t milliseconds(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (int64_t)(now.tv_sec - started.tv_sec) * 1000 + (now.tv_nsec - started.tv_nsec) / 1000000;
}

void TelsatorClose(int index)
{
    if (line) fclose(line);
    if (play) fclose(play);
    line = play = NULL;
}

int TelsatorInit(const char *path, int voltage)
{
    struct stat folder;
    char name[4096];
    if (path == NULL || stat(path, &folder) != 0 || !S_ISDIR(folder.st_mode))
        return -1;
    TelsatorClose(0);
    snprintf(name, sizeof name, "%s/line.dat", path);
    line = fopen(name, "rb");
    snprintf(name, sizeof name, "%s/play.dat", path);
    play = fopen(name, "wb");
    offhook = 0;
    clock_gettime(CLOCK_MONOTONIC, &started);
    return 0;
}

/* whichFile 0 is the data file (the line, 8000 bytes a second), 1 the status file. */
int64_t TelsatorReadFile(uint8_t index, uint8_t whichFile, uint8_t *buffer, int64_t size)
{
    if (whichFile == 0) {
        size_t got;
        usleep((useconds_t)(size * 125));
        got = line ? fread(buffer, 1, (size_t)size, line) : 0;
        memset(buffer + got, 0x80, (size_t)size - got);
        return size;
    }
    int64_t now = milliseconds();
    memset(buffer, 0, (size_t)size);
    buffer[8] = offhook ? 8 : 48;
    for (int i = 0; i < 8; i++)
        buffer[112 + i] = (uint8_t)(now >> (8 * i));
    buffer[130] = (uint8_t)((now / 64) % 2);
    return size;
}

int64_t TelsatorWriteFile(uint8_t index, uint8_t whichFile, const uint8_t *buffer, int64_t size)
{
    if (whichFile == 0) {
        fwrite(buffer, 1, (size_t)size, play);
        fflush(play);
    } else if (buffer[0] == 0x55 && buffer[1] == 0xAA && buffer[2] == 0x66 && buffer[3] == 0xBB) {
        if (buffer[4] == 1) offhook = 1;
        else if (buffer[4] == 0) offhook = 0;
    }
    return size;
}

/* A 64-byte block whose byte 2 is an event code, '3' to '7', carries that event. */
int TelsatorDecode(int index, const uint8_t *block, uint8_t *events)
{
    if (block[2] >= '3' && block[2] <= '7') {
        memcpy(events, block, 64);
        events[0] = block[2];
        return 1;
    }
    events[0] = 0;
    return 0;
}
