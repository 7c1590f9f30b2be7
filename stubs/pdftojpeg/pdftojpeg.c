/* A stand-in for the converter's native library pdftojpeg, which is a Windows DLL that can't be
 * had here. It is built into libpdftojpeg.so, where Mono finds it for "pdftojpeg" and
 * "pdftojpeg.dll", and exports the ten functions that 001_example and 005_vbnet declare. It does
 * the work through Debian's libraries: poppler-glib opens, measures, renders and reads the PDF,
 * cairo draws the watermark, libjpeg writes JPEG and openjpeg writes JPEG 2000 (lossless).
 * Rotation is taken in steps of 90 degrees; bitcount, grayscale, other (MSetParam) and mode
 * (MExtractText) are accepted and not used. */
#include <stdio.h>
#include <string.h>
#include <math.h>
#include <poppler.h>
#include <cairo.h>
#include <jpeglib.h>
#include <openjpeg.h>

#define MAXDOCS 64

typedef struct {
    PopplerDocument *doc;
    char *name, *outpath;
    int imagetype, mode, quality, rotate, width, height, xdpi, ydpi;
    char *wtext, *wfont;
    int wsize, wcolor, wbold, witalic, wunderline, wpos, wxoff, wyoff;
} Doc;

static Doc docs[MAXDOCS];

/* Paths arrive in Windows form: a backslash is a separator. */
static char *unix_path(const char *path)
{
    char *p = g_strdup(path ? path : ""), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

/* NULL on failure, with *err -2 when a password is needed and -1 otherwise. */
static PopplerDocument *open_pdf(const char *filename, const char *password, int *err)
{
    char *path = unix_path(filename), *abs = g_canonicalize_filename(path, NULL);
    char *uri = g_filename_to_uri(abs, NULL, NULL);
    GError *error = NULL;
    PopplerDocument *doc = uri ? poppler_document_new_from_file(uri, password, &error) : NULL;
    *err = g_error_matches(error, POPPLER_ERROR, POPPLER_ERROR_ENCRYPTED) ? -2 : -1;
    g_clear_error(&error);
    g_free(uri);
    g_free(abs);
    g_free(path);
    return doc;
}

static Doc *get(int id)
{
    return id >= 1 && id <= MAXDOCS && docs[id - 1].doc ? &docs[id - 1] : NULL;
}

static PopplerPage *page_of(Doc *d, int pageno)
{
    return d ? poppler_document_get_page(d->doc, pageno - 1) : NULL;
}

int MLoad(const char *filename, const char *password)
{
    int i, err;
    char *path, *dot;
    PopplerDocument *doc;
    for (i = 0; i < MAXDOCS && docs[i].doc; i++)
        ;
    if (i == MAXDOCS)
        return -1;
    if (!(doc = open_pdf(filename, password, &err)))
        return err;
    path = unix_path(filename);
    docs[i].doc = doc;
    docs[i].name = g_path_get_basename(path);
    if ((dot = strrchr(docs[i].name, '.')))
        *dot = 0;
    docs[i].outpath = g_path_get_dirname(path);
    docs[i].imagetype = 1;
    docs[i].quality = 75;
    docs[i].xdpi = docs[i].ydpi = 72;
    g_free(path);
    return i + 1;
}

int MFree(int id)
{
    Doc *d = get(id);
    if (!d)
        return -1;
    g_object_unref(d->doc);
    g_free(d->name);
    g_free(d->outpath);
    g_free(d->wtext);
    g_free(d->wfont);
    memset(d, 0, sizeof *d);
    return 0;
}

int MGetCount(int id)
{
    Doc *d = get(id);
    return d ? poppler_document_get_n_pages(d->doc) : -1;
}

/* The page's size in pixels at the dpi set by MSetParam. */
static int page_size(int id, int pageno, int vertical)
{
    Doc *d = get(id);
    PopplerPage *page = page_of(d, pageno);
    double w, h;
    if (!page)
        return -1;
    poppler_page_get_size(page, &w, &h);
    g_object_unref(page);
    return vertical ? (int)lround(h * d->ydpi / 72) : (int)lround(w * d->xdpi / 72);
}

int MGetWidth(int id, int pageno) { return page_size(id, pageno, 0); }

int MGetHeight(int id, int pageno) { return page_size(id, pageno, 1); }

int MSetParam(int id, const char *outpath, int imagetype, int bitcount, int mode, int quality, int grayscale,
              int other, int rotate, int width, int height, int xdpi, int ydpi)
{
    Doc *d = get(id);
    if (!d || imagetype < 1 || imagetype > 3 || xdpi <= 0 || ydpi <= 0)
        return -1;
    g_free(d->outpath);
    d->outpath = unix_path(outpath);
    d->imagetype = imagetype;
    d->mode = mode;
    d->quality = quality;
    d->rotate = rotate;
    d->width = width;
    d->height = height;
    d->xdpi = xdpi;
    d->ydpi = ydpi;
    return 0;
}

/* fontcolor is 0x00BBGGRR; position 1 to 9 picks a cell of a 3 x 3 grid in reading order (1 top
 * left, 5 centre, 9 bottom right), any other the top left; xoff and yoff move it in pixels. */
int MSetWatermark(int id, const char *text, const char *fontname, int fontsize, int fontcolor, int isbold,
                  int isitalic, int isunderline, int position, int xoff, int yoff)
{
    Doc *d = get(id);
    if (!d)
        return -1;
    g_free(d->wtext);
    g_free(d->wfont);
    d->wtext = g_strdup(text);
    d->wfont = g_strdup(fontname);
    d->wsize = fontsize;
    d->wcolor = fontcolor;
    d->wbold = isbold;
    d->witalic = isitalic;
    d->wunderline = isunderline;
    d->wpos = position >= 1 && position <= 9 ? position : 1;
    d->wxoff = xoff;
    d->wyoff = yoff;
    return 0;
}

static void watermark(Doc *d, cairo_t *cr, int w, int h)
{
    cairo_text_extents_t ext;
    double size = d->wsize * d->ydpi / 72.0, x, y;
    cairo_select_font_face(cr, d->wfont ? d->wfont : "", d->witalic ? CAIRO_FONT_SLANT_ITALIC : CAIRO_FONT_SLANT_NORMAL,
                           d->wbold ? CAIRO_FONT_WEIGHT_BOLD : CAIRO_FONT_WEIGHT_NORMAL);
    cairo_set_font_size(cr, size);
    cairo_set_source_rgb(cr, (d->wcolor & 0xFF) / 255.0, (d->wcolor >> 8 & 0xFF) / 255.0,
                         (d->wcolor >> 16 & 0xFF) / 255.0);
    cairo_text_extents(cr, d->wtext, &ext);
    x = (d->wpos - 1) % 3 * (w - ext.x_advance) / 2 + d->wxoff;
    y = size + (d->wpos - 1) / 3 * (h - 1.5 * size) / 2 + d->wyoff;
    cairo_move_to(cr, x, y);
    cairo_show_text(cr, d->wtext);
    if (d->wunderline) {
        cairo_rectangle(cr, x, y + size / 8, ext.x_advance, fmax(1, size / 14));
        cairo_fill(cr);
    }
}

/* Renders the page turned by the rotation, at the dpi or scaled to width x height when both are set. */
static cairo_surface_t *render(Doc *d, PopplerPage *page)
{
    int r = (d->rotate % 360 + 360) % 360 / 90 * 90, w, h;
    double pw, ph, rw, rh;
    cairo_surface_t *s;
    cairo_t *cr;
    poppler_page_get_size(page, &pw, &ph);
    rw = r % 180 ? ph : pw;
    rh = r % 180 ? pw : ph;
    w = d->width > 0 && d->height > 0 ? d->width : (int)lround(rw * d->xdpi / 72);
    h = d->width > 0 && d->height > 0 ? d->height : (int)lround(rh * d->ydpi / 72);
    s = cairo_image_surface_create(CAIRO_FORMAT_RGB24, w, h);
    cr = cairo_create(s);
    cairo_set_source_rgb(cr, 1, 1, 1);
    cairo_paint(cr);
    cairo_save(cr);
    cairo_scale(cr, w / rw, h / rh);
    cairo_translate(cr, rw / 2, rh / 2);
    cairo_rotate(cr, r * G_PI / 180);
    cairo_translate(cr, -pw / 2, -ph / 2);
    poppler_page_render(page, cr);
    cairo_restore(cr);
    if (d->wtext)
        watermark(d, cr, w, h);
    cairo_destroy(cr);
    cairo_surface_flush(s);
    return s;
}

/* The pixel at x, y of an RGB24 surface as 0x00RRGGBB. */
static guint32 pixel(cairo_surface_t *s, int x, int y)
{
    return ((guint32 *)(cairo_image_surface_get_data(s) + y * cairo_image_surface_get_stride(s)))[x];
}

static int write_jpeg(Doc *d, cairo_surface_t *s, const char *file)
{
    struct jpeg_compress_struct c;
    struct jpeg_error_mgr e;
    int w = cairo_image_surface_get_width(s), h = cairo_image_surface_get_height(s), x, y;
    JSAMPLE *row;
    FILE *f = fopen(file, "wb");
    if (!f)
        return -1;
    row = g_malloc(w * 3);
    c.err = jpeg_std_error(&e);
    jpeg_create_compress(&c);
    jpeg_stdio_dest(&c, f);
    c.image_width = w;
    c.image_height = h;
    c.input_components = 3;
    c.in_color_space = JCS_RGB;
    jpeg_set_defaults(&c);
    jpeg_set_quality(&c, d->quality, TRUE);
    c.density_unit = 1;
    c.X_density = d->xdpi;
    c.Y_density = d->ydpi;
    if (d->mode == 1) /* JPEG_PROGRESSIVE */
        jpeg_simple_progression(&c);
    c.optimize_coding = d->mode == 3; /* JPEG_OPT_BASELINE */
    jpeg_start_compress(&c, TRUE);
    for (y = 0; y < h; y++) {
        for (x = 0; x < w; x++) {
            guint32 p = pixel(s, x, y);
            row[3 * x] = p >> 16 & 0xFF;
            row[3 * x + 1] = p >> 8 & 0xFF;
            row[3 * x + 2] = p & 0xFF;
        }
        jpeg_write_scanlines(&c, &row, 1);
    }
    jpeg_finish_compress(&c);
    jpeg_destroy_compress(&c);
    g_free(row);
    return fclose(f) ? -1 : 0;
}

static int write_jpeg2000(Doc *d, cairo_surface_t *s, const char *file)
{
    int w = cairo_image_surface_get_width(s), h = cairo_image_surface_get_height(s), x, y, i, ok;
    opj_image_cmptparm_t cmpt[3];
    opj_cparameters_t params;
    opj_image_t *image;
    opj_codec_t *codec;
    opj_stream_t *stream = NULL;
    memset(cmpt, 0, sizeof cmpt);
    for (i = 0; i < 3; i++) {
        cmpt[i].dx = cmpt[i].dy = 1;
        cmpt[i].w = w;
        cmpt[i].h = h;
        cmpt[i].prec = 8;
    }
    image = opj_image_create(3, cmpt, OPJ_CLRSPC_SRGB);
    image->x1 = w;
    image->y1 = h;
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++)
            for (i = 0; i < 3; i++)
                image->comps[i].data[y * w + x] = pixel(s, x, y) >> (16 - 8 * i) & 0xFF;
    opj_set_default_encoder_parameters(&params);
    codec = opj_create_compress(d->imagetype == 3 ? OPJ_CODEC_J2K : OPJ_CODEC_JP2);
    ok = opj_setup_encoder(codec, &params, image) && (stream = opj_stream_create_default_file_stream(file, OPJ_FALSE)) &&
         opj_start_compress(codec, image, stream) && opj_encode(codec, stream) && opj_end_compress(codec, stream);
    if (stream)
        opj_stream_destroy(stream);
    opj_destroy_codec(codec);
    opj_image_destroy(image);
    return ok ? 0 : -1;
}

/* Writes the page to outpath + name + the type's extension, creating the folder. */
static int encode(Doc *d, int pageno, const char *name)
{
    static const char *ext[] = {".jpg", ".jp2", ".jpc"};
    PopplerPage *page = page_of(d, pageno);
    cairo_surface_t *s;
    char *file, *path;
    int res = -1;
    if (!page)
        return -1;
    s = render(d, page);
    file = g_strconcat(name, ext[d->imagetype - 1], NULL);
    path = g_build_filename(d->outpath, file, NULL);
    if (g_mkdir_with_parents(d->outpath, 0755) == 0)
        res = d->imagetype == 1 ? write_jpeg(d, s, path) : write_jpeg2000(d, s, path);
    g_free(path);
    g_free(file);
    cairo_surface_destroy(s);
    g_object_unref(page);
    return res;
}

/* The file is named after the PDF and the page: test1.jpg. */
int MEncode(int id, int pageno)
{
    Doc *d = get(id);
    char *name;
    int res;
    if (!d)
        return -1;
    name = g_strdup_printf("%s%d", d->name, pageno);
    res = encode(d, pageno, name);
    g_free(name);
    return res;
}

int MEncodeEx(int id, int pageno, const char *fname)
{
    Doc *d = get(id);
    return d && fname ? encode(d, pageno, fname) : -1;
}

/* Writes the text of every page, with a form feed between pages when pagebreak is 1. */
int MExtractText(const char *infile, const char *password, const char *outfile, int mode, int pagebreak)
{
    int err, i, n;
    char *path, *text;
    FILE *f;
    PopplerPage *page;
    PopplerDocument *doc = open_pdf(infile, password, &err);
    if (!doc)
        return err;
    path = unix_path(outfile);
    f = fopen(path, "wb");
    g_free(path);
    if (!f) {
        g_object_unref(doc);
        return -3;
    }
    n = poppler_document_get_n_pages(doc);
    for (i = 0; i < n; i++) {
        page = poppler_document_get_page(doc, i);
        text = poppler_page_get_text(page);
        if (i > 0)
            fputc(pagebreak == 1 ? '\f' : '\n', f);
        fputs(text ? text : "", f);
        g_free(text);
        g_object_unref(page);
    }
    g_object_unref(doc);
    return fclose(f) ? -3 : 0;
}
