/*
 * Stand-in for the maker's native CfTlsBox.dll (Windows), which is not available here.
 * Holds only the three cdecl functions that QuaroZo.Commons.CFStandardReport calls; Mono reaches
 * this libCfTlsBox.so through the dllmap in QuaroZo.Commons.dll.config.
 *
 * Folder: $CFTLSBOX_DIR, else $TMPDIR/CfTlsBox, else /tmp/CfTlsBox (made when first written).
 *   CFReport_YYYYMMDD.txt  report lines "time<TAB>level<TAB>module<TAB>message"
 *   CfTlsBox.ini           module=LEVEL lines (OFF, CRITICAL, ERROR, WARNING, INFO, DETAIL or 0..5)
 *   outbox/                where PushCFReportFiles moves the report files
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

static const char *LEVELS[] = { "OFF", "CRITICAL", "ERROR", "WARNING", "INFO", "DETAIL" };
#define DEFAULT_LEVEL 4

static void box_dir(char *buf, size_t size)
{
    const char *dir = getenv("CFTLSBOX_DIR");
    if (dir && *dir) {
        snprintf(buf, size, "%s", dir);
    } else {
        const char *tmp = getenv("TMPDIR");
        snprintf(buf, size, "%s/CfTlsBox", (tmp && *tmp) ? tmp : "/tmp");
    }
}

static char *trim(char *s)
{
    char *end;
    while (*s == ' ' || *s == '\t') s++;
    end = s + strlen(s);
    while (end > s && strchr(" \t\r\n", end[-1])) *--end = '\0';
    return s;
}

int _CfTlsBox_GetModuleLogLevel(const char *module)
{
    char path[4096], line[1024];
    int level = DEFAULT_LEVEL;
    FILE *f;

    box_dir(path, sizeof path);
    strncat(path, "/CfTlsBox.ini", sizeof path - strlen(path) - 1);
    if (!module || !(f = fopen(path, "r")))
        return level;
    while (fgets(line, sizeof line, f)) {
        char *eq = strchr(line, '='), *key, *value;
        int i;
        if (!eq || line[0] == ';' || line[0] == '#')
            continue;
        *eq = '\0';
        key = trim(line);
        value = trim(eq + 1);
        if (strcasecmp(key, module) != 0)
            continue;
        for (i = 0; i < 6; i++)
            if (strcasecmp(value, LEVELS[i]) == 0)
                break;
        level = i < 6 ? i : atoi(value);
        break;
    }
    fclose(f);
    return level;
}

void _CfTlsBox_WriteCFStandardReport(int level, const char *module, const char *msg)
{
    char path[4096], stamp[32];
    time_t now = time(NULL);
    struct tm tm;
    FILE *f;

    if (level <= 0 || level > _CfTlsBox_GetModuleLogLevel(module))
        return;
    localtime_r(&now, &tm);
    box_dir(path, sizeof path);
    mkdir(path, 0777);
    strftime(stamp, sizeof stamp, "/CFReport_%Y%m%d.txt", &tm);
    strncat(path, stamp, sizeof path - strlen(path) - 1);
    if (!(f = fopen(path, "a")))
        return;
    strftime(stamp, sizeof stamp, "%Y-%m-%d %H:%M:%S", &tm);
    fprintf(f, "%s\t%s\t%s\t%s\n", stamp, level <= 5 ? LEVELS[level] : "?",
            module ? module : "", msg ? msg : "");
    fclose(f);
}

/* A non-zero checkFlag leaves a report file in place when the outbox already holds one of that name. */
void _CfTlsBox_PushCFReportFiles(int checkFlag)
{
    char dir[4096], from[8192], to[8192];
    struct dirent *e;
    DIR *d;

    box_dir(dir, sizeof dir);
    if (!(d = opendir(dir)))
        return;
    snprintf(to, sizeof to, "%s/outbox", dir);
    mkdir(to, 0777);
    while ((e = readdir(d))) {
        size_t n = strlen(e->d_name);
        if (strncmp(e->d_name, "CFReport_", 9) != 0 || n < 4 || strcmp(e->d_name + n - 4, ".txt") != 0)
            continue;
        snprintf(from, sizeof from, "%s/%s", dir, e->d_name);
        snprintf(to, sizeof to, "%s/outbox/%s", dir, e->d_name);
        if (checkFlag && access(to, F_OK) == 0)
            continue;
        rename(from, to);
    }
    closedir(d);
}
