/* Stand-in for Windows user32.dll: GetWindowThreadProcessId and SendMessage (EM_CHARFROMPOS).
   The stand-in run server (stubs/VMSDLLNode) hands out its process id as its window handle. */
#include <stdint.h>

int GetWindowThreadProcessId(void *hWnd, int *lpdwProcessId)
{
	*lpdwProcessId = (int)(intptr_t)hWnd;
	return *lpdwProcessId;
}

#define EM_CHARFROMPOS 0x00D7

/* Mono's text boxes are not native edit controls, so no character can be found at a point: -1. */
int SendMessage(void *hWnd, int msg, void *wParam, void *lParam)
{
	return msg == EM_CHARFROMPOS ? -1 : 0;
}
