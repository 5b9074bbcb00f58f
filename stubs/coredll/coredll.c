/*
 * Stand-in for the Windows CE core library (coredll.dll), part of the device and not to be had
 * here. Mono loads it as libcoredll.so from the program's folder. It holds only the calls the
 * programs make:
 *   SipShowIM     does nothing: there is no input panel on the desktop;
 *   SipStatus     answers that there is no input panel;
 *   CreateProcess starts the named .exe with mono, its arguments taken from the quoted command
 *                 line, when that file exists, and returns nonzero; else it returns 0;
 *   CloseHandle   has nothing to release, as CreateProcess hands back no handle here.
 * Every request is written on stderr, so a run shows what the program asked the device to do.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <unistd.h>

int SipShowIM(int flags)
{
	fprintf(stderr, "coredll: SipShowIM(%d)\n", flags);
	return 1;
}

int SipStatus(void)
{
	return 0; /* SIP_STATUS_UNAVAILABLE */
}

/* Splits a command line into arguments: a quoted part is one argument, else spaces divide. */
static int split(char *line, char **argv, int max)
{
	int n = 0;
	while (*line && n < max) {
		while (isspace((unsigned char)*line)) line++;
		if (!*line) break;
		if (*line == '"') {
			argv[n++] = ++line;
			while (*line && *line != '"') line++;
		} else {
			argv[n++] = line;
			while (*line && !isspace((unsigned char)*line)) line++;
		}
		if (*line) *line++ = '\0';
	}
	return n;
}

int CreateProcess(const char *image, const char *cmdline, void *processAttributes,
	void *threadAttributes, int inheritHandles, int creationFlags, void *environment,
	void *currentDir, void *startupInfo, void *processInfo)
{
	char path[4096], line[8192], *argv[66];
	struct stat st;
	size_t len;
	int argc;
	pid_t pid;

	fprintf(stderr, "coredll: CreateProcess(\"%s\", \"%s\")\n", image ? image : "", cmdline ? cmdline : "");
	if (!image) return 0;
	snprintf(path, sizeof path, "%s", image);
	for (char *p = path; *p; p++) if (*p == '\\') *p = '/';
	len = strlen(path);
	if (len < 4 || strcasecmp(path + len - 4, ".exe") != 0 || stat(path, &st) != 0) {
		fprintf(stderr, "coredll: %s is not here, nothing started\n", path);
		return 0;
	}
	snprintf(line, sizeof line, "%s", cmdline ? cmdline : "");
	argv[0] = "mono";
	argv[1] = path;
	argc = 2 + split(line, argv + 2, 63);
	argv[argc] = NULL;

	pid = fork();
	if (pid < 0) return 0;
	if (pid == 0) {
		/* The grandchild runs the program, so no zombie is left behind. */
		if (fork() == 0) {
			execvp("mono", argv);
			_exit(127);
		}
		_exit(0);
	}
	waitpid(pid, NULL, 0);
	return 1;
}

int CloseHandle(int handle)
{
	return 1;
}
