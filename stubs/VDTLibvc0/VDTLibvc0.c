/* Stand-in for the host's native data-sheet library VDTLibvc0.dll: reads and writes the stand-ins' VDT text format (stubs/VDT.md). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <iconv.h>

typedef struct {
	int type;		/* 1 string, 2 int, 3 dbl */
	double *num;		/* int/dbl values, or the string's index into hash */
	char **hash;		/* distinct strings in order of first appearance */
	int nhash, hcap;
	char *attr; int attrlen;	/* the string table, comma-separated, cp932 */
} Column;

typedef struct {
	int nc, nr;
	Column *cols;
	char *title; int titlelen;	/* the titles, comma-separated, cp932 */
} Sheet;

typedef struct {
	char *colname;
	int n;
	char **vals;
} Str1;

/* UTF-8 to cp932 (Windows' ANSI page, as the callers decode); an unmappable character becomes '?' */
static char *to_cp932(const char *s, int *outlen)
{
	size_t inl = strlen(s), outl = inl + 1;
	char *out = malloc(outl), *op = out, *ip = (char *)s;
	iconv_t cd = iconv_open("CP932", "UTF-8");
	while (inl > 0 && iconv(cd, &ip, &inl, &op, &outl) == (size_t)-1) {
		*op++ = '?'; outl--;
		do { ip++; inl--; } while (inl > 0 && ((unsigned char)*ip & 0xC0) == 0x80);
	}
	iconv_close(cd);
	*outlen = (int)(op - out);
	return out;
}

/* the index of s among the column's distinct strings, added if new */
static int hash_index(Column *c, const char *s)
{
	int k;
	for (k = 0; k < c->nhash; k++)
		if (strcmp(c->hash[k], s) == 0) return k;
	if (c->nhash == c->hcap) {
		c->hcap = c->hcap ? c->hcap * 2 : 16;
		c->hash = realloc(c->hash, c->hcap * sizeof(char *));
	}
	c->hash[c->nhash] = strdup(s);
	return c->nhash++;
}

/* splits line at commas in place; returns the number of fields */
static int split(char *line, char **f, int max)
{
	int n = 0;
	f[n++] = line;
	for (; *line; line++)
		if (*line == ',') { *line = '\0'; if (n < max) f[n++] = line + 1; }
	return n;
}

static void sheet_free(Sheet *s)
{
	int c, k;
	for (c = 0; c < s->nc; c++) {
		Column *col = &s->cols[c];
		for (k = 0; k < col->nhash; k++) free(col->hash[k]);
		free(col->hash); free(col->num); free(col->attr);
	}
	free(s->cols); free(s->title);
	memset(s, 0, sizeof(Sheet));
}

int DataSheet_new(int msize, Sheet **p)
{
	*p = calloc(1, sizeof(Sheet));
	return *p ? 0 : 1;
}

int DataSheet_reset(Sheet *p)
{
	if (!p) return 1;
	sheet_free(p);
	free(p);
	return 0;
}

int DataSheet_read_binary(Sheet *p, const char *fname)
{
	FILE *fp = fopen(fname, "rb");
	char *text, *end, *line, *next, **f;
	long size;
	int c, k, rcap = 0, len;
	if (!p || !fp) { if (fp) fclose(fp); return 1; }
	sheet_free(p);
	fseek(fp, 0, SEEK_END); size = ftell(fp); fseek(fp, 0, SEEK_SET);
	text = malloc(size + 1);
	size = (long)fread(text, 1, size, fp);
	text[size] = '\0';
	end = text + size;
	fclose(fp);
	for (k = 0, line = text; line && k < 3; k++) {
		next = strchr(line, '\n');
		if (next) *next++ = '\0';
		len = (int)strlen(line);
		if (len > 0 && line[len - 1] == '\r') line[len - 1] = '\0';
		if (k == 0 && strcmp(line, "VDTSTUB") != 0) break;
		if (k == 1) {
			p->title = to_cp932(line, &p->titlelen);
			for (p->nc = 1, c = 0; line[c]; c++) if (line[c] == ',') p->nc++;
			p->cols = calloc(p->nc, sizeof(Column));
		}
		if (k == 2) {
			f = malloc(p->nc * sizeof(char *));
			len = split(line, f, p->nc);
			for (c = 0; c < p->nc; c++) p->cols[c].type = c < len ? atoi(f[c]) : 1;
			free(f);
		}
		line = next;
	}
	if (k < 3) { free(text); sheet_free(p); return 2; }
	f = malloc(p->nc * sizeof(char *));
	for (; line && line < end; line = next) {
		next = strchr(line, '\n');
		if (next) *next++ = '\0';
		len = (int)strlen(line);
		if (len > 0 && line[len - 1] == '\r') line[len - 1] = '\0';
		if (p->nr == rcap) {
			rcap = rcap ? rcap * 2 : 1024;
			for (c = 0; c < p->nc; c++) p->cols[c].num = realloc(p->cols[c].num, rcap * sizeof(double));
		}
		len = split(line, f, p->nc);
		for (c = 0; c < p->nc; c++) {
			const char *v = c < len ? f[c] : "";
			Column *col = &p->cols[c];
			col->num[p->nr] = col->type == 1 ? hash_index(col, v) : (col->type == 2 ? (double)atoi(v) : strtod(v, NULL));
		}
		p->nr++;
	}
	free(f);
	free(text);
	for (c = 0; c < p->nc; c++) {
		Column *col = &p->cols[c];
		size_t total = 1;
		char *joined;
		if (col->type != 1) continue;
		for (k = 0; k < col->nhash; k++) total += strlen(col->hash[k]) + 1;
		joined = malloc(total);
		joined[0] = '\0';
		for (k = 0, len = 0; k < col->nhash; k++)
			len += sprintf(joined + len, k ? ",%s" : "%s", col->hash[k]);
		col->attr = to_cp932(joined, &col->attrlen);
		free(joined);
	}
	return 0;
}

int DataSheet_num_rows(Sheet *p, int *l) { *l = p ? p->nr : 0; return 0; }

int DataSheet_num_cols(Sheet *p, int *l) { *l = p ? p->nc : 0; return 0; }

static int copy_out(const char *src, int srclen, char *buf, int size, int *outlen)
{
	*outlen = src ? (srclen < size ? srclen : size) : 0;
	if (*outlen > 0) memcpy(buf, src, *outlen);
	return src ? 0 : 1;
}

int DataSheet_get_line_title(Sheet *p, char *buf, int size, int *outlen)
{
	return copy_out(p->title, p->titlelen, buf, size, outlen);
}

static Column *column(Sheet *p, int c) { return p && c >= 0 && c < p->nc ? &p->cols[c] : NULL; }

int DataSheet_get_column_type(Sheet *p, int c, int *t)
{
	Column *col = column(p, c);
	*t = col ? col->type : 0;
	return col ? 0 : 1;
}

int DataSheet_get_hash_size(Sheet *p, int c, int *hsiz)
{
	Column *col = column(p, c);
	*hsiz = col ? col->nhash : 0;
	return col ? 0 : 1;
}

int DataSheet_get_hash_buf_size(Sheet *p, int c, int *hsiz)
{
	Column *col = column(p, c);
	*hsiz = col ? col->attrlen : 0;
	return col ? 0 : 1;
}

int DataSheet_get_line_attr(Sheet *p, int c, char *buf, int size, int *outlen)
{
	Column *col = column(p, c);
	return copy_out(col ? col->attr : NULL, col ? col->attrlen : 0, buf, size, outlen);
}

/* rows from .. to-1 */
int DataSheet_get_num_array(Sheet *p, int c, int from, int to, int *result)
{
	Column *col = column(p, c);
	int r;
	if (!col) return 1;
	for (r = from; r < to && r < p->nr; r++) result[r - from] = (int)col->num[r];
	return 0;
}

int DataSheet_get_dbl_array(Sheet *p, int c, int from, int to, double *result)
{
	Column *col = column(p, c);
	int r;
	if (!col) return 1;
	for (r = from; r < to && r < p->nr; r++) result[r - from] = col->num[r];
	return 0;
}

static FILE *open_vdt(const char *fname, const char *colname, int type)
{
	FILE *fp = fopen(fname, "wb");
	if (fp) fprintf(fp, "VDTSTUB\n%s\n%d\n", colname, type);
	return fp;
}

/* one int column holding from .. to */
int DtSheet_make_index(const char *fname, const char *colname, int from, int to)
{
	FILE *fp = open_vdt(fname, colname, 2);
	int v;
	if (!fp) return 1;
	for (v = from; v <= to; v++) fprintf(fp, "%d\n", v);
	return fclose(fp) ? 1 : 0;
}

int DtSheet_make_int1(const char *fname, const char *colname, const int *int1, int n)
{
	FILE *fp = open_vdt(fname, colname, 2);
	int r;
	if (!fp) return 1;
	for (r = 0; r < n; r++) fprintf(fp, "%d\n", int1[r]);
	return fclose(fp) ? 1 : 0;
}

int DtSheet_make_dbl1(const char *fname, const char *colname, const double *dbl1, int n)
{
	FILE *fp = open_vdt(fname, colname, 3);
	int r;
	if (!fp) return 1;
	for (r = 0; r < n; r++) {
		char v[32];
		snprintf(v, sizeof v, "%.15g", dbl1[r]);
		if (strtod(v, NULL) != dbl1[r]) snprintf(v, sizeof v, "%.17g", dbl1[r]);
		fprintf(fp, "%s\n", v);
	}
	return fclose(fp) ? 1 : 0;
}

int DtSheet_init_str1(const char *colname, int n, Str1 **p)
{
	*p = calloc(1, sizeof(Str1));
	(*p)->colname = strdup(colname);
	(*p)->n = n;
	(*p)->vals = calloc(n, sizeof(char *));
	return 0;
}

int DtSheet_set_str1(Str1 *p, int rowi, const char *str)
{
	if (!p || rowi < 0 || rowi >= p->n) return 1;
	free(p->vals[rowi]);
	p->vals[rowi] = strdup(str);
	return 0;
}

/* writes the column and frees it */
int DtSheet_write_str1(Str1 *p, const char *fname)
{
	FILE *fp = open_vdt(fname, p->colname, 1);
	int r, err = fp ? 0 : 1;
	for (r = 0; r < p->n; r++) {
		if (fp) fprintf(fp, "%s\n", p->vals[r] ? p->vals[r] : "");
		free(p->vals[r]);
	}
	if (fp && fclose(fp)) err = 1;
	free(p->vals); free(p->colname); free(p);
	return err;
}
