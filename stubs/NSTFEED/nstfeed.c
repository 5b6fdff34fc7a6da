/*
 * Stand-in for NSTFEED.DLL, the charting host's feed library (a Windows DLL that can't be had here).
 * It has the six functions that the bridge declares, with their argument types (ANSI strings,
 * Single, Integer, Double, Long), and writes one line per call to the file named by the
 * environment variable NSTFEED_LOG, else to standard output. It keeps the window handle that the
 * bridge registers; GetDataFeedhwnd hands it to the charting host stand-in.
 */
#include <pthread.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

static int64_t registered_hwnd;
static pthread_mutex_t log_lock = PTHREAD_MUTEX_INITIALIZER;

static void log_line(const char *format, ...)
{
    va_list args;
    const char *name = getenv("NSTFEED_LOG");
    pthread_mutex_lock(&log_lock);
    FILE *out = name && *name ? fopen(name, "a") : stdout;
    if (out) {
        va_start(args, format);
        vfprintf(out, format, args);
        va_end(args);
        fputc('\n', out);
        if (out == stdout) fflush(out); else fclose(out);
    }
    pthread_mutex_unlock(&log_lock);
}

int NSTSETUPDATA(const char *symbol, const char *market, float price, int numCol, const char *retStr, double totalVolume)
{
    log_line("NSTSETUPDATA %s %s %g %d %s %.6f", symbol, market, price, numCol, retStr, totalVolume);
    return 1;
}

int NSTSETLABEL(const char *symbol, float price, int col, const char *retstr)
{
    log_line("NSTSETLABEL %s %g %d %s", symbol, price, col, retstr);
    return 1;
}

int NSTSETVALUE(const char *symbol, float price, int col, double retvalue)
{
    log_line("NSTSETVALUE %s %g %d %.6f", symbol, price, col, retvalue);
    return 1;
}

int NSTCOMMITROW(const char *symbol, float price)
{
    log_line("NSTCOMMITROW %s %g", symbol, price);
    return 1;
}

void SetDataFeedhwnd(int64_t hwnd)
{
    registered_hwnd = hwnd;
    log_line("SetDataFeedhwnd %lld", (long long)hwnd);
}

void UpdatePercent(int64_t old_value)
{
    log_line("UpdatePercent %lld", (long long)old_value);
}

int64_t GetDataFeedhwnd(void)
{
    return registered_hwnd;
}
