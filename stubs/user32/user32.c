/* Stand-in for Windows user32.dll: GetWindowThreadProcessId and SendMessage (EM_CHARFROMPOS).
   The stand-in run server (stubs/VMSDLLNode) hands out its process id as its window handle. */
#define _GNU_SOURCE
#include <stdint.h>
#include <dlfcn.h>

int GetWindowThreadProcessId(void *hWnd, int *lpdwProcessId)
{
	*lpdwProcessId = (int)(intptr_t)hWnd;
	return *lpdwProcessId;
}

#define EM_CHARFROMPOS 0x00D7

/* The Mono runtime's embedding functions, exported by the Mono process that calls this library. */
typedef void *(*find_image)(const char *name);
typedef void *(*find_class)(void *image, const char *name_space, const char *name);
typedef void *(*find_method)(void *klass, const char *name, int param_count);
typedef void *(*invoke)(void *method, void *obj, void **params, void **exc);
typedef void *(*unbox)(void *obj);

/* A window handle is a Windows Forms text box of the calling process. As a Windows edit control does, the answer is
   the caret position nearest the point (x and y from lParam's low and high word), from 0 to the text's length. The
   box's own GetCharIndexFromPosition gives an index, never past the last character; a point right of the middle of
   that index's character (between its GetPositionFromCharIndex and the next index's) answers the next index, so a
   point right of the last character answers the length. -1 when that fails. */
static int CharFromPos(void *hWnd, intptr_t lParam)
{
	find_image image_loaded = (find_image)dlsym(RTLD_DEFAULT, "mono_image_loaded");
	find_class class_from_name = (find_class)dlsym(RTLD_DEFAULT, "mono_class_from_name");
	find_method method_from_name = (find_method)dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
	invoke runtime_invoke = (invoke)dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
	unbox object_unbox = (unbox)dlsym(RTLD_DEFAULT, "mono_object_unbox");
	if (!image_loaded || !class_from_name || !method_from_name || !runtime_invoke || !object_unbox)
		return -1;
	void *forms = image_loaded("System.Windows.Forms");
	if (!forms)
		return -1;
	void *from_handle = method_from_name(class_from_name(forms, "System.Windows.Forms", "Control"), "FromHandle", 1);
	void *text_box = class_from_name(forms, "System.Windows.Forms", "TextBoxBase");
	void *char_index = method_from_name(text_box, "GetCharIndexFromPosition", 1);
	void *char_position = method_from_name(text_box, "GetPositionFromCharIndex", 1);
	void *exc = 0;
	void *args[1] = { &hWnd };
	void *box = runtime_invoke(from_handle, 0, args, &exc);
	if (!box || exc)
		return -1;
	int32_t point[2] = { (int16_t)(lParam & 0xffff), (int16_t)((lParam >> 16) & 0xffff) };
	args[0] = point;
	void *index = runtime_invoke(char_index, box, args, &exc);
	if (!index || exc)
		return -1;
	int32_t i = *(int32_t *)object_unbox(index);
	if (i < 0)
		return i;
	int32_t x[2];
	for (int k = 0; k < 2; k++) {
		int32_t ik = i + k;
		args[0] = &ik;
		void *position = runtime_invoke(char_position, box, args, &exc);
		if (!position || exc)
			return -1;
		x[k] = *(int32_t *)object_unbox(position);
	}
	return point[0] * 2 > x[0] + x[1] ? i + 1 : i;
}

int SendMessage(void *hWnd, int msg, void *wParam, void *lParam)
{
	return msg == EM_CHARFROMPOS ? CharFromPos(hWnd, (intptr_t)lParam) : 0;
}
