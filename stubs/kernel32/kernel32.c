/* Stand-in for the two kernel32 calls that ImpresionNueva's Button1 makes to reach the Zebra
 * printer. CreateFileA opens for writing the file named by the setting PUERTO_ZEBRA (the printer's
 * port; /tmp/zebra.prn when unset) and returns its descriptor; CloseHandle closes it.
 * Mono's FileStream only takes descriptors that its runtime opened, so the file is opened through
 * the runtime's own System.IO.File.Open (Mono's embedding API, resolved in the running process). */
#include <stdint.h>
#include <stdlib.h>

typedef void Mono;
extern Mono *mono_get_corlib(void);
extern Mono *mono_domain_get(void);
extern Mono *mono_class_from_name(Mono *image, const char *name_space, const char *name);
extern Mono *mono_class_get_method_from_name(Mono *klass, const char *name, int param_count);
extern Mono *mono_runtime_invoke(Mono *method, void *obj, void **params, Mono **exc);
extern Mono *mono_string_new(Mono *domain, const char *text);
extern Mono *mono_object_unbox(Mono *obj);
extern Mono *mono_object_get_class(Mono *obj);
extern uint32_t mono_gchandle_new(Mono *obj, int pinned);
extern Mono *mono_gchandle_get_target(uint32_t gchandle);
extern void mono_gchandle_free(uint32_t gchandle);

#define ABIERTOS 16
static struct { int handle; uint32_t stream; } abiertos[ABIERTOS];

static Mono *metodo(Mono *klass, const char *nombre, int parametros)
{
    return mono_class_get_method_from_name(klass, nombre, parametros);
}

int CreateFileA(const char *name, int access, int share, void *security, int disposition, int flags, int template_file)
{
    const char *port = getenv("PUERTO_ZEBRA");
    int mode = 6 /* FileMode.Append */, write = 2 /* FileAccess.Write */, share_all = 3 /* FileShare.ReadWrite */;
    void *args[] = { mono_string_new(mono_domain_get(), port && *port ? port : "/tmp/zebra.prn"), &mode, &write, &share_all };
    Mono *exc = NULL;
    Mono *stream = mono_runtime_invoke(metodo(mono_class_from_name(mono_get_corlib(), "System.IO", "File"), "Open", 4), NULL, args, &exc);
    if (exc || !stream)
        return -1;
    Mono *handle = mono_runtime_invoke(metodo(mono_object_get_class(stream), "get_Handle", 0), stream, NULL, &exc);
    if (exc)
        return -1;
    for (int i = 0; i < ABIERTOS; i++)
        if (!abiertos[i].stream) {
            abiertos[i].handle = (int)*(intptr_t *)mono_object_unbox(handle);
            abiertos[i].stream = mono_gchandle_new(stream, 0);
            return abiertos[i].handle;
        }
    return -1;
}

int CloseHandle(int handle)
{
    for (int i = 0; i < ABIERTOS; i++)
        if (abiertos[i].stream && abiertos[i].handle == handle) {
            Mono *stream = mono_gchandle_get_target(abiertos[i].stream);
            Mono *exc = NULL;
            int disposing = 1;
            void *args[] = { &disposing };
            mono_runtime_invoke(metodo(mono_object_get_class(stream), "Dispose", 1), stream, args, &exc);
            mono_gchandle_free(abiertos[i].stream);
            abiertos[i].stream = 0;
            return 1;
        }
    return 0;
}
