/* Stand-in for ole32.dll's CoCreateInstance: these machines have no COM class registry. Mono calls
 * it for `New` on a ComImport class; it asks the managed ComStandIns.Create(clsid) in Stubs.dll
 * (already loaded, since the ComImport classes live there) for the IUnknown of a stand-in.
 * The mono executable exports the embedding functions declared here. */
#include <stddef.h>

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

#define REGDB_E_CLASSNOTREG ((int)0x80040154)
#define E_FAIL ((int)0x80004005)

static void find_class(void *assembly, void *user_data)
{
    MonoClass **klass = user_data;
    if (!*klass)
        *klass = mono_class_from_name(mono_assembly_get_image(assembly), "", "ComStandIns");
}

int CoCreateInstance(const void *rclsid, void *outer, unsigned int context, const void *riid, void **ppv)
{
    static MonoMethod *create;
    MonoObject *exc = NULL, *ret;
    void *args[1] = { (void *)rclsid };

    *ppv = NULL;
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
