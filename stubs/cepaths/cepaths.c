/*
 * Stands in for the Windows CE file system's path form where Mono's MONO_IOMAP does not reach: System.Drawing
 * (libgdiplus) opens image files with the C library's fopen, so a bitmap loaded from or saved to
 * "\SDMemory\ADP600\..." would name a file with backslashes in the working folder. Loaded with LD_PRELOAD, this
 * turns such a rooted backslashed path into "/SDMemory/ADP600/..." before fopen, as it does a rooted path that mixes
 * both forms (a folder name from Mono joined with the program's "\Bitmaps\page01.png"); every other call is unchanged.
 * Build: gcc -shared -fPIC -O2 -o stubs/cepaths/libcepaths.so stubs/cepaths/cepaths.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <string.h>

static const char *unix_path(const char *path, char *buf, size_t size)
{
	size_t i;

	if (!path || (path[0] != '\\' && !(path[0] == '/' && strchr(path, '\\'))) || strlen(path) >= size)
		return path;
	for (i = 0; path[i]; i++)
		buf[i] = path[i] == '\\' ? '/' : path[i];
	buf[i] = 0;
	return buf;
}

FILE *fopen(const char *path, const char *mode)
{
	static FILE *(*real)(const char *, const char *);
	char buf[4096];

	if (!real)
		real = (FILE *(*)(const char *, const char *))dlsym(RTLD_NEXT, "fopen");
	return real(unix_path(path, buf, sizeof buf), mode);
}

FILE *fopen64(const char *path, const char *mode)
{
	static FILE *(*real)(const char *, const char *);
	char buf[4096];

	if (!real)
		real = (FILE *(*)(const char *, const char *))dlsym(RTLD_NEXT, "fopen64");
	return real(unix_path(path, buf, sizeof buf), mode);
}
