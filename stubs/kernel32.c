/*
 * Stand-in for the Windows library kernel32, which this machine does not have: only the two INI
 * calls that the program makes through DllImport("kernel32") in src/IniFile.vb,
 * GetPrivateProfileSectionA and GetPrivateProfileStringA, reading the INI file named in the call.
 * It is not part of the program: the Makefile builds it as stubs/libkernel32.so and puts it on
 * LD_LIBRARY_PATH, where Mono finds it.
 */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

typedef void (*line_found)(const char *key, const char *value, void *context);

static char *trim(char *s)
{
    char *end;

    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

/* Calls found for each key=value line of the section, whose name matches without regard to case. */
static void read_section(const char *section, const char *file, line_found found, void *context)
{
    char line[4096], *s, *mark;
    int in_section = 0;
    FILE *f = fopen(file, "r");

    if (f == NULL)
        return;
    while (fgets(line, sizeof line, f) != NULL) {
        s = trim(line);
        if (*s == '[') {
            if ((mark = strchr(s, ']')) != NULL)
                *mark = '\0';
            in_section = strcasecmp(trim(s + 1), section) == 0;
        } else if (in_section && (mark = strchr(s, '=')) != NULL) {
            *mark = '\0';
            found(trim(s), trim(mark + 1), context);
        }
    }
    fclose(f);
}

struct section_buffer {
    char *buffer;
    unsigned size, used;
};

static void add_line(const char *key, const char *value, void *context)
{
    struct section_buffer *b = context;
    unsigned length = strlen(key) + 1 + strlen(value);

    /* The line, its NUL and the NUL that ends the list must fit. */
    if (b->used + length + 2 > b->size)
        return;
    sprintf(b->buffer + b->used, "%s=%s", key, value);
    b->used += length + 1;
}

/* Fills Buffer with each "key=value" line of the section ended by a NUL, and one more NUL after
   the last; returns the characters written less that last NUL. */
unsigned GetPrivateProfileSectionA(const char *section, char *buffer, int size, const char *file)
{
    struct section_buffer b = { buffer, size, 0 };

    if (size < 2)
        return 0;
    read_section(section, file, add_line, &b);
    buffer[b.used] = '\0';
    return b.used;
}

struct key_value {
    const char *key;
    char value[4096];
    int found;
};

static void match_key(const char *key, const char *value, void *context)
{
    struct key_value *k = context;

    if (!k->found && strcasecmp(key, k->key) == 0) {
        snprintf(k->value, sizeof k->value, "%s", value);
        k->found = 1;
    }
}

/* Copies the key's value, or Default where the key is missing, and returns its length. */
unsigned GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                  char *buffer, int size, const char *file)
{
    struct key_value k = { key, "", 0 };

    if (size < 1)
        return 0;
    read_section(section, file, match_key, &k);
    snprintf(buffer, size, "%s", k.found ? k.value : (def != NULL ? def : ""));
    return strlen(buffer);
}
