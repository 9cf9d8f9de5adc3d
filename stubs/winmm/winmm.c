#define _GNU_SOURCE
/* Stand-in for the Windows MCI device (winmm.dll) used by the program's mod_MM.
 * It keeps one device per alias, answers the string commands mod_MM sends, takes the picture
 * size, length and frame rate of an opened AviSynth script from the AviSynth stand-in
 * ("avisynth info <script>", on PATH), and runs the position from a clock while playing.
 * It draws nothing. Built by stubs/host.sh as libwinmm.so beside the program. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define ERR_UNRECOGNIZED 261
#define ERR_DEVICE 263
#define ERR_LOAD 266
#define ERR_PARAM 274
#define ERR_FILE 275

typedef struct {
    int open, width, height, volume, frames_format;
    long length_ms, fps1000, position_ms;
    char mode[16];
    double started;
} device;

static device movie;

static double now_ms(void) {
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

/* The position advances with the clock while playing and stops at the end. */
static long position(void) {
    if (strcmp(movie.mode, "playing") == 0) {
        long p = movie.position_ms + (long)(now_ms() - movie.started);
        if (p >= movie.length_ms) {
            movie.position_ms = movie.length_ms;
            strcpy(movie.mode, "stopped");
            return movie.length_ms;
        }
        return p;
    }
    return movie.position_ms;
}

static void set_position(long p) {
    if (p < 0) p = 0;
    if (p > movie.length_ms) p = movie.length_ms;
    movie.position_ms = p;
    movie.started = now_ms();
}

static int reply(char *ret, int len, const char *fmt, long a, long b, long c, long d) {
    if (ret && len > 0) snprintf(ret, len, fmt, a, b, c, d);
    return 0;
}

static int open_movie(const char *cmd) {
    const char *q1 = strchr(cmd, '"'), *q2 = q1 ? strchr(q1 + 1, '"') : NULL;
    char path[4096], line[8192], out[256];
    long w, h, frames, num, den;
    FILE *p;
    if (!q2 || q2 - q1 - 1 >= (long)sizeof path) return ERR_PARAM;
    memcpy(path, q1 + 1, q2 - q1 - 1);
    path[q2 - q1 - 1] = 0;
    for (char *s = path; *s; s++) if (*s == '\\') *s = '/';
    snprintf(line, sizeof line, "avisynth info '%s' 2>/dev/null", path);
    if (!(p = popen(line, "r"))) return ERR_LOAD;
    out[0] = 0;
    if (!fgets(out, sizeof out, p)) out[0] = 0;
    if (pclose(p) != 0 || sscanf(out, "%ld %ld %ld %ld %ld", &w, &h, &frames, &num, &den) != 5 || den == 0 || num == 0)
        return ERR_FILE;
    memset(&movie, 0, sizeof movie);
    movie.open = 1;
    movie.width = (int)w;
    movie.height = (int)h;
    movie.fps1000 = num * 1000 / den;
    movie.length_ms = frames * 1000 * den / num;
    movie.volume = 1000;
    strcpy(movie.mode, "stopped");
    return 0;
}

static int word(const char *cmd, int n, char *buf, int len) {
    const char *s = cmd;
    for (int i = 0; ; i++) {
        while (*s == ' ') s++;
        if (!*s) return 0;
        const char *e = s;
        if (*s == '"') { e = strchr(s + 1, '"'); e = e ? e + 1 : s + strlen(s); }
        else while (*e && *e != ' ') e++;
        if (i == n) {
            int l = (int)(e - s) < len - 1 ? (int)(e - s) : len - 1;
            for (int k = 0; k < l; k++) buf[k] = toupper((unsigned char)s[k]);
            buf[l] = 0;
            return 1;
        }
        s = e;
    }
}

int mciSendStringA(const char *cmd, char *ret, int len, void *hwnd) {
    char verb[32] = "", alias[64] = "", a[32] = "", b[32] = "", c[32] = "";
    (void)hwnd;
    if (ret && len > 0) ret[0] = 0;
    if (!cmd || !word(cmd, 0, verb, sizeof verb)) return ERR_UNRECOGNIZED;
    word(cmd, 1, alias, sizeof alias);
    word(cmd, 2, a, sizeof a);
    word(cmd, 3, b, sizeof b);
    word(cmd, 4, c, sizeof c);
    if (!strcmp(verb, "OPEN")) {
        char *al = strcasestr(cmd, " ALIAS MOVIE");
        if (!al) return ERR_PARAM;
        return open_movie(cmd);
    }
    if (!strcmp(verb, "CLOSE") && !strcmp(alias, "ALL")) { movie.open = 0; return 0; }
    if (strcmp(alias, "MOVIE") != 0 || !movie.open) return ERR_DEVICE;
    if (!strcmp(verb, "CLOSE")) { movie.open = 0; return 0; }
    if (!strcmp(verb, "PLAY")) {
        long p = position();
        if (!strcmp(a, "FROM")) p = atol(b) * (movie.frames_format ? 1000000 / movie.fps1000 : 1);
        if (p >= movie.length_ms) p = 0;
        set_position(p);
        strcpy(movie.mode, "playing");
        return 0;
    }
    if (!strcmp(verb, "PAUSE") || !strcmp(verb, "STOP")) {
        movie.position_ms = position();
        strcpy(movie.mode, !strcmp(verb, "PAUSE") ? "paused" : "stopped");
        return 0;
    }
    if (!strcmp(verb, "RESUME")) {
        if (!strcmp(movie.mode, "paused")) { set_position(movie.position_ms); strcpy(movie.mode, "playing"); }
        return 0;
    }
    if (!strcmp(verb, "SEEK") && !strcmp(a, "TO")) {
        position();
        set_position(atol(b) * (movie.frames_format ? 1000000 / movie.fps1000 : 1));
        strcpy(movie.mode, "stopped");
        return 0;
    }
    if (!strcmp(verb, "SET") && !strcmp(a, "TIME") && !strcmp(b, "FORMAT")) {
        if (!strcmp(c, "MS") || !strcmp(c, "MILLISECONDS")) movie.frames_format = 0;
        else if (!strcmp(c, "FRAMES")) movie.frames_format = 1;
        else return ERR_PARAM;
        return 0;
    }
    if (!strcmp(verb, "SETAUDIO") && !strcmp(a, "VOLUME") && !strcmp(b, "TO")) {
        movie.volume = atoi(c);
        return movie.volume < 0 || movie.volume > 1000 ? ERR_PARAM : 0;
    }
    if (!strcmp(verb, "WHERE") && !strcmp(a, "DESTINATION"))
        return reply(ret, len, "%ld %ld %ld %ld", 0, 0, movie.width, movie.height);
    if (!strcmp(verb, "PUT") && !strcmp(a, "WINDOW")) return 0;
    if (!strcmp(verb, "STATUS")) {
        long p = position();
        if (!strcmp(a, "POSITION"))
            return reply(ret, len, "%ld", movie.frames_format ? p * movie.fps1000 / 1000000 : p, 0, 0, 0);
        if (!strcmp(a, "LENGTH"))
            return reply(ret, len, "%ld", movie.frames_format ? movie.length_ms * movie.fps1000 / 1000000 : movie.length_ms, 0, 0, 0);
        if (!strcmp(a, "MODE")) { if (ret && len > 0) snprintf(ret, len, "%s", movie.mode); return 0; }
        if (!strcmp(a, "VOLUME")) return reply(ret, len, "%ld", movie.volume, 0, 0, 0);
        if (!strcmp(a, "NOMINAL") && !strcmp(b, "FRAME")) return reply(ret, len, "%ld", movie.fps1000, 0, 0, 0);
        return ERR_PARAM;
    }
    return ERR_UNRECOGNIZED;
}

int mciGetErrorStringA(int code, char *buf, int len) {
    const char *text;
    switch (code) {
    case ERR_UNRECOGNIZED: text = "The specified command was not recognized."; break;
    case ERR_DEVICE: text = "The specified device is not open or is not recognized by MCI."; break;
    case ERR_LOAD: text = "The specified device driver cannot be loaded."; break;
    case ERR_PARAM: text = "A parameter of the command is not valid."; break;
    case ERR_FILE: text = "Cannot find the specified file or it cannot be played."; break;
    default: return 0;
    }
    if (buf && len > 0) snprintf(buf, len, "%s", text);
    return 1;
}
