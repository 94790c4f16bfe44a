/*
 * Stand-in for the Windows Camera app, a host program, which explorer.exe starts.
 * Built by src/TestComms.vbproj as camera/WindowsCamera, a native program, so that its
 * process is named WindowsCamera (a Mono program's process is named after mono itself).
 * It takes a "photo": after a moment it copies the JPEG named by the CAMERA_PHOTO
 * environment variable into the camera roll folder (the program's camera_path setting,
 * else ~/Pictures/Camera Roll), then waits until it is closed.
 */
#include <glob.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

/* The program's camera_path setting, as Mono keeps it in its registry (the program's own key,
 * the one folder of VB settings that holds a camera_path). */
static void camera_path(char *dst, size_t n)
{
    char pattern[1024], buf[8192], *p = NULL, *q;
    size_t len, i;
    FILE *f;
    glob_t found;
    const char *home = getenv("HOME") ? getenv("HOME") : ".";
    snprintf(dst, n, "%s/Pictures/Camera Roll", home);
    snprintf(pattern, sizeof pattern, "%s/.mono/registry/CurrentUser/software/vb and vba program settings/*/main/values.xml", home);
    if (glob(pattern, 0, NULL, &found) != 0) return;
    for (i = 0; i < found.gl_pathc && p == NULL; i++) {
        if ((f = fopen(found.gl_pathv[i], "r")) == NULL) continue;
        len = fread(buf, 1, sizeof buf - 1, f);
        buf[len] = 0;
        fclose(f);
        p = strstr(buf, "name=\"camera_path\"");
    }
    globfree(&found);
    if (p == NULL || (p = strchr(p, '>')) == NULL || (q = strstr(p, "</value>")) == NULL || q == p + 1) return;
    snprintf(dst, n, "%.*s", (int)(q - p - 1), p + 1);
    for (p = dst; *p; p++)
        if (*p == '\\') *p = '/';
}

int main(void)
{
    char roll[1024], target[1200], stamp[32], data[65536];
    const char *photo = getenv("CAMERA_PHOTO");
    time_t now = time(NULL);
    FILE *in, *out;
    size_t n;
    camera_path(roll, sizeof roll);
    sleep(2);
    strftime(stamp, sizeof stamp, "%Y%m%d_%H_%M_%S", localtime(&now));
    snprintf(target, sizeof target, "%s/WIN_%s.jpg", roll, stamp);
    if (photo && (in = fopen(photo, "rb")) != NULL) {
        if ((out = fopen(target, "wb")) != NULL) {
            while ((n = fread(data, 1, sizeof data, in)) > 0) fwrite(data, 1, n, out);
            fclose(out);
        }
        fclose(in);
    }
    for (;;) pause();
}
