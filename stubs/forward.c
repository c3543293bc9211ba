/*
 * Stand-in for the Windows DLLs whose entry points RecordsRecordsLib declares with DllImport and
 * this machine lacks: the archive DLLs UNLHA32.DLL, 7-zip32.dll, tar32.dll, unrar32.dll and
 * cab32.dll (ArchiveHandler.vb, Cab.vb) and user32.dll (APIWindow.vb: GetDesktopWindow and the
 * popup menus). RecordsRecordsLib.dll.config maps those names to this library (bin/libforward.so).
 * Each export only hands its arguments to a static method of a managed class of RecordsRecordsLib
 * (stubs/ArchiveDLL.vb, stubs/User32.vb), which does the work; the method's Integer or IntPtr
 * result is the export's result.
 */
#include <stdint.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>
#include <mono/metadata/appdomain.h>

#define EXPORT __attribute__((visibility("default")))
#define STR(s) ((s) ? (void *)mono_string_new(mono_domain_get(), (s)) : NULL)

/* Calls Records.RecordsLib.<klass>.<method> with argc arguments; -1 when it throws. */
static intptr_t forward(const char *klass, const char *method, int argc, void **args)
{
    static MonoImage *image;
    MonoObject *exc = NULL, *result;

    if (!image) {
        MonoAssemblyName *name = mono_assembly_name_new("RecordsRecordsLib");
        image = mono_assembly_get_image(mono_assembly_loaded(name));
    }
    result = mono_runtime_invoke(mono_class_get_method_from_name(
        mono_class_from_name(image, "Records.RecordsLib", klass), method, argc), NULL, args, &exc);
    if (exc || !result) return -1;
    if (mono_class_value_size(mono_object_get_class(result), NULL) == 4)
        return *(int32_t *)mono_object_unbox(result);
    return *(intptr_t *)mono_object_unbox(result);
}

/* The entry points of one archive DLL, named with its prefix, as ArchiveHandler.vb and Cab.vb call them. */
#define ARCHIVE(P) \
EXPORT int P##OpenArchive(void *hwnd, const char *file, int mode) \
{ void *a[] = { STR(#P), &hwnd, STR(file), &mode }; return forward("ArchiveDLL", "OpenArchive", 4, a); } \
EXPORT int P##CloseArchive(void *harc) \
{ void *a[] = { STR(#P), &harc }; return forward("ArchiveDLL", "CloseArchive", 2, a); } \
EXPORT int P##FindFirst(void *harc, const char *wildcard, void *info) \
{ void *a[] = { STR(#P), &harc, STR(wildcard) }; return forward("ArchiveDLL", "FindFirst", 3, a); } \
EXPORT int P##FindNext(void *harc, void *info) \
{ void *a[] = { STR(#P), &harc }; return forward("ArchiveDLL", "FindNext", 2, a); } \
EXPORT int P##GetFileName(void *harc, char *buffer, int size) \
{ void *a[] = { STR(#P), &harc, &buffer, &size }; return forward("ArchiveDLL", "GetFileName", 4, a); } \
EXPORT int P##GetOriginalSize(void *harc) \
{ void *a[] = { STR(#P), &harc }; return forward("ArchiveDLL", "GetOriginalSize", 2, a); } \
EXPORT unsigned short P##GetDate(void *harc) \
{ void *a[] = { STR(#P), &harc }; return forward("ArchiveDLL", "GetDate", 2, a); } \
EXPORT unsigned short P##GetTime(void *harc) \
{ void *a[] = { STR(#P), &harc }; return forward("ArchiveDLL", "GetTime", 2, a); } \
EXPORT int P##GetAttribute(void *harc) \
{ void *a[] = { STR(#P), &harc }; return forward("ArchiveDLL", "GetAttribute", 2, a); } \
EXPORT int P(void *hwnd, const char *command, char *buffer, int size) \
{ void *a[] = { STR(#P), &hwnd, STR(command), &buffer, &size }; return forward("ArchiveDLL", "Command", 5, a); } \
EXPORT int P##CheckArchive(const char *file, int mode) \
{ void *a[] = { STR(#P), STR(file), &mode }; return forward("ArchiveDLL", "CheckArchive", 3, a); }

ARCHIVE(Unlha)
ARCHIVE(SevenZip)
ARCHIVE(Tar)
ARCHIVE(Unrar)
ARCHIVE(Cab)

EXPORT int SevenZipGetArchiveType(const char *file)
{ void *a[] = { STR(file) }; return forward("ArchiveDLL", "GetArchiveType", 1, a); }

EXPORT void *GetDesktopWindow(void)
{ return (void *)forward("User32", "GetDesktopWindow", 0, NULL); }

/* user32's popup menus as APIWindow.vb declares them; a MENUITEMINFO or POINT goes on as its address. */
EXPORT void *CreatePopupMenu(void)
{ return (void *)forward("User32", "CreatePopupMenu", 0, NULL); }
EXPORT int DestroyMenu(void *hmenu)
{ void *a[] = { &hmenu }; return forward("User32", "DestroyMenu", 1, a); }
EXPORT int GetMenuItemCount(void *hmenu)
{ void *a[] = { &hmenu }; return forward("User32", "GetMenuItemCount", 1, a); }
EXPORT int InsertMenuItem(void *hmenu, int item, int bypos, void *mii)
{ void *a[] = { &hmenu, &item, &bypos, &mii }; return forward("User32", "InsertMenuItem", 4, a); }
EXPORT int GetMenuItemInfo(void *hmenu, int item, int bypos, void *mii)
{ void *a[] = { &hmenu, &item, &bypos, &mii }; return forward("User32", "GetMenuItemInfo", 4, a); }
EXPORT int RemoveMenu(void *hmenu, int pos, int flags)
{ void *a[] = { &hmenu, &pos, &flags }; return forward("User32", "RemoveMenu", 3, a); }
EXPORT int TrackPopupMenu(void *hmenu, int flags, int x, int y, int reserved, void *hwnd, void *rect)
{ void *a[] = { &hmenu, &flags, &x, &y, &hwnd }; return forward("User32", "TrackPopupMenu", 5, a); }
EXPORT int ClientToScreen(void *hwnd, void *point)
{ void *a[] = { &hwnd, &point }; return forward("User32", "ClientToScreen", 2, a); }
