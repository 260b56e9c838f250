/* Stand-in for the comctl32.dll drag-image calls of VMSToolLib (ImageList_BeginDrag, DragEnter, DragMove, DragLeave, EndDrag).
 * The drag image is drawing only, and Mono's image lists have no native handle: nothing is drawn, and each call succeeds. */
int ImageList_BeginDrag(void *himlTrack, int iTrack, int dxHotspot, int dyHotspot)
{
	return 1;
}

int ImageList_DragEnter(void *hwndLock, int x, int y)
{
	return 1;
}

int ImageList_DragMove(int x, int y)
{
	return 1;
}

int ImageList_DragLeave(void *hwndLock)
{
	return 1;
}

void ImageList_EndDrag(void)
{
}
