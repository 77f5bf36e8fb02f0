/* STAND-IN for Windows' Kernel32.dll: only the members the project declares.
 * GetPrivateProfileString / WritePrivateProfileString work on real INI files ([section] and
 * key=value lines), as both programs keep their settings and the client its call history there.
 * RtlMoveMemory, GlobalAlloc, GlobalLock and GlobalFree are plain memory calls for clsMixer.
 * Mono marshals the VB "Declare Auto" strings as UTF-8 char* here, and copies each one back into
 * the caller's variable (VB's ByVal String in a Declare) reading as many bytes as the string had
 * characters: copied_back() leaves those bytes plain ASCII, so a value with accents can't break
 * that copy (the caller's copy is a local it doesn't read again). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <stdint.h>
#include <unistd.h>

static char *trim(char *s) {
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static void copied_back(const char *s) {
    for (unsigned char *p = (unsigned char *)s; p && *p; p++) if (*p >= 0x80) *p = '?';
}

static void copy_out(char *out, int size, const char *value) {
    if (size <= 0) return;
    strncpy(out, value ? value : "", size - 1);
    out[size - 1] = 0;
}

/* a Windows path (C:\\dir\\file.ini) names the same file with slashes here */
static const char *unix_path(const char *file, char *buf, size_t size) {
    size_t i;
    snprintf(buf, size, "%s", file ? file : "");
    for (i = 0; buf[i]; i++) if (buf[i] == '\\') buf[i] = '/';
    return buf;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *out, int size, const char *file_name) {
    char line[4096], current[1024] = "", path[4096];
    const char *file = unix_path(file_name, path, sizeof path);
    FILE *f = fopen(file, "r");
    if (f) {
        while (fgets(line, sizeof line, f)) {
            char *l = trim(line), *eq;
            if (*l == '[') {
                char *end = strchr(l, ']');
                if (end) { *end = 0; snprintf(current, sizeof current, "%s", trim(l + 1)); }
                continue;
            }
            eq = strchr(l, '=');
            if (!eq || !section || strcasecmp(current, section) != 0) continue;
            *eq = 0;
            if (key && strcasecmp(trim(l), key) == 0) {
                fclose(f);
                copy_out(out, size, trim(eq + 1));
                copied_back(section); copied_back(key); copied_back(def); copied_back(file_name);
                return (int)strlen(out);
            }
        }
        fclose(f);
    }
    copy_out(out, size, def);
    copied_back(section); copied_back(key); copied_back(def); copied_back(file_name);
    return (int)strlen(out);
}

int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *file_name) {
    char line[4096], current[1024] = "", copy[4096], path[4096];
    const char *file = unix_path(file_name, path, sizeof path);
    char *text = NULL;
    size_t len = 0, cap = 0;
    int in_section = 0, section_seen = 0, done = 0;
    FILE *f = fopen(file, "r");
#define APPEND(s) do { size_t n = strlen(s); if (len + n + 1 > cap) { cap = (len + n + 1) * 2; text = realloc(text, cap); } memcpy(text + len, s, n + 1); len += n; } while (0)
    if (f) {
        while (fgets(line, sizeof line, f)) {
            char *l;
            snprintf(copy, sizeof copy, "%s", line);
            l = trim(copy);
            if (*l == '[') {
                char *end = strchr(l, ']');
                if (in_section && !done && key && value) {
                    char add[4096]; snprintf(add, sizeof add, "%s=%s\n", key, value); APPEND(add); done = 1;
                }
                if (end) { *end = 0; snprintf(current, sizeof current, "%s", trim(l + 1)); }
                in_section = strcasecmp(current, section) == 0;
                if (in_section) section_seen = 1;
                if (in_section && !key) continue;
            } else if (in_section) {
                char *eq = strchr(l, '=');
                if (!key) continue;
                if (eq) {
                    *eq = 0;
                    if (strcasecmp(trim(l), key) == 0) {
                        if (value && !done) { char add[4096]; snprintf(add, sizeof add, "%s=%s\n", key, value); APPEND(add); }
                        done = 1;
                        continue;
                    }
                }
            }
            APPEND(line);
            if (len && text[len - 1] != '\n') APPEND("\n");
        }
        fclose(f);
    }
    if (key && value && !done) {
        char add[4096];
        if (!section_seen) { snprintf(add, sizeof add, "[%s]\n", section); APPEND(add); }
        else if (!in_section) {
            /* the section is earlier in the file: insert after its header */
            char header[1100], *pos; snprintf(header, sizeof header, "[%s]", section);
            pos = strcasestr(text, header);
            if (pos) {
                char *nl = strchr(pos, '\n');
                size_t at = nl ? (size_t)(nl - text) + 1 : len;
                char *rest = strdup(text + at);
                text[at] = 0; len = at;
                snprintf(add, sizeof add, "%s=%s\n", key, value); APPEND(add); APPEND(rest);
                free(rest);
                goto write;
            }
        }
        snprintf(add, sizeof add, "%s=%s\n", key, value); APPEND(add);
    }
write:
    {
        /* written beside and renamed over: a reader never sees a half-written file */
        char temp[4200];
        snprintf(temp, sizeof temp, "%s.%d.tmp", file, (int)getpid());
        f = fopen(temp, "w");
        if (f && text) fputs(text, f);
        if (f) { fclose(f); if (rename(temp, file) != 0) { remove(temp); f = NULL; } }
    }
    free(text);
    copied_back(section); copied_back(key); copied_back(value); copied_back(file_name);
    return f != NULL;
}

void RtlMoveMemory(void *dest, const void *src, size_t n) { memmove(dest, src, n); }
intptr_t GlobalAlloc(unsigned flags, size_t bytes) { return (intptr_t)calloc(1, bytes ? bytes : 1); }
intptr_t GlobalLock(intptr_t mem) { return mem; }
intptr_t GlobalFree(intptr_t mem) { free((void *)mem); return 0; }
