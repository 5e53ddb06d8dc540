/* Stand-in for the Windows DLLs User32 and Kernel32 under Mono (built as libUser32.so, copied to
   libKernel32.so): LocalAlloc and LocalFree use the C heap; FindWindow and SendMessage forward to
   the class Stubs.User32 of User32Stub.dll, found beside this library. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/assembly.h>

static void *invoke(const char *name, int count, void **args)
{
    Dl_info info;
    char path[4096];
    dladdr((void *)invoke, &info);
    strcpy(path, info.dli_fname);
    strcpy(strrchr(path, '/') + 1, "User32Stub.dll");
    MonoAssembly *assembly = mono_domain_assembly_open(mono_domain_get(), path);
    MonoClass *class = mono_class_from_name(mono_assembly_get_image(assembly), "Stubs", "User32");
    MonoObject *result = mono_runtime_invoke(mono_class_get_method_from_name(class, name, count), NULL, args, NULL);
    return mono_object_unbox(result);
}

intptr_t FindWindow(const char *className, const char *windowName)
{
    void *args[] = { mono_string_new(mono_domain_get(), windowName) };
    return *(intptr_t *)invoke("FindWindow", 1, args);
}

int SendMessage(intptr_t hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    void *args[] = { &hwnd, &msg, &wParam, &lParam };
    return *(int *)invoke("SendMessage", 4, args);
}

void *LocalAlloc(int flags, int size)
{
    return calloc(1, size);
}

void *LocalFree(void *memory)
{
    free(memory);
    return NULL;
}
