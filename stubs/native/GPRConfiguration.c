/* Stands in for GPRConfiguration.dll, the maker's native reader of the system configuration XML
 * (005 FormConverter.vb: readConfiguration, lastError). It reads nothing itself: both entry
 * points call the managed reader GPRConfiguration.RadarConfigurationReader of GPRConfiguration.dll
 * (002), found next to this library, through mono's embedding API, so the GCHandle it returns
 * belongs to the runtime of the caller. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <mono/metadata/appdomain.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>
#include <mono/metadata/threads.h>

/* The reader class, loaded once from the GPRConfiguration.dll in this library's folder. */
static MonoClass *reader(MonoDomain **domain)
{
    static MonoClass *klass;
    Dl_info info;
    char path[4096];
    char *slash;
    MonoAssembly *assembly;

    mono_thread_attach(mono_get_root_domain());
    *domain = mono_domain_get();
    if (klass)
        return klass;
    if (!dladdr((void *)reader, &info) || !info.dli_fname)
        return NULL;
    snprintf(path, sizeof path - 32, "%s", info.dli_fname);
    slash = strrchr(path, '/');
    strcpy(slash ? slash + 1 : path, "GPRConfiguration.dll");
    assembly = mono_domain_assembly_open(*domain, path);
    if (!assembly) {
        fprintf(stderr, "GPRConfiguration: cannot load %s\n", path);
        return NULL;
    }
    klass = mono_class_from_name(mono_assembly_get_image(assembly), "GPRConfiguration", "RadarConfigurationReader");
    return klass;
}

/* The managed static method name (one argument) of the reader. */
static MonoMethod *method(const char *name, MonoDomain **domain)
{
    MonoClass *klass = reader(domain);
    return klass ? mono_class_get_method_from_name(klass, name, 1) : NULL;
}

/* readConfiguration(path As String) As Integer, path marshalled as UTF-16 (CharSet.Unicode). */
int readConfiguration(const uint16_t *path)
{
    MonoDomain *domain;
    MonoMethod *read = method("readConfiguration", &domain);
    MonoObject *exception = NULL;
    MonoObject *handle;
    void *args[1];
    int32_t length = 0;

    if (!read)
        return 0;
    while (path[length])
        length++;
    args[0] = mono_string_new_utf16(domain, path, length);
    handle = mono_runtime_invoke(read, NULL, args, &exception);
    return handle && !exception ? *(int32_t *)mono_object_unbox(handle) : 0;
}

/* lastError(StringBuilder) marshalled as LPStr: the caller's 512-char buffer gets at most 511
 * bytes of UTF-8 and the terminating NUL. */
void lastError(char *buffer)
{
    MonoDomain *domain;
    MonoMethod *get = method("lastError", &domain);
    MonoObject *exception = NULL;
    MonoObject *builder;
    MonoString *text;
    void *args[1];
    char *utf8;
    size_t n;

    buffer[0] = 0;
    if (!get)
        return;
    builder = mono_object_new(domain, mono_class_from_name(mono_get_corlib(), "System.Text", "StringBuilder"));
    mono_runtime_object_init(builder);
    args[0] = builder;
    mono_runtime_invoke(get, NULL, args, &exception);
    if (exception || !(text = mono_object_to_string(builder, NULL)))
        return;
    utf8 = mono_string_to_utf8(text);
    n = strlen(utf8);
    if (n > 511)
        for (n = 511; n > 0 && (utf8[n] & 0xC0) == 0x80; n--)
            ;
    memcpy(buffer, utf8, n);
    buffer[n] = 0;
    mono_free(utf8);
}
