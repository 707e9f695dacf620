/* Stand-in for ole32.dll's CoCreateInstance: these machines have no COM class registry. Mono calls
 * it for `New` on a ComImport class; it asks the managed ComStandIns.Create(clsid) in Stubs.dll
 * (already loaded, since the ComImport classes live there) for the IUnknown of a stand-in.
 * The mono executable exports the embedding functions declared here. Mono calls it from a P/Invoke,
 * in a GC safe region, where the runtime may not be used: the body runs in a GC unsafe region.
 * Also the tear-offs that ComStandIns.Wrap uses: Mono turns a pointer to one of its own COM-callable
 * wrappers (CCW) back into the managed object; a tear-off is the same interface at another address,
 * so Mono makes a real COM wrapper of it, which Marshal.ReleaseComObject accepts. */
#include <stdlib.h>
#include <string.h>

typedef struct _MonoDomain MonoDomain;
typedef struct _MonoAssembly MonoAssembly;
typedef struct _MonoImage MonoImage;
typedef struct _MonoClass MonoClass;
typedef struct _MonoMethod MonoMethod;
typedef struct _MonoObject MonoObject;

MonoDomain *mono_get_root_domain(void);
void *mono_thread_attach(MonoDomain *domain);
void mono_assembly_foreach(void (*func)(void *assembly, void *user_data), void *user_data);
MonoImage *mono_assembly_get_image(MonoAssembly *assembly);
MonoClass *mono_class_from_name(MonoImage *image, const char *name_space, const char *name);
MonoMethod *mono_class_get_method_from_name(MonoClass *klass, const char *name, int param_count);
MonoObject *mono_runtime_invoke(MonoMethod *method, void *obj, void **params, MonoObject **exc);
void *mono_object_unbox(MonoObject *obj);
void *mono_threads_enter_gc_unsafe_region(void **stackdata);
void mono_threads_exit_gc_unsafe_region(void *cookie, void **stackdata);

#define REGDB_E_CLASSNOTREG ((int)0x80040154)
#define E_FAIL ((int)0x80004005)

static void find_class(void *assembly, void *user_data)
{
    MonoClass **klass = user_data;
    if (!*klass)
        *klass = mono_class_from_name(mono_assembly_get_image(assembly), "", "ComStandIns");
}

static int create_instance(const void *rclsid, void **ppv)
{
    static MonoMethod *create;
    MonoObject *exc = NULL, *ret;
    void *args[1] = { (void *)rclsid };

    mono_thread_attach(mono_get_root_domain());
    if (!create) {
        MonoClass *klass = NULL;
        mono_assembly_foreach(find_class, &klass);
        if (!klass)
            return REGDB_E_CLASSNOTREG;
        create = mono_class_get_method_from_name(klass, "Create", 1);
    }
    ret = mono_runtime_invoke(create, NULL, args, &exc);
    if (exc || !ret)
        return E_FAIL;
    *ppv = *(void **)mono_object_unbox(ret);
    return *ppv ? 0 : REGDB_E_CLASSNOTREG;
}

int CoCreateInstance(const void *rclsid, void *outer, unsigned int context, const void *riid, void **ppv)
{
    void *stackdata, *cookie = mono_threads_enter_gc_unsafe_region(&stackdata);
    int hr;

    *ppv = NULL;
    hr = create_instance(rclsid, ppv);
    mono_threads_exit_gc_unsafe_region(cookie, &stackdata);
    return hr;
}

/* The first two words are the CCW's own (Mono's CCW methods read the second to find their object);
 * the vtable is a copy of the CCW's whose QueryInterface answers with tear-offs. */
struct tearoff {
    void **vtbl;
    void *ccw_word;
    void **orig;
    struct tearoff *next;
    void **source; /* the CCW's vtable, copied into vtbl */
};

static struct tearoff *tearoffs;

static struct tearoff *find_tearoff(void *orig)
{
    struct tearoff *t;
    for (t = tearoffs; t; t = t->next)
        if (t->orig == orig)
            return t;
    return NULL;
}

static int tearoff_query_interface(struct tearoff *self, const void *riid, void **ppv)
{
    int (*query)(void *, const void *, void **) = (int (*)(void *, const void *, void **))(*(void ***)self->orig)[0];
    int hr = query(self->orig, riid, ppv);
    struct tearoff *t;
    if (hr == 0 && *ppv && (t = find_tearoff(*ppv)))
        *ppv = t;
    return hr;
}

/* The tear-off of the CCW interface pointer ccw, whose vtable has slots entries; the same pointer
 * always gives the same tear-off, refreshed when Mono has reused the address for a new CCW. */
void *ComTearOff(void **ccw, int slots)
{
    struct tearoff *t = find_tearoff(ccw);
    if (!t) {
        t = calloc(1, sizeof *t);
        t->orig = ccw;
        t->next = tearoffs;
        tearoffs = t;
    }
    if (t->source != *(void ***)ccw || t->ccw_word != ccw[1]) {
        void **vtbl = malloc(slots * sizeof(void *));
        memcpy(vtbl, *(void ***)ccw, slots * sizeof(void *));
        vtbl[0] = (void *)tearoff_query_interface;
        t->vtbl = vtbl;
        t->ccw_word = ccw[1];
        t->source = *(void ***)ccw;
    }
    return t;
}

/* The CCW interface pointer behind the tear-off p, or p itself when it is none. */
void *ComTearOffOriginal(void *p)
{
    struct tearoff *t;
    for (t = tearoffs; t; t = t->next)
        if ((void *)t == p)
            return t->orig;
    return p;
}
