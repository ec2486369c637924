/* Stand-in for Windows' winmm.dll (sound is a device): built as libwinmm.so, it writes each MCI command to standard error and answers 0, or MCI's file-not-found error to an open of a missing file. */
#include <stdio.h>
#include <string.h>
#include <unistd.h>

#define MCIERR_FILE_NOT_FOUND 275

int mciSendStringA(const char *command, char *returnString, int returnLength, void *callback)
{
    char path[4096];
    fprintf(stderr, "mci: %s\n", command);
    if (sscanf(command, "open \"%4095[^\"]\"", path) == 1) {
        for (char *c = path; *c; c++)
            if (*c == '\\')
                *c = '/';
        if (access(path, F_OK) != 0)
            return MCIERR_FILE_NOT_FOUND;
    }
    return 0;
}
