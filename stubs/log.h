/* The stand-ins' log: one line appended to the file named by an environment variable, when set. */
#ifndef STUB_LOG_H
#define STUB_LOG_H
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>

static void stub_log(const char *variable, const char *fmt, ...)
{
    const char *path = getenv(variable);
    FILE *f = path ? fopen(path, "a") : 0;
    if (!f) return;
    va_list ap;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
}
#endif
