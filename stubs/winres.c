/*
 * Stands in for the Windows DLL functions that MiroTo's "Extract icons" (アイコンの抽出) calls
 * through the Declares in src/MainForm.vb: kernel32 LoadLibraryExA (as a data file), FreeLibrary,
 * EnumResourceNamesA, FindResourceA, LoadResource, LockResource, SizeofResource, RtlMoveMemory,
 * lstrlenA and oleaut32 SysAllocStringByteLen. It reads the resource tree of a PE file itself.
 * Mono's dllmap (src/App.config) points those DLL names at this library (libwinres.so).
 *
 * The Declares pass module handles, resource handles and resource pointers as 32-bit Integer, so
 * the file is copied into memory below 2 GB (lowmap: mmap at a low hint address with
 * MAP_FIXED_NOREPLACE, on x86-64 and Arm alike) and every handle is an address there.
 */
#define _GNU_SOURCE
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/mman.h>

#define MAGIC 0x53455257u /* "WRES" */
#define HDR 4096          /* the file's bytes start one page after the module header */

typedef struct {
	uint32_t magic;
	uint32_t size;   /* file size */
	size_t maplen;
	uint32_t rsrc;   /* file offset of the resource root, 0 if none */
	uint32_t nsec;   /* section count */
	uint32_t sec;    /* file offset of the section table */
} module_t;

typedef int (*enumresnameproc)(void *, void *, void *, void *);

static void *ptr(int h) { return (void *)(uintptr_t)(uint32_t)h; }
static int hnd(const void *p) { return (int)(uint32_t)(uintptr_t)p; }

/* anonymous memory below 2 GB: tries hint addresses from 1 MB up, 1 MB apart, until one is free */
static void *lowmap(size_t len)
{
	for (uintptr_t at = 0x100000; at < 0x80000000u && len <= 0x80000000u - at; at += 0x100000) {
		void *p = mmap((void *)at, len, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_FIXED_NOREPLACE, -1, 0);
		if (p == (void *)at) return p;
		if (p != MAP_FAILED) munmap(p, len); /* a kernel without MAP_FIXED_NOREPLACE took it as a plain hint */
	}
	return MAP_FAILED;
}

static uint32_t rd16(const uint8_t *b, uint32_t o) { return b[o] | b[o + 1] << 8; }
static uint32_t rd32(const uint8_t *b, uint32_t o) { return rd16(b, o) | rd16(b, o + 2) << 16; }

static module_t *mod(int h)
{
	module_t *m = ptr(h);
	return (m && m->magic == MAGIC) ? m : NULL;
}

static const uint8_t *fbase(module_t *m) { return (const uint8_t *)m + HDR; }

static int in(module_t *m, uint32_t off, uint32_t len) { return off <= m->size && len <= m->size - off; }

/* RVA -> file offset through the section table; 0 if no section holds it */
static uint32_t rva2off(module_t *m, uint32_t rva, uint32_t len)
{
	const uint8_t *b = fbase(m);
	for (uint32_t i = 0; i < m->nsec; i++) {
		uint32_t s = m->sec + i * 40, vs = rd32(b, s + 8), va = rd32(b, s + 12),
			 raw = rd32(b, s + 16), pos = rd32(b, s + 20);
		if (vs < raw) vs = raw;
		if (rva >= va && rva - va < vs && rva - va + (uint64_t)len <= raw)
			return in(m, pos + (rva - va), len) ? pos + (rva - va) : 0;
	}
	return 0;
}

/* bytes needed for name_utf8 of the resource-directory name at off */
static size_t name_room(module_t *m, uint32_t off) { return rd16(fbase(m), off) * 3 + 1; }

/* writes a resource-directory name (UInt16 length + UTF-16) as a 0-terminated UTF-8 string */
static void name_utf8(module_t *m, uint32_t off, char *out)
{
	const uint8_t *b = fbase(m);
	uint32_t n = rd16(b, off);
	size_t k = 0;
	if (!in(m, off + 2, n * 2)) n = 0;
	for (uint32_t i = 0; i < n; i++) {
		uint32_t c = rd16(b, off + 2 + i * 2);
		if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) {
			uint32_t d = rd16(b, off + 4 + i * 2);
			if (d >= 0xDC00 && d < 0xE000) { c = 0x10000 + ((c - 0xD800) << 10) + (d - 0xDC00); i++; }
		}
		if (c < 0x80) out[k++] = c;
		else if (c < 0x800) { out[k++] = 0xC0 | c >> 6; out[k++] = 0x80 | (c & 63); }
		else if (c < 0x10000) { out[k++] = 0xE0 | c >> 12; out[k++] = 0x80 | (c >> 6 & 63); out[k++] = 0x80 | (c & 63); }
		else { out[k++] = 0xF0 | c >> 18; out[k++] = 0x80 | (c >> 12 & 63); out[k++] = 0x80 | (c >> 6 & 63); out[k++] = 0x80 | (c & 63); }
	}
	out[k] = 0;
}

/*
 * Finds the entry of directory dir (file offset) matching id, or the name s when s is not NULL
 * ("#123" counts as ID 123; names compare case-insensitively, as Windows upper-cases them).
 * Returns the entry's OffsetToData, or -1.
 */
static int64_t lookup(module_t *m, uint32_t dir, uint32_t id, const char *s)
{
	const uint8_t *b = fbase(m);
	if (s && s[0] == '#') { id = (uint32_t)strtoul(s + 1, NULL, 10); s = NULL; }
	if (!in(m, dir, 16)) return -1;
	uint32_t n = rd16(b, dir + 12) + rd16(b, dir + 14);
	for (uint32_t i = 0; i < n && in(m, dir + 16 + i * 8, 8); i++) {
		uint32_t e = dir + 16 + i * 8, name = rd32(b, e);
		if (s && (name & 0x80000000u)) {
			uint32_t off = m->rsrc + (name & 0x7FFFFFFFu);
			char *buf;
			int same;
			if (!in(m, off, 2) || !(buf = malloc(name_room(m, off)))) continue;
			name_utf8(m, off, buf);
			same = strcasecmp(buf, s) == 0;
			free(buf);
			if (same) return rd32(b, e + 4);
		} else if (!s && !(name & 0x80000000u) && name == id) {
			return rd32(b, e + 4);
		}
	}
	return -1;
}

int LoadLibraryExA(const char *path, int hFile, int flags)
{
	(void)hFile; (void)flags;
	FILE *f = path ? fopen(path, "rb") : NULL;
	if (!f) return 0;
	fseek(f, 0, SEEK_END);
	long size = ftell(f);
	if (size < 64 || size > 0x40000000L) { fclose(f); return 0; }
	size_t maplen = HDR + (size_t)size;
	module_t *m = lowmap(maplen);
	if (m == MAP_FAILED) { fclose(f); return 0; }
	rewind(f);
	size_t got = fread((uint8_t *)m + HDR, 1, (size_t)size, f);
	fclose(f);
	m->magic = MAGIC; m->size = (uint32_t)size; m->maplen = maplen;
	const uint8_t *b = fbase(m);
	uint32_t pe = got == (size_t)size && b[0] == 'M' && b[1] == 'Z' ? rd32(b, 0x3C) : 0;
	if (!pe || !in(m, pe, 24) || memcmp(b + pe, "PE\0\0", 4) != 0) { munmap(m, maplen); return 0; }
	uint32_t coff = pe + 4, opt = coff + 20, optsize = rd16(b, coff + 16);
	m->nsec = rd16(b, coff + 2);
	m->sec = opt + optsize;
	if (!in(m, opt, 2) || !in(m, m->sec, m->nsec * 40)) { munmap(m, maplen); return 0; }
	uint32_t magic = rd16(b, opt), dd = magic == 0x10B ? 96 : magic == 0x20B ? 112 : 0;
	if (!dd) { munmap(m, maplen); return 0; }
	/* data directory #2 is the resource table; a file without one still loads */
	if (dd + 3 * 8 <= optsize && rd32(b, opt + dd - 4) > 2) {
		uint32_t rva = rd32(b, opt + dd + 16);
		m->rsrc = rva ? rva2off(m, rva, 16) : 0;
	}
	return hnd(m);
}

int FreeLibrary(int hLibModule)
{
	module_t *m = mod(hLibModule);
	if (!m) return 0;
	m->magic = 0;
	munmap(m, m->maplen);
	return 1;
}

/* the name directory of a type, given as an ID (< 0x10000) or a string; -1 if none */
static int64_t typedir(module_t *m, uintptr_t type)
{
	int64_t t;
	if (!m->rsrc) return -1;
	t = type < 0x10000 ? lookup(m, m->rsrc, (uint32_t)type, NULL) : lookup(m, m->rsrc, 0, (const char *)type);
	return (t >= 0 && (t & 0x80000000u)) ? m->rsrc + (t & 0x7FFFFFFF) : -1;
}

int EnumResourceNamesA(void *hModule, void *lpszType, enumresnameproc lpEnumFunc, void *lParam)
{
	module_t *m = mod(hnd(hModule));
	int64_t dir = m ? typedir(m, (uintptr_t)lpszType) : -1;
	if (dir < 0 || !in(m, dir, 16) || !lpEnumFunc) return 0;
	const uint8_t *b = fbase(m);
	uint32_t n = rd16(b, dir + 12) + rd16(b, dir + 14);
	if (n == 0) return 0;
	for (uint32_t i = 0; i < n && in(m, dir + 16 + i * 8, 8); i++) {
		uint32_t name = rd32(b, dir + 16 + i * 8);
		int go;
		if (name & 0x80000000u) {
			/* a named resource: hand over an ANSI (UTF-8) string in low memory */
			uint32_t off = m->rsrc + (name & 0x7FFFFFFFu);
			size_t len;
			if (!in(m, off, 2)) continue;
			len = name_room(m, off);
			char *s = lowmap(len);
			if (s == MAP_FAILED) return 0;
			name_utf8(m, off, s);
			go = lpEnumFunc(hModule, lpszType, s, lParam);
			munmap(s, len);
		} else {
			go = lpEnumFunc(hModule, lpszType, (void *)(uintptr_t)name, lParam);
		}
		if (!go) return 0;
	}
	return 1;
}

/* returns the IMAGE_RESOURCE_DATA_ENTRY of the first language as the resource handle */
int FindResourceA(int hModule, const char *lpName, int lpType)
{
	module_t *m = mod(hModule);
	int64_t dir = m ? typedir(m, (uint32_t)lpType) : -1, e;
	if (dir < 0 || !lpName) return 0;
	e = lookup(m, dir, 0, lpName);
	if (e < 0 || !(e & 0x80000000u)) return 0;
	dir = m->rsrc + (e & 0x7FFFFFFF);
	const uint8_t *b = fbase(m);
	if (!in(m, dir, 24) || rd16(b, dir + 12) + rd16(b, dir + 14) == 0) return 0;
	e = rd32(b, dir + 20);
	if (e & 0x80000000u) return 0;
	if (!in(m, m->rsrc + e, 16)) return 0;
	return hnd(b + m->rsrc + e);
}

int SizeofResource(int hInstance, int hResInfo)
{
	(void)hInstance;
	return hResInfo ? (int)rd32(ptr(hResInfo), 4) : 0;
}

/* the resource bytes' address in the copied file */
int LoadResource(int hModule, int hResInfo)
{
	module_t *m = mod(hModule);
	if (!m || !hResInfo) return 0;
	const uint8_t *d = ptr(hResInfo);
	uint32_t off = rva2off(m, rd32(d, 0), rd32(d, 4));
	return off ? hnd(fbase(m) + off) : 0;
}

int LockResource(int hResData) { return hResData; }

void RtlMoveMemory(void *pDest, const void *pSrc, int iSize)
{
	if (iSize > 0) memmove(pDest, pSrc, (size_t)iSize);
}

int lstrlenA(int Pointer) { return Pointer ? (int)strlen(ptr(Pointer)) : 0; }

/* Mono reads the returned char* as a String and frees it with free() */
char *SysAllocStringByteLen(int Pointer, int Length)
{
	char *s = malloc((size_t)Length + 1);
	if (!s) return NULL;
	if (Pointer) memcpy(s, ptr(Pointer), (size_t)Length);
	else memset(s, 0, (size_t)Length);
	s[Length] = 0;
	return s;
}
