/* Stand-in for Windows' user32.dll, which this machine lacks: SendMessageA hands the message,
   synchronously, to Mono's Windows Forms (the internal XplatUI.SendMessage), which passes it to
   every NativeWindow on that window, and returns its result. hWnd 0 does nothing. The mono
   executable that loads this library exports the embedding calls declared here. */
#include <stdint.h>
#include <stddef.h>

typedef struct _MonoObject MonoObject;
void *mono_image_loaded(const char *name);
void *mono_class_from_name(void *image, const char *name_space, const char *name);
void *mono_class_get_method_from_name(void *klass, const char *name, int param_count);
MonoObject *mono_runtime_invoke(void *method, void *obj, void **params, MonoObject **exc);
void *mono_object_unbox(MonoObject *obj);

int SendMessageA(void *hwnd, int msg, int wparam, const char *lparam)
{
    static void *send;
    intptr_t w = wparam, l = (intptr_t)lparam;
    void *args[] = { &hwnd, &msg, &w, &l };
    MonoObject *exc = NULL, *result;
    if (!hwnd) return 0;
    if (!send)
        send = mono_class_get_method_from_name(
            mono_class_from_name(mono_image_loaded("System.Windows.Forms"), "System.Windows.Forms", "XplatUI"),
            "SendMessage", 4);
    result = mono_runtime_invoke(send, NULL, args, &exc);
    return exc || !result ? 0 : (int)*(intptr_t *)mono_object_unbox(result);
}
