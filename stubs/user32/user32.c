/* Stand-in for Windows user32.dll: GetWindowThreadProcessId only.
   The stand-in run server (stubs/VMSDLLNode) hands out its process id as its window handle. */
#include <stdint.h>

int GetWindowThreadProcessId(void *hWnd, int *lpdwProcessId)
{
	*lpdwProcessId = (int)(intptr_t)hWnd;
	return *lpdwProcessId;
}
