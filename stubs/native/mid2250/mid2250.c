/* Stand-in for the MID2250 MPEG capture card's driver DLL (mid2250.dll), with the functions part 005's
 * MobileCap calls. There is no card here: one board is presented (a test may present none), the driver keeps
 * its open, streaming, input and window state and answers with the card's error codes. No live picture is
 * drawn (there is no card to overlay one); a snapshot is a blank (black) picture in the chosen video system
 * and size, written by Debian's ffmpeg (JPEG, BMP or PPM). */
#include <stdio.h>
#include <unistd.h>
#include <sys/wait.h>

enum { SUCCESS = 0, ERR_CAPTURING = -2, ERR_NOTCAPTURING = -3, ERR_RUNNING = -4, ERR_SNAPSHOT = -5,
       ERR_INVALIDFILE = -6, ERR_NODEVICE = -8, ERR_NOTINITIALIZED = -9, ERR_INVALIDPARAM = -12 };

static int boards = 1, opened, streaming, source, vidsys = 2, vidsize, aspect;
static unsigned long window;

/* not in the card's DLL: a test's own call to present no board (0) or one (1) */
void SN_StandIn_SetNumBoards(int n) { boards = n; }

int SN_GetNumBoards(int *pNumBoards) { *pNumBoards = boards; return SUCCESS; }
int SN_Open(void) { if (!boards) return ERR_NODEVICE; opened = 1; return SUCCESS; }
int SN_Close(void) { if (!opened) return ERR_NOTINITIALIZED; opened = streaming = 0; window = 0; return SUCCESS; }

static int check(int board) { return !opened ? ERR_NOTINITIALIZED : board < 0 || board >= boards ? ERR_INVALIDPARAM : SUCCESS; }

int SN_SetAspectRatio(int mode, int board) { int r = check(board); if (r) return r; if (mode < 0 || mode > 1) return ERR_INVALIDPARAM; aspect = mode; return SUCCESS; }
int SN_SetBoardWindow(void *hwnd, int bresize, int board) { int r = check(board); if (!r) window = (unsigned long)hwnd; return r; }
int SN_SetVidSize(int size, int board) { int r = check(board); if (r) return r; if (size < 0 || size > 4) return ERR_INVALIDPARAM; vidsize = size; return SUCCESS; }
int SN_SetVidSys(int sys, int board) { int r = check(board); if (r) return r; if (sys != 1 && sys != 2) return ERR_INVALIDPARAM; vidsys = sys; return SUCCESS; }
int SN_SetSource(int input, int board) { int r = check(board); if (r) return r; if (input < 0 || input > 1) return ERR_INVALIDPARAM; source = input; return SUCCESS; }
int SN_StopRecord(int board) { int r = check(board); return r ? r : ERR_NOTCAPTURING; }

int SN_StartStream(int board)
{
    int r = check(board);
    if (r) return r;
    if (streaming) return ERR_RUNNING;
    streaming = 1;
    return SUCCESS;
}

int SN_StopStream(int board)
{
    int r = check(board);
    if (r) return r;
    if (!streaming) return ERR_NOTCAPTURING;
    streaming = 0;
    return SUCCESS;
}

int SN_SnapshotToFile(const char *filename, int filetype, int quality, int board)
{
    static const int widths[] = { 720, 352, 352, 640, 176 }, pal[] = { 576, 288, 288, 480, 144 }, ntsc[] = { 480, 240, 240, 480, 120 };
    char size[32], q[16];
    const char *codec = filetype == 1 ? "mjpeg" : filetype == 2 ? "bmp" : filetype == 4 ? "ppm" : 0;
    int r = check(board), status;
    pid_t pid;
    if (r) return r;
    if (!streaming) return ERR_SNAPSHOT;
    if (!codec || quality < 0 || quality > 100) return ERR_INVALIDPARAM;
    if (!filename || !*filename) return ERR_INVALIDFILE;
    snprintf(size, sizeof size, "color=c=black:s=%dx%d", widths[vidsize], vidsys == 1 ? pal[vidsize] : ntsc[vidsize]);
    snprintf(q, sizeof q, "%d", 2 + (100 - quality) * 29 / 100);   /* ffmpeg's JPEG scale: 2 best, 31 worst */
    if ((pid = fork()) == 0) {
        execlp("ffmpeg", "ffmpeg", "-nostdin", "-y", "-loglevel", "error", "-f", "lavfi", "-i", size, "-frames:v", "1",
               "-q:v", q, "-c:v", codec, "-f", "image2", filename, (char *)0);
        _exit(127);
    }
    if (pid < 0 || waitpid(pid, &status, 0) < 0 || !WIFEXITED(status) || WEXITSTATUS(status)) return ERR_INVALIDFILE;
    return SUCCESS;
}
